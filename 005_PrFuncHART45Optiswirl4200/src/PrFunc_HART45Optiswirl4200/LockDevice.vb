' Shows and changes a device lock setting through a state machine driven by communication events.
' The constructor maps sixteen function arguments into named slots and translates the labels. If a
' connection exists, it also reads the current lock status register. When that read finishes, bits
' 1 to 5 tick the five checkboxes and the combobox is rebuilt from them. Clicking the button
' writes the selected combobox value, and the end of that write triggers a re-read so the
' checkboxes show what the device now reports; m_MyState decides what each completion or error
' event means.
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI

Namespace PrFunc_HART45Optiswirl4200
<System.CLSCompliant(False)> _
Partial Public Class LockDevice
    Inherits CJaldetoAuxPrivateGUIComm
    ' -----------------------------------------------------------------
    '/ <exclude></exclude>
    Private Structure ArgData
        ''' <summary>
        ''' Each slot is filled from a fixed index of FunctionArguments in InitializeParameter; the
        ''' label and text slots carry dictionary keys whose Value is passed to the translator.
        ''' </summary>
        Public m_LabelHeadline As IFunctionArgument
        Public m_LabelStatus As IFunctionArgument
        Public m_LabelLockDevice As IFunctionArgument

        Public m_TextBitnumeratedFlag1 As IFunctionArgument
        Public m_TextBitnumeratedFlag2 As IFunctionArgument
        Public m_TextBitnumeratedFlag3 As IFunctionArgument
        Public m_TextBitnumeratedFlag4 As IFunctionArgument
        Public m_TextBitnumeratedFlag5 As IFunctionArgument

        Public m_ComboboxTextNr1 As IFunctionArgument
        Public m_ComboboxTextNr2 As IFunctionArgument
        Public m_ComboboxTextNr3 As IFunctionArgument
        Public m_ComboboxTextNr4 As IFunctionArgument

        Public m_ButtonTextPerformLock As IFunctionArgument

        ''' <summary>
        ''' Index 13: holds the lock status register read from the device; its IntValue is decoded
        ''' into the checkboxes.
        ''' </summary>
        Public m_CurrentLockStatus As IFunctionArgument
        ''' <summary>
        ''' Index 14: receives the chosen combobox value just before it is written to the device.
        ''' </summary>
        Public m_SetLockStatus As IFunctionArgument


        Public m_Help_Text As IFunctionArgument

    End Structure


    ''' <summary>
    ''' Phases of the read-write cycle. The communication handlers use the current phase to pick the
    ''' next step, so each read or write must set the phase before it starts.
    ''' </summary>
    Private Enum MyState
        NotConnected
        InitialReadingLockStatus
        Initial
        SettingNewLockStatus
        ReReadingLockStatus
    End Enum

    ' -----------------------------------------------------------------
    '/ <exclude></exclude>

    Private m_MyState As MyState
    Private m_Arguments As ArgData
    Private m_Tooltip As ToolTip
    ' -----------------------------------------------------------------
    '/ <exclude></exclude>

    Public Sub New()
        MyBase.New()
        'Designer Funktion
        InitializeComponent()

    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")


        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        InitializeParameter()
        ' Must follow InitializeParameter, because SetLanguage reads the m_Arguments slots and
        ' m_Tooltip, which are unset until then. The checkboxes are still unchecked here, so the
        ' combobox first gets all four choices.
        SetLanguage(Me.AppEnvironment.Language)


        ' Without a connection the control stays disabled in NotConnected;
        ' UpdateDataToExternalControlFinished starts the initial read later, once a connection
        ' appears.
        If ICommunication Is Nothing Then
            m_MyState = MyState.NotConnected

            Me.Enabled = False

            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", Windows.Forms.MessageBoxButtons.OK, _
            Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1)

        Else
            Me.Enabled = True
            ' The state is set before the read so that CommTransactionsFinished routes the result
            ' to SetLockStatusFlags.
            m_MyState = MyState.InitialReadingLockStatus
            ReadInitialValues(a_args)
        End If

    End Sub

    ''' <summary>
    ''' Assumes FunctionArguments holds at least sixteen entries, indices 0 to 15, in this fixed
    ''' order.
    ''' </summary>
    Private Sub InitializeParameter()

        Me.Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        m_Arguments.m_LabelHeadline = FunctionArguments(0)
        m_Arguments.m_LabelStatus = FunctionArguments(1)
        m_Arguments.m_LabelLockDevice = FunctionArguments(2)

        m_Arguments.m_TextBitnumeratedFlag1 = FunctionArguments(3)
        m_Arguments.m_TextBitnumeratedFlag2 = FunctionArguments(4)
        m_Arguments.m_TextBitnumeratedFlag3 = FunctionArguments(5)
        m_Arguments.m_TextBitnumeratedFlag4 = FunctionArguments(6)
        m_Arguments.m_TextBitnumeratedFlag5 = FunctionArguments(7)

        m_Arguments.m_ComboboxTextNr1 = FunctionArguments(8)
        m_Arguments.m_ComboboxTextNr2 = FunctionArguments(9)
        m_Arguments.m_ComboboxTextNr3 = FunctionArguments(10)
        m_Arguments.m_ComboboxTextNr4 = FunctionArguments(11)


        m_Arguments.m_ButtonTextPerformLock = FunctionArguments(12)

        m_Arguments.m_CurrentLockStatus = FunctionArguments(13)
        m_Arguments.m_SetLockStatus = FunctionArguments(14)

        m_Arguments.m_Help_Text = FunctionArguments(15)

        ' The constructor overwrites this state afterwards with either NotConnected or
        ' InitialReadingLockStatus.
        m_MyState = MyState.InitialReadingLockStatus
        m_Tooltip = New ToolTip()


    End Sub

    ''' <summary>
    ''' Rebuilds the lock choices from the checkbox flags. With no flag checked it offers four items
    ''' with values 0 to 3; otherwise it offers only the value-0 item. For example, if only
    ''' CheckBox3 is checked, the list holds a single item. Each item's value equals its list
    ''' position, so SelectedIndex = 0 selects the first item, and the later write sends the
    ''' selected item's value.
    ''' </summary>
    Sub SetLanguageCombobox(ByVal a_strLanguage As String)
        Dim IsLocked As Boolean
        Dim comboboxitem1 As ComboBoxItem

        IsLocked = True

        If CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or CheckBox4.Checked Or CheckBox5.Checked Then
            IsLocked = False
        End If


        ComboBoxLockDevice.Items.Clear()
        comboboxitem1 = New ComboBoxItem()
        comboboxitem1.arg = m_Arguments.m_ComboboxTextNr1
        comboboxitem1.value = 0
        comboboxitem1.text = Me.Translator.GetEntry(m_Arguments.m_ComboboxTextNr1.Value)
        ComboBoxLockDevice.Items.Add(comboboxitem1)

        If IsLocked Then
            Dim comboboxitem2 As ComboBoxItem
            Dim comboboxitem3 As ComboBoxItem
            Dim comboboxitem4 As ComboBoxItem

            comboboxitem2 = New ComboBoxItem()
            comboboxitem2.arg = m_Arguments.m_ComboboxTextNr2
            comboboxitem2.value = 1
            comboboxitem2.text = Me.Translator.GetEntry(m_Arguments.m_ComboboxTextNr2.Value)

            comboboxitem3 = New ComboBoxItem()
            comboboxitem3.arg = m_Arguments.m_ComboboxTextNr3
            comboboxitem3.value = 2
            comboboxitem3.text = Me.Translator.GetEntry(m_Arguments.m_ComboboxTextNr3.Value)

            comboboxitem4 = New ComboBoxItem()
            comboboxitem4.arg = m_Arguments.m_ComboboxTextNr4
            comboboxitem4.value = 3
            comboboxitem4.text = Me.Translator.GetEntry(m_Arguments.m_ComboboxTextNr4.Value)

            ComboBoxLockDevice.Items.Add(comboboxitem2)
            ComboBoxLockDevice.Items.Add(comboboxitem3)
            ComboBoxLockDevice.Items.Add(comboboxitem4)
        End If
        ComboBoxLockDevice.SelectedIndex = comboboxitem1.value


    End Sub

    ' -----------------------------------------------------------------
    '/ <exclude></exclude>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        LabelHeadline.Text = Me.Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        LabelLockStatus.Text = Me.Translator.GetEntry(m_Arguments.m_LabelStatus.Value)
        LabelLockDevice.Text = Me.Translator.GetEntry(m_Arguments.m_LabelLockDevice.Value)

        CheckBox1.Text = Me.Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag1.Value)
        CheckBox2.Text = Me.Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag2.Value)
        CheckBox3.Text = Me.Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag3.Value)
        CheckBox4.Text = Me.Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag4.Value)
        CheckBox5.Text = Me.Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag5.Value)

        SetLanguageCombobox(a_strLanguage)


        ButtonPerformLock.Text = Me.Translator.GetEntry(m_Arguments.m_ButtonTextPerformLock.Value)

        ' RemoveAll clears the previous language's tooltips before both controls get the new help
        ' text; AutoPopDelay keeps each tooltip visible for 15000 ms.
        m_Tooltip.RemoveAll()
        m_Tooltip.AutoPopDelay = 15000

        m_Tooltip.SetToolTip(Me.LabelLockDevice, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.ComboBoxLockDevice, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))

    End Sub
    ''' <summary>
    ''' Reads only the argument at index 13, the slot InitializeParameter maps to
    ''' m_CurrentLockStatus. The result arrives through CommTransactionsFinished or
    ''' CommTransactionsFinishedWithError.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IFunctionArgument)
        'Read the values
        Dim functionargs(0) As IFunctionArgument
        functionargs(0) = a_args(13)
        ReadFromDevice(functionargs)

    End Sub


    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial

        ButtonPerformLock.Enabled = True

    End Sub
    ''' <summary>
    ''' Decodes the lock status register: bit positions 1 through 5, as tested by Is_Bit_Set, map to
    ''' CheckBox1 through CheckBox5. The combobox is rebuilt afterwards because its choices depend
    ''' on these checkboxes.
    ''' </summary>
    Private Sub SetLockStatusFlags()
        Dim flagreg As Integer
        flagreg = m_Arguments.m_CurrentLockStatus.IntValue
        If SimpleHelpFunctions.Is_Bit_Set(flagreg, 1) Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If

        If SimpleHelpFunctions.Is_Bit_Set(flagreg, 2) Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If
        If SimpleHelpFunctions.Is_Bit_Set(flagreg, 3) Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If
        If SimpleHelpFunctions.Is_Bit_Set(flagreg, 4) Then
            CheckBox4.Checked = True
        Else
            CheckBox4.Checked = False
        End If
        If SimpleHelpFunctions.Is_Bit_Set(flagreg, 5) Then
            CheckBox5.Checked = True
        Else
            CheckBox5.Checked = False
        End If
        SetLanguageCombobox(Me.AppEnvironment.Language)

        Return

    End Sub
    ''' <summary>
    ''' Runs after a successful write so the checkboxes show the status the device reports
    ''' afterwards, not the requested value.
    ''' </summary>
    Private Sub ReReadLockStatus()
        m_MyState = MyState.ReReadingLockStatus
        'Read the values
        Dim functionargs(0) As IFunctionArgument
        functionargs(0) = m_Arguments.m_CurrentLockStatus
        ReadFromDevice(functionargs)
    End Sub
    Private Sub SetNewDeviceLockStatus()

        Try

            m_MyState = MyState.SettingNewLockStatus
            ' The combobox item's value, 0 to 3, becomes the value to write. If nothing is
            ' selected, the cast yields Nothing and reading value throws. The Catch then returns
            ' to Initial, which re-enables the button.
            m_Arguments.m_SetLockStatus.IntValue = CType(ComboBoxLockDevice.SelectedItem, ComboBoxItem).value
            'Write the values
            Dim functionargs(0) As IFunctionArgument
            functionargs(0) = m_Arguments.m_SetLockStatus
            WriteToDevice(functionargs)

        Catch ex As Exception
            ' Resetting here keeps the button from staying disabled when the write cannot be
            ' started.
            SetStateToInitial()
        End Try



    End Sub

    ''' <summary>
    ''' Acts only in the Initial state, so clicks during a read or write are ignored. The two checks
    ''' exclude each other: without communication a warning is shown; otherwise the button is
    ''' disabled until the write-and-reread cycle ends in SetStateToInitial.
    ''' </summary>
    Private Sub ButtonSetNewmeterTypeClick(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPerformLock.Click
        If m_MyState = MyState.Initial And ICommunication Is Nothing Then

            Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", Windows.Forms.MessageBoxButtons.OK, _
            Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button1)

        End If
        If m_MyState = MyState.Initial And Not ICommunication Is Nothing Then

            ButtonPerformLock.Enabled = False
            SetNewDeviceLockStatus()
        End If
    End Sub


    ''' <summary>
    ''' Advances the state machine. The initial read and the re-read both end by showing the flags
    ''' and returning to Initial, while a finished write starts the re-read. In Initial or
    ''' NotConnected the event is ignored.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        If m_MyState = MyState.InitialReadingLockStatus Then
            ' No error -> start showing the current command
            SetLockStatusFlags()
            SetStateToInitial()
            Return
        End If
        If m_MyState = MyState.SettingNewLockStatus Then
            ReReadLockStatus()
            Return
        End If
        If m_MyState = MyState.ReReadingLockStatus Then

            SetLockStatusFlags()
            SetStateToInitial()
            Return
        End If

    End Sub

    ''' <summary>
    ''' The message appears only when the first read fails. Errors during the write or re-read
    ''' return silently to Initial and leave the checkboxes at their last values.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        If m_MyState = MyState.InitialReadingLockStatus Then
            Dim message As String
            Dim caption As String
            message = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            caption = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            Dim response As DialogResult = Me.AppEnvironment.ShowMessage(message, caption, _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information, _
                MessageBoxDefaultButton.Button1)
        End If

        SetStateToInitial()

    End Sub
    ' -----------------------------------------------------------------
    '/ <exclude></exclude>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        ' Enables the control according to the connection. When the control was created without
        ' one, the initial read starts here, once, because the state leaves NotConnected.
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True

            If m_MyState = MyState.NotConnected Then
                m_MyState = MyState.InitialReadingLockStatus
                ReadInitialValues(Me.FunctionArguments)
            End If
        End If
    End Sub


    Private Sub LockDevice_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the field after disposing makes a repeated Disposed event do nothing.
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class
End Namespace
