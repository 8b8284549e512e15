Imports JALDETO.GUI
Imports JALDETO.HART


''' <summary>
''' A1545: Implementation of Simulation Current Output for <see cref="CHartDTMs">all HART based devices</see>.
''' </summary>
''' <remarks>
''' <para><strong>History:</strong></para><list type="bullet">
''' <item>2010-09-14: A0000023883: Problem with floating numbers (German PC-settings)</item>
''' <item>2010-09-02: Fixed bug in order to check DTM availability before opening of dialog for A0000023732</item>
''' <item>2010-05-19: Layout changes for A0000023316</item>
''' <item>2009-09-15: Visibility of Checkbox depends on ErrorCurrent in Cdd</item>
''' <item>2009-04-14: Implemented suggestion on 12318</item>
''' <item>2008-08-20: 0000011300: Current Output Simulation for HART protocol, implemValue in % value instead of mA value
''' 0000012318: HART Current Simulation times out
''' 0000010707: annoying Message boxes, just when entering Current Output simulation mode</item>
''' <item>2008-06-09: Name Current to CurrentOutputSimulation2 on 11300</item>
''' <item>2007-07-04: ID 9689 - monitor current state (enabled, disabled), as DTM can be disabled instead 
'''  of beeing fully removed; do not start content, if not enabled; make comm objects available at 
''' 'AppEnvironment.Communication's (ID 9358) For rev level residing on HARTLib.</item>
''' <item>2006-07-18: subclassed from CAppPrivateFunctionBase; 
'''                        for ID 6599. Changed text for panel State, added I_Error checkbox. 
'''                        Other GUI changes. Cosmetics.</item>
''' </list>
''' </remarks>
Partial Friend Class CHARTCurrentOutputSimulation2
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region "Private constant definitions"

    ''' <summary>
    ''' The command parameter index for enter exit fixed current mode.
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History:</strong></para><list type="bullet">
    ''' <item>2007-07-12: For CHartDTMs (ID 9689)</item>
    ''' </list>
    ''' </remarks>
    Private Const PARAM_ENTER_EXIT_FIXED_CURRENT_MODE As Integer = 0

    ''' <summary>
    ''' The command parameter index for minimum current.
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History:</strong></para><list type="bullet">
    ''' <item>2006-07-18: subclassed from CAppPrivateFunctionBase; Cosmetics.</item>
    ''' </list>
    ''' </remarks>
    Private Const PARAM_MIN_CURRENT As Integer = 1

    ''' <summary>
    ''' The command parameter index for maximum current.
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History:</strong></para><list type="bullet">
    ''' <item>2006-07-18: subclassed from CAppPrivateFunctionBase; Cosmetics.</item>
    ''' </list>
    ''' </remarks>
    Private Const PARAM_MAX_CURRENT As Integer = 2

    ''' <summary>
    ''' The command parameter index for error current.
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History:</strong></para><list type="bullet">
    ''' <item>2006-07-18: subclassed from CAppPrivateFunctionBase; Cosmetics.</item>
    ''' </list>
    ''' </remarks>
    Private Const PARAM_ERROR_CURRENT As Integer = 3

    '''<summary>
    ''' The name of the string containing Current Output Simulation
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_LABEL_CURRENT_OUTPUT_SIMULATION As String = "HARTLib.LBL_CurrentOutputSimulation"

    '''<summary>
    ''' The name of the string on start simulation button
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_BUTTON_START_SIMULATION As String = "HARTLib.Start"

    '''<summary>
    ''' The name of the string on stop simulation button
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_BUTTON_STOP_SIMULATION As String = "HARTLib.Stop"

    '''<summary>
    ''' The name of the string SIM_Inactive
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_SIMULATION_INACTIVE As String = "HARTLib.SIM_Inactive"

    '''<summary>
    ''' The name of the string SIM_Active
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_SIMULATION_ACTIVE As String = "HARTLib.SIM_Active"

    '''<summary>
    ''' The name of the string Current in mA
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_LABEL_CURRENT_IN_MA As String = "HARTLib.LBL_CurrentInMA"

    '''<summary>
    ''' The name of the string Value in Unit
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_LABEL_VALUE_IN_UNIT As String = "HARTLib.LBL_ValueInUnit"

    '''<summary>
    ''' The name of the string Simulate Error Current
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_CHECKBOX_SIMULATE_ERROR_CURRENT As String = "HARTLib.CBX_SimulateErrorCurrent"

    '''<summary>
    ''' The name of the string Simulation still running
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_MESSAGE_SIMULATION_STILL_RUNNING As String = "HARTLib.MSG_SimulationStillRunning"

    '''<summary>
    ''' The name of the string Simulation
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_CAPTION_SIMULATION As String = "HARTLib.CAP_Simulation"

    '''<summary>
    ''' The name of the string Set Simulated PV to
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_MESSAGE_SIMULATE_VALUE As String = "HARTLib.MSG_SimulateValue"

    '''<summary>
    ''' The name of the string Unable to enter simulation mode
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_UNABLE_TO_ENTER_SIMULATION_MODE As String = "HARTLib.MSG_UnableToEnterSimulationMode"

    ''' <summary>
    ''' The name of the string Unable to set simulated PV to value
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_UNABLE_TO_SET_SIMULATION_VALUE As String = "HARTLib.MSG_UnableToSetSimulationValue"

    '''<summary>
    ''' The name of the string Unable to leave simulation mode
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_UNABLE_TO_LEAVE_SIMULATION_MODE As String = "HARTLib.MSG_UnableToLeaveSimulationMode"

    ''' <summary>
    ''' The name of the message, shown if start simulation button is pressed
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2009-04-14: Set NAME_BUTTON_START_SIMULATION back to Start (changes in LBL_AT_States on 11235)</item>
    ''' <item>2008-11-28: Implemented suggestion A0000008972 </item>
    ''' <item>2008-06-06: Changes on 11300</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_START_SIMULATION_MSG As String = "HARTLib.StartSimulationMsg"

    ''' <summary>
    ''' The name of the caption, shown if start simulation button is pressed
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2008-11-28: Implemented suggestion A0000008972 </item>
    ''' <item>2008-06-06: Changes on 11300</item>
    ''' </list>
    ''' </remarks>
    Private Const NAME_START_SIMULATION_CAP As String = "HARTLib.StartSimulationCap"

    ''' <summary>
    ''' The placeholder for device unit as string
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2008-08-20: Generated on 11300</item>
    ''' </list>
    ''' </remarks>
    Private Const PLACEHOLDER_UNIT As String = "[UNIT]"

#End Region
#Region "Controls and variables"

    '''<summary>
    ''' The current state of the Dialog
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private m_CurrentState As eSimulationState

    '''<summary>
    ''' Stores previous current vale if new value can't be set to Device
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private m_PreviousCurrentValue As Double

#End Region
#Region "constructors"

    '''<summary>
    ''' Initializes a new instance of the class
    '''</summary>
    '''<param name="a_args"> The function arguments passed by the host application when starting the function</param>
    '''<param name="a_env"> The environment data object containing global configuration information, like the current language.</param>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Public Sub New(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        ' MyInitialize reads FunctionArguments, the translator and the designer controls, so it
        ' must run after both the base constructor and InitializeComponent.
        MyBase.New(a_args, a_env)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' my Initialization
        MyInitialize()

    End Sub

#End Region
#Region "Methodes"

    '''<summary>
    ''' My initialization
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub MyInitialize()

        Me.lbl_Headline.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel1.BackColor = Me.ManufacturerInfo.IdentificationAreaBackColor

        ' The dictionary must be loaded before SetLanguage and the GetEntry calls below, since
        ' they look up entries from it.
        Me.Translator.AddDictionaryFile("HARTLibDictionary")

        ' Translate the controls
        SetLanguage(Me.AppEnvironment.Language)

        ' Set Start Button Text
        btn_StartStopSimulation.Text = Me.Translator.GetEntry(NAME_BUTTON_START_SIMULATION)

        ' Init CurrentInput and current Output
        tbr_CurrentValue.Minimum = CInt(Me.FunctionArguments(PARAM_MIN_CURRENT).DoubleValue * 10)
        ' Slider limits are in tenths of a milliampere, so 4.0 mA gives 40 and 20.0 mA gives 200.
        ' Minimum is set before Maximum.
        tbr_CurrentValue.Maximum = CInt(Me.FunctionArguments(PARAM_MAX_CURRENT).DoubleValue * 10)
        ' This is set only after the range, so the starting value lies within the new limits.
        SimulationValue = Me.FunctionArguments(PARAM_MIN_CURRENT).DoubleValue
        m_PreviousCurrentValue = SimulationValue

        ' Set Min and Max Label Text
        lbl_CurrentMin.Text = String.Concat(Me.FunctionArguments(PARAM_MIN_CURRENT).Value, " mA")
        lbl_CurrentMax.Text = String.Concat(Me.FunctionArguments(PARAM_MAX_CURRENT).Value, " mA")

        '*************************************************************
        ' Get a default current Settings, set some parameters
        '*************************************************************

        ' range can never be changed
        ctl_CurrentOutputSettings.RangeMin = 0
        ' The x axis is fixed to 0 to 100 percent to match the "[%]" axis text set in SetLanguage.
        ctl_CurrentOutputSettings.RangeMax = 100
        ctl_CurrentOutputSettings.ScaleMin = 0
        ctl_CurrentOutputSettings.ScaleMax = 100

        ' sync the CurrentOutput-Slider with the Settings on the Report
        ctl_CurrentOutputSettings.CurrentMin = Me.FunctionArguments(PARAM_MIN_CURRENT).DoubleValue
        ctl_CurrentOutputSettings.CurrentMax = Me.FunctionArguments(PARAM_MAX_CURRENT).DoubleValue

        ' init current
        ctl_CurrentOutputSettings.ActualCurrent = SimulationValue

        ctl_CurrentOutputSettings.ScaleLabelsVisible = False
        ' The error current marker is loaded now but stays hidden until the checkbox is checked.
        ctl_CurrentOutputSettings.ErrorCurrent = Me.FunctionArguments(PARAM_ERROR_CURRENT).DoubleValue
        ctl_CurrentOutputSettings.ErrorCurrentVisible = False

        'Assign a function to obtain Compass of Current Value
        ctl_CurrentOutputSettings.ActualCurrentLabelCompassMethod = AddressOf MyGetActualCurrentLabelCompass

        'Set current state
        SetNewState(eSimulationState.SimulationNotRunning)

        ' set Checkbox 'Simulate Error Current' Visibility
        If (Me.FunctionArguments(PARAM_ERROR_CURRENT).DoubleValue <> 0.0) Then
            ' An error current argument of exactly 0.0 hides the checkbox; any other value shows
            ' it.
            Me.cbx_SimulateErrorCurrent.Visible = True
        Else
            Me.cbx_SimulateErrorCurrent.Visible = False
        End If

        ' Without a communication object the whole screen is disabled. The same rule is applied
        ' again whenever external data updates finish.
        If (Me.AppEnvironment.Communication Is Nothing) Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If

        ' Center Panel2
        CenterCtrl()

    End Sub

    '''<summary>
    ''' Center the Content on the Form
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2009-08-03: ActualCurrent not moved to middle on dialog, when current dialog opened on screen A0000018585 for SE34 and SE51</item>
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub CenterCtrl()
        ' Centers Panel2 inside Panel3 using integer pixels. For example, Panel3 at 744x486 and
        ' Panel2 at 638x424 give (53, 31). If Panel3 is smaller than Panel2, the coordinates go
        ' negative.
        Panel2.Location = New System.Drawing.Point(CInt((Panel3.Width / 2) - (Panel2.Width / 2)), CInt((Panel3.Height / 2) - (Panel2.Height / 2)))
    End Sub

    '''<summary>
    ''' Enter the SimulationMode
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub EnterSimulationMode(ByVal a_Value As Double)

        ' The state must be EnterSimulationMode before the write. CommTransactionsFinished uses it
        ' to switch to SimulationRunning, and CommTransactionsFinishedWithError uses it to pick
        ' the message.
        SetNewState(eSimulationState.EnterSimulationMode)
        ' Save value
        m_PreviousCurrentValue = a_Value
        'Set value
        Me.FunctionArguments(PARAM_ENTER_EXIT_FIXED_CURRENT_MODE).DoubleValue = a_Value

        'Open communications
        Me.ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.ValidateByEnter)

        'write to device
        WriteToDevice(Me.FunctionArguments(PARAM_ENTER_EXIT_FIXED_CURRENT_MODE))

    End Sub

    '''<summary>
    ''' Exit the Simulation Mode
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub ExitSimulationMode()

        ' this can never happen without current state, but sometimes the 
        ' state is not clear. So SetNewState 
        SetNewState(eSimulationState.LeaveSimulationMode)

        'Set value
        Me.FunctionArguments(PARAM_ENTER_EXIT_FIXED_CURRENT_MODE).DoubleValue = 0.0

        'write to device
        WriteToDevice(Me.FunctionArguments(PARAM_ENTER_EXIT_FIXED_CURRENT_MODE))

    End Sub

    '''<summary>
    ''' Simulate the Current
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub SetSimulationValue(ByVal a_Value As Double)

        ' Values reach the device only in SimulationRunning. In every other state the call is
        ' ignored and the slider position is not sent.
        Select Case m_CurrentState
            Case eSimulationState.SimulationRunning

                ' Save value
                m_PreviousCurrentValue = a_Value
                'Set value
                Me.FunctionArguments(PARAM_ENTER_EXIT_FIXED_CURRENT_MODE).DoubleValue = a_Value
                'write to device
                WriteToDevice(Me.FunctionArguments(PARAM_ENTER_EXIT_FIXED_CURRENT_MODE))

        End Select

    End Sub

    Private Sub SetNewState(ByVal a_State As eSimulationState)

        ' The state is stored before any control is touched. Unchecking the checkbox below raises
        ' CheckedChanged, which calls SetSimulationValue; because the state already reads
        ' SimulationNotRunning, that call writes nothing to the device.
        Me.m_CurrentState = a_State
        Select Case a_State
            Case eSimulationState.SimulationNotRunning
                btn_StartStopSimulation.Text = Me.Translator.GetEntry(NAME_BUTTON_START_SIMULATION)
                btn_StartStopSimulation.Enabled = True

                ' The error current checkbox is enabled only in SimulationRunning, so it cannot be
                ' toggled while nothing is being simulated.
                cbx_SimulateErrorCurrent.Enabled = False

                lbl_State.Text = Me.Translator.GetEntry(NAME_SIMULATION_INACTIVE)
                lbl_State.BackColor = Color.Transparent
                cbx_SimulateErrorCurrent.Checked = False

                ' Every return to SimulationNotRunning resets the slider, the stored previous
                ' value and the chart marker to the minimum current.
                SimulationValue = Me.FunctionArguments(PARAM_MIN_CURRENT).DoubleValue
                m_PreviousCurrentValue = SimulationValue
                ctl_CurrentOutputSettings.ActualCurrent = SimulationValue

            Case eSimulationState.EnterSimulationMode
                btn_StartStopSimulation.Text = Me.Translator.GetEntry(NAME_BUTTON_STOP_SIMULATION)
                ' The button is disabled during EnterSimulationMode and LeaveSimulationMode so a
                ' second click cannot start another transition before the first transaction
                ' finishes.
                btn_StartStopSimulation.Enabled = False

                cbx_SimulateErrorCurrent.Enabled = False
                lbl_State.Text = Me.Translator.GetEntry(NAME_SIMULATION_INACTIVE)
                lbl_State.BackColor = Color.Transparent

            Case eSimulationState.SimulationRunning
                btn_StartStopSimulation.Text = Me.Translator.GetEntry(NAME_BUTTON_STOP_SIMULATION)
                btn_StartStopSimulation.Enabled = True

                cbx_SimulateErrorCurrent.Enabled = True
                lbl_State.Text = Me.Translator.GetEntry(NAME_SIMULATION_ACTIVE)
                lbl_State.BackColor = Color.LightGreen

            Case eSimulationState.LeaveSimulationMode
                btn_StartStopSimulation.Text = Me.Translator.GetEntry(NAME_BUTTON_START_SIMULATION)
                btn_StartStopSimulation.Enabled = False

                cbx_SimulateErrorCurrent.Enabled = False
                lbl_State.Text = Me.Translator.GetEntry(NAME_SIMULATION_INACTIVE)
                lbl_State.BackColor = Color.Transparent

        End Select

    End Sub

    '''<summary>
    ''' Set the Simulate current value to the last value (not changed value)
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-09-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub SetPreviousCurrentValue()
        ' This restores both the slider and the chart marker, so the two match the last value
        ' sent.
        SimulationValue = m_PreviousCurrentValue
        ctl_CurrentOutputSettings.ActualCurrent = m_PreviousCurrentValue
    End Sub

    'Returns appropriate compass for Actual Current value.
    Public Function MyGetActualCurrentLabelCompass(ByVal a_ActualCurrent As Double) As C1.Win.C1Chart.LabelCompassEnum
        ' The label compass is always South, whatever the current.
        Return C1.Win.C1Chart.LabelCompassEnum.South
    End Function

    '''<summary>
    ''' Set the language of the screen
    '''</summary>
    '''<param name="a_strLanguage">Name of desired Language</param>
    '''<seealso cref="CJaldetoAuxPrivateGUI.SetLanguage"></seealso>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2010-09-24: Handle language change for A0000009590 on 15897</item>
    ''' <item>2010-09-22: Language change for A0000009590 on 15897</item>
    ''' <item>2007-09-21: added</item>
    ''' </list>
    ''' </remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        'Call overriden
        MyBase.SetLanguage(a_strLanguage)

        ' During construction this runs before SetNewState. The field still holds 0, which is
        ' SimulationNotRunning, so the Start text is shown.
        Select Case Me.m_CurrentState
            Case eSimulationState.SimulationNotRunning, eSimulationState.LeaveSimulationMode
                btn_StartStopSimulation.Text = Me.Translator.GetEntry(NAME_BUTTON_START_SIMULATION)
            Case eSimulationState.EnterSimulationMode, eSimulationState.SimulationRunning
                btn_StartStopSimulation.Text = Me.Translator.GetEntry(NAME_BUTTON_STOP_SIMULATION)
        End Select

        lbl_Headline.Text = Me.Translator.GetEntry(NAME_LABEL_CURRENT_OUTPUT_SIMULATION)
        If Me.m_CurrentState = eSimulationState.SimulationRunning Then
            lbl_State.Text = Me.Translator.GetEntry(NAME_SIMULATION_ACTIVE)
        Else
            lbl_State.Text = Me.Translator.GetEntry(NAME_SIMULATION_INACTIVE)
        End If
        ' Axis unit texts are fixed and not translated.
        ctl_CurrentOutputSettings.TextYAxis = "[mA]"
        ctl_CurrentOutputSettings.TextXAxis = "[%]"
        cbx_SimulateErrorCurrent.Text = Me.Translator.GetEntry(NAME_CHECKBOX_SIMULATE_ERROR_CURRENT)

    End Sub

#End Region
#Region "CAppPrivateFunctionBase overrides"

    '''<summary>
    ''' Close function
    '''</summary>
    '''<returns> True if the function can be closed, false otherwise. </returns>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Public Overrides Function Close() As Boolean

        ' Any state other than SimulationNotRunning, including the two transition states, asks
        ' before closing.
        If (Me.m_CurrentState = eSimulationState.SimulationNotRunning) Then
            If Not Me.ICommunication Is Nothing Then
                ' ICommunication can be Nothing here, so the close is guarded.
                Me.ICommunication.closeConnection()
            End If
            Return MyBase.Close()
        Else
            If Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry(NAME_MESSAGE_SIMULATION_STILL_RUNNING), Me.Translator.GetEntry(NAME_CAPTION_SIMULATION), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' Yes only requests leaving simulation mode and returns True. The connection is
                ' closed later, when the leave transaction completes or fails.
                ExitSimulationMode()
                Return True
            End If
        End If

        Return False

    End Function

#End Region
#Region "Properties"

    ''' <summary>
    ''' get or set current Value from Slider
    ''' </summary>
    ''' <value>The value.</value>
    ''' <remarks>
    ''' <para><strong>History:</strong></para><list type="bullet">
    ''' <item>2008-08-20: Min max on B3 in % values instead of mA on 11300</item>
    ''' </list>
    ''' </remarks>
    Private Property SimulationValue() As Double
        Get
            ' The slider works in tenths of a milliampere. For example, a slider value of 125
            ' reads as 12.5 mA.
            Return CDbl(tbr_CurrentValue.Value * 0.1)
        End Get
        Set(ByVal Value As Double)
            ' The value is scaled to tenths, and CInt rounds halves to even. The result must lie
            ' between the slider Minimum and Maximum, otherwise TrackBar throws
            ' ArgumentOutOfRangeException.
            tbr_CurrentValue.Value = CInt(Value * 10.0)
        End Set
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Events of Gui Elements                                                        '
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

#End Region
#Region "GUI Element EventHandlers"

    '''<summary>
    ''' Change Current
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    '''<param name="e"> The event data.</param>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub tbr_CurrentValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_CurrentValue.MouseUp

        ' A new value is sent only when the mouse is released, and only after the user confirms.
        ' Keyboard changes raise Scroll but not MouseUp, so they move the chart marker without
        ' writing to the device.
        If (Me.m_CurrentState = eSimulationState.SimulationRunning) Then

            If Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry(NAME_MESSAGE_SIMULATE_VALUE), Me.Translator.GetEntry(NAME_CAPTION_SIMULATION), MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' No is the default button, so an accidental Enter restores the previous value.
                SetSimulationValue(SimulationValue)
            Else
                ' Declining puts the slider and the chart back to the last value sent to the
                ' device.
                SetPreviousCurrentValue()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Scroll only previews the value on the chart; nothing is written here.
    ''' </summary>
    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbr_CurrentValue.Scroll
        ctl_CurrentOutputSettings.ActualCurrent = SimulationValue
    End Sub

    '''<summary>
    ''' Handles the click event of the button.
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2009-04-14: Set NAME_BUTTON_START_SIMULATION back to Start (changes in LBL_AT_States on 11235)</item>
    ''' <item>2008-11-28: Implemented suggestion A0000008972</item>
    ''' <item>2008-06-06: Changes on 11300</item>
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub btn_StartStopSimulation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_StartStopSimulation.Click
        ' Clicks in EnterSimulationMode or LeaveSimulationMode fall through and do nothing.
        Select Case Me.m_CurrentState
            Case eSimulationState.SimulationNotRunning
                Dim text As String = Me.Translator.GetEntry(NAME_START_SIMULATION_MSG)
                Dim caption As String = Me.Translator.GetEntry(NAME_START_SIMULATION_CAP)
                ' Unlike the value confirmation, Yes is the default here.
                Dim ret As DialogResult = Me.AppEnvironment.ShowMessage(text, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If ret = DialogResult.Yes Then
                    EnterSimulationMode(SimulationValue)
                End If
            Case eSimulationState.SimulationRunning
                ExitSimulationMode()
        End Select
    End Sub

    '''<summary>
    ''' Simulate Error Current
    '''</summary>
    '''<param name="sender"></param>
    '''<param name="e"></param>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub cbx_SimulateErrorCurrent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_SimulateErrorCurrent.CheckedChanged

        If (cbx_SimulateErrorCurrent.Checked) Then
            If (Me.m_CurrentState = eSimulationState.SimulationRunning) Then

                ' The slider is locked while the error current is forced, so a slider release
                ' cannot overwrite it.
                tbr_CurrentValue.Enabled = False
                ' The error current is written directly instead of through the slider, because it
                ' can lie below the slider minimum (3.6 mA against 4 mA in the designer defaults).
                SetSimulationValue(Me.FunctionArguments(PARAM_ERROR_CURRENT).DoubleValue)

                ctl_CurrentOutputSettings.ActualCurrentVisible = False
                ctl_CurrentOutputSettings.ErrorCurrentVisible = True
                'Set Error Current marker active
                ctl_CurrentOutputSettings.ErrorCurrentActive = True

            End If

        Else
            ' Unchecking writes the slider value again to replace the error current.
            ' SetSimulationValue sends it only while in SimulationRunning.
            tbr_CurrentValue.Enabled = True
            SetSimulationValue(SimulationValue)

            ctl_CurrentOutputSettings.ActualCurrentVisible = True
            ctl_CurrentOutputSettings.ErrorCurrentVisible = False

            'Set Error Current marker not active
            ctl_CurrentOutputSettings.ErrorCurrentActive = False

        End If


    End Sub

    '''<summary>
    ''' Our Resize handler
    '''</summary>
    '''<param name="sender"></param>
    '''<param name="e"></param>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub CHARTCurrentOutputSimulation2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' center panel
        CenterCtrl()
    End Sub

#End Region
#Region "CCurrentOutputSimulation related events, espacially the CExternalCommunications related events"

    ''' <summary>
    ''' Handler if data was disposed to custom contol objects
    ''' </summary>
    ''' <remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub CCurrentOutputSimulation_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        ' This repeats the enable rule from MyInitialize, because the communication object can
        ' appear or vanish after construction.
        If (Me.AppEnvironment.Communication Is Nothing) Then
            Me.Enabled = False
        Else
            ' 9689: Only enabled, if DTM is installed
            Me.Enabled = True
        End If


    End Sub

    '''<summary>
    ''' Handler for bus transaction complete, but watch out! This handler is also Triggerd if 
    ''' we only took a CHANGE command from the BUS!
    ''' </summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub CCurrentOutputSimulation_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished

        ' Completed transactions drive the state machine. Enter becomes running, and leave becomes
        ' not running and closes the connection. SimulationRunning is left unchanged because this
        ' event also fires for change commands received from the bus.
        Select Case Me.m_CurrentState
            Case eSimulationState.EnterSimulationMode
                SetNewState(eSimulationState.SimulationRunning)

            Case eSimulationState.SimulationRunning

            Case eSimulationState.LeaveSimulationMode
                SetNewState(eSimulationState.SimulationNotRunning)
                ' The connection opened in EnterSimulationMode is closed only once leaving has
                ' completed.
                Me.ICommunication.closeConnection()

        End Select

    End Sub

    '''<summary>
    ''' Handler for bus transaction Aborted by Error!
    ''' </summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Sub CCurrentOutputSimulation_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

        Dim text As String = ""
        Dim caption As String = Me.Translator.GetEntry(NAME_CAPTION_SIMULATION)

        Select Case Me.m_CurrentState
            Case eSimulationState.EnterSimulationMode
                text = Me.Translator.GetEntry(NAME_UNABLE_TO_ENTER_SIMULATION_MODE)

            Case eSimulationState.SimulationRunning
                'write a message about - could not set Slave
                text = Me.Translator.GetEntry(NAME_UNABLE_TO_SET_SIMULATION_VALUE)

            Case eSimulationState.LeaveSimulationMode
                text = Me.Translator.GetEntry(NAME_UNABLE_TO_LEAVE_SIMULATION_MODE)

        End Select

        Me.AppEnvironment.ShowMessage(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)

        ' Any failed transaction ends in SimulationNotRunning with the connection closed, which
        ' also resets the slider to the minimum.
        SetNewState(eSimulationState.SimulationNotRunning)
        Me.ICommunication.closeConnection()

    End Sub

#End Region
#Region "Enumerations"

    '''<summary>
    ''' <c>enum eSimulationState</c> simiulations states 
    '''</summary>
    '''<remarks>
    ''' <para><strong>History</strong></para>
    ''' <list type="bullet">
    ''' <item>2007-08-21: added</item>
    ''' </list>
    ''' </remarks>
    Private Enum eSimulationState
        ''' <summary>
        ''' 0 is the default value of the state field, so a new instance starts as
        ''' SimulationNotRunning.
        ''' </summary>
        SimulationNotRunning = 0
        EnterSimulationMode = 1
        SimulationRunning = 2
        LeaveSimulationMode = 3
    End Enum

#End Region

End Class
