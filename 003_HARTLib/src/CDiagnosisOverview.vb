' Shows a compact device diagnosis panel: a status icon and text derived from one or more
' status-group parameters, plus one user-selected measurement value with its unit. The host passes
' a flat argument list of seven fixed parameters, then a
' BEGIN_DIAGNOSIS_VALUES/END_DIAGNOSIS_VALUES block of status groups and a BEGIN_MV/END_MV block
' of measurement values; MyInitialize measures both blocks and builds a status-group evaluator for
' each group. Control cycles through SetState: ReadStatus issues an asynchronous group read,
' ReadAsyncEvent fills the arguments and sets ValuesAvailable, and the next
' UpdateDataToExternalControl call turns that into a display state by the most severe category.
' Each display state and CommError starts the interval timer, whose expiry returns to ReadStatus,
' while a watchdog timer restarts a read that never completes.
Imports IKS.DTM
Imports IKS.DTM.PrivateFunctions
Imports System.Threading
Imports System.Timers

Friend Class CDiagnosisOverview
    Implements IExternGUIControl

#Region "Constants"
    ''' <summary>
    ''' Translator dictionary keys; SetState and CreateValueSelection look them up through
    ''' m_Translator so texts follow SetLanguage.
    ''' </summary>
    Private Const NAME_NO_ERROR As String = "HARTLib.NoError"
    Private Const NAME_DEVICE_REPORTS_WARNING As String = "HARTLib.DeviceReportsWarning"
    Private Const NAME_ERROR_MODE As String = "HARTLib.ErrorMode"
    Private Const NAME_MORE_INFORMATION As String = "HARTLib.ForMoreInformation"
    Private Const NAME_OFFLINE As String = "HARTLib.Offline"
    Private Const NAME_READ_FROM_DEVICE As String = "HARTLib.ReadingFromDevice"
    Private Const NAME_NO_CONNECTION As String = "HARTLib.NoConnection"
    Private Const NAME_DISABLED As String = "HARTLib.StatusUpdateDisabled"
    Private Const NAME_PAUSED As String = "HARTLib.Paused"
    Private Const NAME_SELECT_MEASUREMENT_VALUE As String = "HARTLib.SelectMeasurementValue"
    Private Const NAME_DIAG_PASSIVE As String = "HARTLib.DiagPassive"
    Private Const NAME_MAINTENANCE_REQUIRED As String = "HARTLib.MaintenanceRequired"
    Private Const NAME_OUT_OF_SPEC As String = "HARTLib.OutOfSpecification"
    Private Const NAME_FUNCTION_CHECK As String = "HARTLib.FunctionCheck"
    Private Const NAME_DEVICE_FAILURE As String = "HARTLib.DeviceFailure"

    ''' <summary>
    ''' Marker values searched for in argument Values to find where the status-group and
    ''' measurement-value blocks start and end.
    ''' </summary>
    Private Const DIAG_BEGIN_TAG As String = "BEGIN_DIAGNOSIS_VALUES"
    Private Const DIAG_END_TAG As String = "END_DIAGNOSIS_VALUES"
    Private Const MV_BEGIN_TAG As String = "BEGIN_MV"
    Private Const MV_END_TAG As String = "END_MV"

    ''' <summary>
    ''' A status group occupies two arguments: the status value item, then the item whose Value
    ''' names its parameter table.
    ''' </summary>
    Private Const STATUS_GRP_SIZE As Integer = 2 'Number of parameters for a status group
    ''' <summary>
    ''' A measurement value occupies three arguments: the value itself (Name, Unit,
    ''' CommunicationItem), the unit item at +1 and the edit format at +2.
    ''' </summary>
    Private Const MV_GRP_SIZE As Integer = 3 'Number of parameters for a measurement value
    Private Const START_STOP_TAG_SIZE As Integer = 1

    ''' <summary>
    ''' Count of fixed leading parameters (indices 0 to 6); all block indexing assumes the diagnosis
    ''' begin tag sits at index 7.
    ''' </summary>
    Private Const PARAMETER_OFFSET As Integer = 7
    Private Const PARAM_SUPPRESS_FRAME_MESSAGES As Integer = 0
    Private Const PARAM_STATUS_DISPLAY_ENABLED As Integer = 1
    Private Const PARAM_UPDATE_INTERVAL As Integer = 2
    Private Const PARAM_PAUSE_STATUS_UPDATE As Integer = 3
    Private Const PARAM_SELECTED_MV As Integer = 4
    ''' <summary>
    ''' Passed as the function id in OpenDTMFunctionNodeRequestedEvent from the icon and
    ''' additional-info clicks.
    ''' </summary>
    Private Const PARAM_DIAG_FUNC_ID As Integer = 5
    ''' <summary>
    ''' Overwritten with a fresh GUID on every UpdateDataFromExternalControl.
    ''' </summary>
    Private Const PARAM_GUID As Integer = 6

    Private Const STATUS_PARAMETER_TABLE_OFFSET As Integer = 1
    Private Const MV_UNIT_OFFSET As Integer = 1
    Private Const MV_EDIT_FORMAT_OFFSET As Integer = 2

    ''' <summary>
    ''' Integer flag value meaning "on" for the enabled, paused and related arguments.
    ''' </summary>
    Private Const ENABLED_VALUE As Integer = 1

    ''' <summary>
    ''' Longest wait for a started group read to finish before it is discarded and issued again.
    ''' </summary>
    Private Const COMM_WATCHDOG_TIMER_INTERVAL As Double = 20000 'In milliseconds
#End Region

    ''' <summary>
    ''' One wrapper per host argument in the same order, so host index i and m_args(i) always refer
    ''' to the same parameter; grown in MyInitialize.
    ''' </summary>
    Private m_args() As JALDETO.GUI.CMyFunctionArguments = New JALDETO.GUI.CMyFunctionArguments() {}
    Private m_env As IAppEnvironment
    Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator
    ''' <summary>
    ''' Tracks the communication items still awaiting a reply; an empty counter means the current
    ''' read is complete, and replies for items not in it are ignored.
    ''' </summary>
    Private m_TransactionCounter As New JALDETO.GUI.CTransactionCounter
    ''' <summary>
    ''' Declared WithEvents so the read and error handlers follow whichever communication object is
    ''' assigned, including the one refreshed on each UpdateDataToExternalControl.
    ''' </summary>
    Private WithEvents m_Communication As ICommunication

    ''' <summary>
    ''' Defaults to Disabled, the first enum member, until MyInitialize sets a real state.
    ''' </summary>
    Private m_CurrentState As State

    Private m_NumOfStatusGrps As Integer = 0
    Private m_NumOfMV As Integer = 0
    ''' <summary>
    ''' Index of the first measurement-value argument, just after the BEGIN_MV tag.
    ''' </summary>
    Private m_MvOffset As Integer = 0

    Private m_StatusGroups() As CDiagnosisStatusGroup = New CDiagnosisStatusGroup() {}
    Private WithEvents m_IntervalTimer As New System.Timers.Timer
    Private WithEvents m_CommWatchdog As New System.Timers.Timer

    ''' <summary>
    ''' Set by SetLanguage so the next UpdateDataToExternalControl redraws the state and rebuilds
    ''' the value menu with the new translation.
    ''' </summary>
    Private m_SetLanguage As Boolean = False
    Private m_ManufacturerInfo As JALDETO.GUI.CManufacturerInfo

#Region "Supporting Types"
    ''' <summary>
    ''' ReadStatus starts a read, ValuesAvailable only records that it finished, and the Display
    ''' states show a category; Disabled, Paused and NoComm stop polling.
    ''' </summary>
    Private Enum State
        Disabled
        Paused
        NoComm
        ReadStatus
        ValuesAvailable
        CommError
        DisplayNoError
        DisplayWarning
        DisplayError
        DisplayMaintenanceRequired
        DisplayOutOfSpecification
        DisplayFunctionCheck
        DisplayDeviceFailure
    End Enum

    ''' <summary>
    ''' Signatures used to re-invoke the timer and communication handlers on the UI thread through
    ''' Me.Invoke.
    ''' </summary>
    Private Delegate Sub TimerIntervalElapsed(ByVal a_sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
    Private Delegate Sub ReadAsyncEvent(ByVal a_args As IReadItemEventArgs)
    Private Delegate Sub ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
#End Region

#Region "Constructor and Initialization"
    ''' <summary>
    ''' Designer constructor; MyInitialize is not run, so arguments, translator and status groups
    ''' stay empty.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, _
                   ByVal a_env As IAppEnvironment)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyInitialize(a_args, a_env)
    End Sub

#End Region

#Region "Public Members"
    Public Event updateDataEvent As UpdateDataEventHandler Implements IExternGUIControl.updateDataEvent
    Public Event OpenDTMFunctionNodeRequestedEvent As OpenDTMFunctionNodeRequestedEventHandler Implements IExternGUIControl.OpenDTMFunctionNodeRequestedEvent
    Public Event ReadWriteRequestedEvent As ReadWriteRequestedEventHandler Implements IExternGUIControl.ReadWriteRequestedEvent

    ''' <summary>
    ''' Stops polling and the watchdog before aborting pending reads, so no timer can start a new
    ''' read after the abort.
    ''' </summary>
    Public Function Close() As Boolean Implements PrivateFunctions.IExternGUIControl.Close
        StopTimer()
        m_CommWatchdog.Stop()
        AbortCommunication()
        Return True
    End Function

    Public ReadOnly Property ExternControl() As System.Windows.Forms.Control Implements PrivateFunctions.IExternGUIControl.ExternControl
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Always reports unlocked; assignments are discarded.
    ''' </summary>
    Public Property Locked() As Boolean Implements PrivateFunctions.IExternGUIControl.Locked
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'ignored
        End Set
    End Property

    ''' <summary>
    ''' Re-applying the current state refreshes its texts, and also reissues a read when in
    ''' ReadStatus or restarts the interval timer in a display or CommError state.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_strLanguage As String) Implements PrivateFunctions.IExternGUIControl.SetLanguage
        m_SetLanguage = True
        m_Translator.RunTranslation(a_strLanguage)

        SetState(m_CurrentState)
    End Sub

    Public Sub UpdateDataFromExternalControl(ByVal a_parameters() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) Implements PrivateFunctions.IExternGUIControl.UpdateDataFromExternalControl
        Dim i As Integer

        ' Pairs arguments strictly by position, so a_parameters must not be longer than m_args.
        For i = 0 To a_parameters.Length - 1
            m_args(i).UpdateFromMyArg(a_parameters(i))
        Next

        'Always generate a new GUID before closing / applying the dialog => update status data
        a_parameters(PARAM_GUID).Value = System.Guid.NewGuid.ToString
    End Sub

    ''' <summary>
    ''' Environment and communication are refreshed on every call, so a connection that appears or
    ''' disappears after construction is picked up here.
    ''' </summary>
    Public Sub UpdateDataToExternalControl(ByVal a_parameters() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment) Implements PrivateFunctions.IExternGUIControl.UpdateDataToExternalControl
        m_env = a_env
        m_Communication = m_env.Communication

        For i As Integer = 0 To a_parameters.Length - 1
            m_args(i).UpdateToMyArg(a_parameters(i))
        Next

        ' The value menu is rebuilt here, not in SetLanguage, so its header text follows the new
        ' language.
        If m_SetLanguage Then
            m_SetLanguage = False
            SetState(m_CurrentState)
            CreateValueSelection()
        End If

        ' Checks run in priority order: disabled display wins over a missing connection, which
        ' wins over pause; each stops polling and returns before any status evaluation.
        If m_args(PARAM_STATUS_DISPLAY_ENABLED).IntValue <> ENABLED_VALUE Then
            SetState(State.Disabled)
            StopTimer()
            Exit Sub
        ElseIf m_env.Communication Is Nothing Then
            SetState(State.NoComm)
            StopTimer()
            Exit Sub
        ElseIf m_args(PARAM_PAUSE_STATUS_UPDATE).IntValue = ENABLED_VALUE Then
            SetState(State.Paused)
            StopTimer()
            Exit Sub
        Else
            ' Leaving an idle state starts a fresh read; an active state is left alone so a
            ' running read or interval is not restarted.
            If m_CurrentState = State.Paused Or _
               m_CurrentState = State.NoComm Or _
               m_CurrentState = State.Disabled Then
                SetState(State.ReadStatus)
            End If
        End If

        ' ValuesAvailable is set only when the last pending read reply arrives; the most severe
        ' category across groups picks the display, with Information shown as no error.
        If m_CurrentState = State.ValuesAvailable Then
            Select Case GetStatus()
                Case CGlobals.eErrorCategory.ecNoError, CGlobals.eErrorCategory.ecInformation
                    SetState(State.DisplayNoError)
                Case CGlobals.eErrorCategory.ecWarning
                    SetState(State.DisplayWarning)
                Case CGlobals.eErrorCategory.ecError
                    SetState(State.DisplayError)
                Case CGlobals.eErrorCategory.ecMaintenanceRequireed
                    SetState(State.DisplayMaintenanceRequired)
                Case CGlobals.eErrorCategory.ecOutOfSpecification
                    SetState(State.DisplayOutOfSpecification)
                Case CGlobals.eErrorCategory.ecFunctionCheck
                    SetState(State.DisplayFunctionCheck)
                Case CGlobals.eErrorCategory.ecDeviceFailure
                    SetState(State.DisplayDeviceFailure)
            End Select
        End If

    End Sub

    Public Sub OperationCompleted(ByVal a_Result As PrivateFunctions.AsyncOperationResult) Implements PrivateFunctions.IExternGUIControl.OperationCompleted

    End Sub

#End Region

#Region "Private Members"
    ''' <summary>
    ''' Builds the local argument wrappers first, because the block counting and status-group
    ''' construction below read them.
    ''' </summary>
    Private Sub MyInitialize(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        m_env = a_env
        m_ManufacturerInfo = New JALDETO.GUI.CManufacturerInfo(a_env)
        lbl_DeviceStatus.ForeColor = m_ManufacturerInfo.IdentificationAreaForeColor
        lbl_MeasurementValue.ForeColor = m_ManufacturerInfo.IdentificationAreaForeColor

        For i As Integer = 0 To a_args.Length - 1
            ReDim Preserve m_args(m_args.Length)
            m_args(m_args.Length - 1) = New JALDETO.GUI.CMyFunctionArguments(a_args(i))
        Next

        m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "HARTLibDictionary", False)
        m_NumOfStatusGrps = GetNumOfStatusGroups()
        ' Skips the fixed parameters, the diagnosis begin tag, all status groups, the diagnosis
        ' end tag and the MV begin tag; e.g. two groups give 7 + 1 + 4 + 1 + 1 = 14.
        m_MvOffset = PARAMETER_OFFSET + START_STOP_TAG_SIZE + (m_NumOfStatusGrps * STATUS_GRP_SIZE) + START_STOP_TAG_SIZE + START_STOP_TAG_SIZE
        m_NumOfMV = GetNumOfMv()

        For i As Integer = 0 To m_NumOfStatusGrps - 1
            ReDim Preserve m_StatusGroups(m_StatusGroups.Length)
            ' Each group receives the data-model XML path, the Value of its table argument at +1,
            ' and the Name of its status argument; e.g. group 1 uses arguments 10 and 11.
            m_StatusGroups(m_StatusGroups.Length - 1) = New CDiagnosisStatusGroup(m_env.AppPath & "XMLData\DTMDataModel.xml", _
                                                                                  m_args(PARAMETER_OFFSET + (i * STATUS_GRP_SIZE) + START_STOP_TAG_SIZE + STATUS_PARAMETER_TABLE_OFFSET).Value, _
                                                                                  m_args(PARAMETER_OFFSET + (i * STATUS_GRP_SIZE) + START_STOP_TAG_SIZE).Name, m_env)
        Next

        ' Applies the environment language; m_CurrentState is still Disabled here, so the disabled
        ' texts show until the state below is set.
        SetLanguage(m_env.Language)
        CreateValueSelection()

        m_CommWatchdog.Interval = COMM_WATCHDOG_TIMER_INTERVAL

        ' Without a connection the panel stays passive; otherwise it reads at once only if status
        ' display is enabled.
        If a_env.Communication Is Nothing Then
            SetState(State.NoComm)
        Else
            m_Communication = m_env.Communication
            If m_args(PARAM_STATUS_DISPLAY_ENABLED).IntValue = ENABLED_VALUE Then
                SetState(State.ReadStatus)
            Else
                SetState(State.Disabled)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the last begin and end tag anywhere in m_args and returns the argument count between
    ''' them divided by the group size; e.g. begin at 7, end at 12 gives (11 - 7) / 2 = 2 groups.
    ''' </summary>
    Private Function GetNumOfStatusGroups() As Integer
        Dim indexOfBeginTag As Integer = -1
        Dim indexOfEndTag As Integer = -1

        For i As Integer = 0 To m_args.Length - 1
            If (m_args(i).Value = DIAG_BEGIN_TAG) Then
                indexOfBeginTag = i
            End If
            If (m_args(i).Value = DIAG_END_TAG) Then
                indexOfEndTag = i - 1
            End If
        Next

        ' Either tag missing means the argument list does not have the expected layout, so
        ' construction fails with ArgumentException.
        If (indexOfBeginTag = -1 Or indexOfEndTag = -1) Then
            Throw New ArgumentException("Invalid data structure for method DiagnosisOverview")
        End If

        Return ((indexOfEndTag - indexOfBeginTag) / STATUS_GRP_SIZE)
    End Function

    ''' <summary>
    ''' Same measurement as GetNumOfStatusGroups for the MV block; e.g. begin at 13, end at 23 gives
    ''' (22 - 13) / 3 = 3 values.
    ''' </summary>
    Private Function GetNumOfMv() As Integer
        Dim indexOfBeginTag As Integer = -1
        Dim indexOfEndTag As Integer = -1

        For i As Integer = 0 To m_args.Length - 1
            If (m_args(i).Value = MV_BEGIN_TAG) Then
                indexOfBeginTag = i
            End If
            If (m_args(i).Value = MV_END_TAG) Then
                indexOfEndTag = i - 1
            End If
        Next

        If (indexOfBeginTag = -1 Or indexOfEndTag = -1) Then
            Throw New ArgumentException("Invalid data structure for method DiagnosisOverview")
        End If

        Return ((indexOfEndTag - indexOfBeginTag) / MV_GRP_SIZE)
    End Function

    ''' <summary>
    ''' The selected-value argument holds a 1-based menu index because menu item 0 is the disabled
    ''' header; 0 is taken as "first value".
    ''' </summary>
    Private Sub CreateValueSelection()
        If (m_args(PARAM_SELECTED_MV).IntValue = 0) Then
            m_args(PARAM_SELECTED_MV).IntValue = 1
        End If

        cms_ValueSelection.Items.Clear()

        ' The header is disabled so it can't be chosen, but it keeps indexes of real values one
        ' higher than their block position.
        Dim ti As ToolStripMenuItem = DirectCast(cms_ValueSelection.Items.Add(m_Translator.GetEntry(NAME_SELECT_MEASUREMENT_VALUE)), ToolStripMenuItem)
        ti.Enabled = False

        For i As Integer = 0 To m_NumOfMV - 1
            ' Menu texts are the Names of the value arguments; ReadValues and GetMeasurementValue
            ' find the selected value again by matching this text.
            ti = DirectCast(cms_ValueSelection.Items.Add(m_args(i * MV_GRP_SIZE + m_MvOffset).Name), ToolStripMenuItem)
            AddHandler ti.Click, AddressOf ValueSelection_Click

            If (i = m_args(PARAM_SELECTED_MV).IntValue - 1) Then
                ti.Checked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the status item of every group plus the value and unit items of the checked
    ''' measurement value into one asynchronous group read; e.g. two groups and one selected value
    ''' give four items.
    ''' </summary>
    Private Sub ReadValues()
        Dim a_read_items() As String = New String() {}
        Dim ti As ToolStripMenuItem
        Dim i As Integer

        ' Frame messages are suppressed during the read and the change is pushed out through
        ' updateDataEvent; ReadAsyncEvent clears the flag when the read is complete.
        m_args(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 1
        RaiseEvent updateDataEvent(Me, Nothing)

        For i = 0 To m_NumOfStatusGrps - 1
            ReDim Preserve a_read_items(a_read_items.Length)
            a_read_items(a_read_items.Length - 1) = m_args(PARAMETER_OFFSET + (i * STATUS_GRP_SIZE) + START_STOP_TAG_SIZE).CommunicationItem
        Next

        For Each ti In cms_ValueSelection.Items
            If ti.Checked Then
                For j As Integer = 0 To m_NumOfMV
                    If (m_args(j * MV_GRP_SIZE + m_MvOffset).Name = ti.Text) Then
                        ReDim Preserve a_read_items(a_read_items.Length)
                        a_read_items(a_read_items.Length - 1) = m_args(j * MV_GRP_SIZE + m_MvOffset).CommunicationItem

                        ReDim Preserve a_read_items(a_read_items.Length)
                        a_read_items(a_read_items.Length - 1) = m_args(j * MV_GRP_SIZE + m_MvOffset + 1).CommunicationItem
                    End If
                Next
            End If
        Next

        ' Items are registered before the read is issued so that early replies already find them
        ' in the counter.
        m_TransactionCounter.Add(a_read_items, JALDETO.GUI.CTransactionCounter.eTransactionType.each)
        m_Communication.readAsyncGroup(a_read_items)

        ' Started after every read; only completion, a communication error or Close stops it.
        m_CommWatchdog.Start()
    End Sub

    ''' <summary>
    ''' Emptying the counter first means replies still arriving for aborted items are ignored by
    ''' both handlers.
    ''' </summary>
    Private Sub AbortCommunication()
        m_TransactionCounter.Reset()

        If Not m_Communication Is Nothing Then
            m_Communication.abortAllAsync()
        End If
    End Sub

    ''' <summary>
    ''' Takes the highest eErrorCategory value over all groups, so the enum's numeric order decides
    ''' which category wins; with no groups the result is ecNoError.
    ''' </summary>
    Private Function GetStatus() As CGlobals.eErrorCategory
        Dim mostSevere As CGlobals.eErrorCategory = CGlobals.eErrorCategory.ecNoError

        For i As Integer = 0 To m_NumOfStatusGrps - 1
            If m_StatusGroups(i).GetCurrentErrorCategory(m_args(PARAMETER_OFFSET + (i * STATUS_GRP_SIZE) + START_STOP_TAG_SIZE).IntValue) > mostSevere Then
                mostSevere = m_StatusGroups(i).GetCurrentErrorCategory(m_args(PARAMETER_OFFSET + (i * STATUS_GRP_SIZE) + START_STOP_TAG_SIZE).IntValue)
            End If
        Next

        Return mostSevere
    End Function

    ''' <summary>
    ''' Builds "Name: formatted value  Unit" for the checked menu entry, formatting DoubleValue with
    ''' the edit-format argument as the pattern; returns an empty string if no entry is checked.
    ''' </summary>
    Private Function GetMeasurementValue() As String
        Dim ret As String = ""

        For Each ti As ToolStripMenuItem In cms_ValueSelection.Items
            If ti.Checked Then
                For i As Integer = 0 To m_NumOfMV
                    If (m_args(i * MV_GRP_SIZE + m_MvOffset).Name = ti.Text) Then
                        ret = m_args(i * MV_GRP_SIZE + m_MvOffset).Name & ": " & _
                             IXRIRIO.CommonTools2.CAnsiCFormatter.formatString(m_args(i * MV_GRP_SIZE + m_MvOffset + MV_EDIT_FORMAT_OFFSET).Value, _
                                                                              m_args(i * MV_GRP_SIZE + m_MvOffset).DoubleValue) & _
                             "  " & m_args(i * MV_GRP_SIZE + m_MvOffset).Unit
                    End If
                Next
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' The update interval argument is in seconds; e.g. 5 gives 5000 ms, and System.Timers.Timer
    ''' rejects an interval of zero or less with ArgumentException.
    ''' </summary>
    Private Sub StartTimer()
        m_IntervalTimer.Interval = (m_args(PARAM_UPDATE_INTERVAL).DoubleValue * 1000)
        m_IntervalTimer.Start()
    End Sub

    Private Sub StopTimer()
        m_IntervalTimer.Stop()
    End Sub

    ''' <summary>
    ''' The previous state is kept only to decide whether ReadStatus hides the status label.
    ''' </summary>
    Private Sub SetState(ByVal a_State As State)
        Dim prevState As State = m_CurrentState

        m_CurrentState = a_State

        'Set appropriate color
        lbl_MeasurementValue.ForeColor = m_ManufacturerInfo.IdentificationAreaForeColor

        Select Case a_State
            Case State.Disabled
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_DISABLED)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_Inactive
                ' A No cursor on the icon also marks it as inactive: pbx_StatusIcon_Click only
                ' reacts while the cursor is Hand.
                pbx_StatusIcon.Cursor = Cursors.No
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = False

            Case State.Paused
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_PAUSED)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_Inactive
                pbx_StatusIcon.Cursor = Cursors.No
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = False
            Case State.NoComm
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_DIAG_PASSIVE)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_Inactive
                pbx_StatusIcon.Cursor = Cursors.No
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = False

            Case State.ReadStatus
                ' After Paused or Disabled the label still shows that text, so it is hidden until
                ' a real status is displayed.
                If (prevState = State.Paused Or prevState = State.Disabled) Then
                    lbl_DeviceStatus.Visible = False
                Else
                    lbl_DeviceStatus.Visible = True
                End If
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = True
                lbl_MeasurementValue.Text = m_Translator.GetEntry(NAME_READ_FROM_DEVICE)

                ' The read is issued after the labels are set, so the reading text is visible
                ' while replies are pending.
                ReadValues()

            Case State.CommError
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_DIAG_PASSIVE)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_Inactive
                pbx_StatusIcon.Cursor = Cursors.No
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = False

                ' A communication error keeps polling: the next interval returns to ReadStatus and
                ' tries again.
                StartTimer()

            Case State.DisplayNoError
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_NO_ERROR)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.status_OK
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = True
                lbl_MeasurementValue.Text = GetMeasurementValue()

                StartTimer()

            Case State.DisplayWarning
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_DEVICE_REPORTS_WARNING)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.status_Warning
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = True
                lbl_MeasurementValue.Text = GetMeasurementValue()

                StartTimer()

            Case State.DisplayError
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_ERROR_MODE)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.status_Error
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                ' In error and failure states the measurement value is hidden rather than shown.
                lbl_MeasurementValue.Visible = False

                StartTimer()

            Case State.DisplayMaintenanceRequired
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_MAINTENANCE_REQUIRED)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_MaintenanceRequired
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = True
                lbl_MeasurementValue.Text = GetMeasurementValue()

                StartTimer()

            Case State.DisplayOutOfSpecification
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_OUT_OF_SPEC)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_OutOfSpec
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = True
                lbl_MeasurementValue.Text = GetMeasurementValue()

                StartTimer()

            Case State.DisplayFunctionCheck
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_FUNCTION_CHECK)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_FunctionCheck
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = True
                lbl_MeasurementValue.Text = GetMeasurementValue()

                StartTimer()

            Case State.DisplayDeviceFailure
                lbl_DeviceStatus.Visible = True
                lbl_DeviceStatus.Text = m_Translator.GetEntry(NAME_DEVICE_FAILURE)
                pbx_StatusIcon.Visible = True
                pbx_StatusIcon.Image = My.Resources.NE107_Failure
                pbx_StatusIcon.Cursor = Cursors.Hand
                pbx_Border.Visible = True
                lbl_MeasurementValue.Visible = False

                StartTimer()
        End Select

    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Requests the diagnosis function node, passing the function id argument in both parameters of
    ''' the event args.
    ''' </summary>
    Private Sub lbl_AdditionalInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent OpenDTMFunctionNodeRequestedEvent(Me, New OpenDTMFunctionNodeRequestedEventArgs(m_args(PARAM_DIAG_FUNC_ID).Value, _
                                                                                              m_args(PARAM_DIAG_FUNC_ID).Value))

    End Sub

    Private Sub pbx_ValueSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbx_ValueSelection.Click
        ' Opens the icon's context menu 16 pixels below its top-left corner.
        pbx_ValueSelection.ContextMenuStrip.Show(pbx_ValueSelection, 0, 16)
    End Sub

    Private Sub ValueSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clears every check mark, including the header's, and stores the menu index of the
        ' clicked entry; as the header is index 0, the stored value is the 1-based value number.
        For i As Integer = 0 To cms_ValueSelection.Items.Count - 1
            DirectCast(cms_ValueSelection.Items(i), ToolStripMenuItem).Checked = False
            If (cms_ValueSelection.Items(i) Is sender) Then
                m_args(PARAM_SELECTED_MV).IntValue = i
                RaiseEvent updateDataEvent(Me, Nothing)
            End If
        Next

        DirectCast(sender, ToolStripMenuItem).Checked = True

        ' In an active state the new value is read at once instead of waiting for the next
        ' interval; idle states only store the choice.
        If Not (m_CurrentState = State.NoComm Or _
                m_CurrentState = State.Disabled Or _
                m_CurrentState = State.Paused) Then
            StopTimer()
            SetState(State.ReadStatus)
        End If
    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a worker thread, so the handler re-enters itself on
    ''' the UI thread; exceptions from Invoke are discarded.
    ''' </summary>
    Private Sub m_IntervalTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_IntervalTimer.Elapsed
        If Me.InvokeRequired Then
            Try
                Me.Invoke(New TimerIntervalElapsed(AddressOf m_IntervalTimer_Elapsed), sender, e)
            Catch ex As Exception

            End Try
        Else
            ' The interval timer is stopped before reading so it cannot fire again while a read is
            ' pending.
            StopTimer()
            SetState(State.ReadStatus)
        End If
    End Sub

    Private Sub m_CommWatchdog_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_CommWatchdog.Elapsed
        If Me.InvokeRequired Then
            Try
                Me.Invoke(New TimerIntervalElapsed(AddressOf m_CommWatchdog_Elapsed), sender, e)
            Catch ex As Exception

            End Try
        Else
            ' Emptying the counter makes any late replies of the abandoned read ignored before a
            ' new read is started.
            m_CommWatchdog.Stop()
            m_TransactionCounter.Reset()
            SetState(State.ReadStatus)
        End If
    End Sub

    ''' <summary>
    ''' Handles resizing of either the icon or its border and re-pins all panel elements to fixed
    ''' sizes and positions.
    ''' </summary>
    Private Sub pbx_StatusIcon_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbx_StatusIcon.Resize, pbx_Border.Resize
        pbx_StatusIcon.Size = New Size(31, 31)
        pbx_StatusIcon.Location = New Point(8, 15)
        pbx_Border.Size = New Size(36, 36)
        pbx_Border.Location = New Point(6, 13)
        pbx_ValueSelection.Size = New Size(36, 14)
        pbx_ValueSelection.Location = New Point(6, 55)
        lbl_DeviceStatus.Location = New Point(52, 21)
        lbl_MeasurementValue.Location = New Point(52, 54)
    End Sub

    Private Sub pbx_StatusIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbx_StatusIcon.Click
        If pbx_StatusIcon.Cursor = Cursors.Hand Then
            ' Only the function id is passed here; the second parameter is left empty, unlike the
            ' additional-info click.
            RaiseEvent OpenDTMFunctionNodeRequestedEvent(Me, New OpenDTMFunctionNodeRequestedEventArgs(m_args(PARAM_DIAG_FUNC_ID).Value, _
                                                                                                  String.Empty))
        End If
    End Sub

    ''' <summary>
    ''' Marshalled to the UI thread like the timer handlers; errors for items not in the counter,
    ''' such as those of an abandoned read, are ignored.
    ''' </summary>
    Private Sub m_Communication_ErrorAsyncEvent(ByVal a_args As PrivateFunctions.ICommunicationItemEventArgs) Handles m_Communication.ErrorAsyncEvent
        If Me.InvokeRequired Then
            Try
                Me.Invoke(New ErrorAsyncEvent(AddressOf m_Communication_ErrorAsyncEvent), a_args)
            Catch ex As Exception

            End Try
        Else
            If (m_TransactionCounter.CommItemExists(a_args.Item, JALDETO.GUI.CTransactionCounter.eTransactionType.each)) Then
                ' One failed item aborts the whole group read; CommError then starts the interval
                ' timer, so the watchdog is no longer needed.
                AbortCommunication()
                SetState(State.CommError)
                m_CommWatchdog.Stop()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marshalled to the UI thread; only replies for pending items are counted, so late replies
    ''' after a reset or abort change nothing.
    ''' </summary>
    Private Sub m_Communication_ReadAsyncEvent(ByVal a_args As PrivateFunctions.IReadItemEventArgs) Handles m_Communication.ReadAsyncEvent
        If Me.InvokeRequired Then
            Try
                Me.Invoke(New ReadAsyncEvent(AddressOf m_Communication_ReadAsyncEvent), a_args)
            Catch ex As Exception

            End Try
        Else
            If (m_TransactionCounter.CommItemExists(a_args.Item, JALDETO.GUI.CTransactionCounter.eTransactionType.each)) Then
                m_TransactionCounter.Remove(a_args.Item, JALDETO.GUI.CTransactionCounter.eTransactionType.each)

                ' Every argument sharing the reply's communication item receives the value, not
                ' just the first match.
                For Each ma As JALDETO.GUI.CMyFunctionArguments In m_args
                    If (ma.CommunicationItem = a_args.Item) Then
                        ma.Value = a_args.Value
                    End If
                Next

                ' The last outstanding reply ends the read: the watchdog stops, frame messages are
                ' allowed again, and ValuesAvailable waits for the next
                ' UpdateDataToExternalControl to choose the display state.
                If (m_TransactionCounter.Count = 0) Then
                    m_CommWatchdog.Stop()
                    m_args(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = CInt(False)
                    SetState(State.ValuesAvailable)
                    RaiseEvent updateDataEvent(Me, Nothing)
                End If
            End If
        End If
    End Sub

#End Region
End Class
