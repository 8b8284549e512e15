' A user control that shows the device's current user level and lets the user submit a numeric
' value to reset a password. Construction maps fourteen positional function arguments into two
' structures, lays out the controls, fills all texts through SetLanguage and, when a communication
' object exists, starts reading the current user level. Reads and writes finish asynchronously, so
' m_MyState records what is pending; the finished and finished-with-error handlers branch on it,
' then return to Initial, the only state in which the button acts. Without a connection at start
' the state stays NotConnected until UpdateDataToExternalControlFinished sees a communication
' object and starts the initial read.
Imports IKS.DTM.PrivateFunctions
Imports CommonCTRLs

Namespace PrFunc_HART45Optiswirl4200
Partial Public Class UserLevelResetPassword
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region "internal declarations"
    ''' <summary>
    ''' The button click acts only in Initial, and the completion handlers distinguish
    ''' InitialReadingUserLevel from ResettingPassword to decide what to show.
    ''' </summary>
    Private Enum MyState
        NotConnected
        InitialReadingUserLevel
        Initial
        ResettingPassword
    End Enum

    'Only needed for interpreting the Dictionary to get informations about
    Private Structure UserLevelComboboxTextsArgs
        ''' <summary>
        ''' Filled from arguments 2 to 6 in this order; each Value is a dictionary key for a combo
        ''' item text, and the order matches the combo values 0 to 4 set in SetLanguage.
        ''' </summary>
        Dim m_User As IFunctionArgument
        Dim m_Operator As IFunctionArgument
        Dim m_Expert As IFunctionArgument
        Dim m_Service As IFunctionArgument
        Dim m_Factory As IFunctionArgument
    End Structure

    'parameters which were loaded from the dictionary at the initialization of the window
    Private Structure ArgData
        ''' <summary>
        ''' Label and text fields hold dictionary keys in Value; m_CurrentUserLevel receives the
        ''' level read from the device, m_ResetPassword carries the value written, and
        ''' m_FlagShowAccessLevel's IntValue selects the layout.
        ''' </summary>
        Dim m_LabelHeadline As IFunctionArgument
        Dim m_LabelCurrentUserLevel As IFunctionArgument
        Dim m_LabelResetPassword As IFunctionArgument
        Dim m_ButtonText As IFunctionArgument
        Dim m_CurrentUserLevel As IFunctionArgument
        Dim m_ResetPassword As IFunctionArgument
        Dim m_TextPasswordResetWithSuccess As IFunctionArgument
        Dim m_FlagShowAccessLevel As IFunctionArgument
        Dim m_Help_Text As IFunctionArgument
    End Structure


    'defined values for SetLaguage sub if access level - user is not zero (or no access level was handed over)
    Private Const PARAMETER_INPUT_PISITION_X As Integer = 227

    'defined values for SetLanguage sub if no access level - user is not zero (or no access level was handed over)
    Private Const LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y As Integer = 40

    Private m_MyState As MyState
    Private m_Arguments As ArgData
    Private m_ComboboxTexts As UserLevelComboboxTextsArgs
    ''' <summary>
    ''' Created in InitializeParameter and disposed in the Disposed handler.
    ''' </summary>
    Private m_Tooltip As ToolTip

#End Region

#Region "constructor"
    ''' <summary>
    ''' Builds only the designer controls; argument mapping, texts and the device read are skipped.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()

        ' Dictionaries must be registered before SetLanguage looks up any entry.
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        'Creates instances of all GUI-elements, possibly reading parameters (of GUI) from dictionary(ies)
        InitializeParameter()
        'Sets the language (TEXTS) of the GUI-elements and Requests (reading) the current values from the GUI-device (after Language was set!)
        SetLanguage(Me.AppEnvironment.Language)

        ' The button stays disabled until the initial read completes and SetStateToInitial enables
        ' it.
        m_MyState = MyState.InitialReadingUserLevel
        ButtonResetPassword.Enabled = False

        ' Without communication the control is disabled and the read is deferred until
        ' UpdateDataToExternalControlFinished finds a connection.
        If Me.ICommunication Is Nothing Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingUserLevel

            ' read current user level from DTM
            ReadInitialValues(a_args)

        End If
    End Sub
#End Region

#Region "Sub InitializeParameter"
    ''' <summary>
    ''' Must run before SetLanguage, which reads the mapped arguments and uses m_Tooltip.
    ''' </summary>
    Private Sub InitializeParameter()

        'init call to set all background colors having no individual position 
        'must be done due to purpose to have corrent ones 

        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        With m_Arguments
            ' Indexes are positional and must match the caller's argument order; index 10, mapped
            ' to m_CurrentUserLevel, is also the one ReadInitialValues requests.
            .m_LabelHeadline = Me.FunctionArguments(0)
            .m_LabelCurrentUserLevel = Me.FunctionArguments(1)
        End With

        With m_ComboboxTexts
            .m_User = Me.FunctionArguments(2)
            .m_Operator = Me.FunctionArguments(3)
            .m_Expert = Me.FunctionArguments(4)
            .m_Service = Me.FunctionArguments(5)
            .m_Factory = Me.FunctionArguments(6)
        End With


        With m_Arguments
            .m_LabelResetPassword = Me.FunctionArguments(7)
            .m_ButtonText = Me.FunctionArguments(8)
            .m_TextPasswordResetWithSuccess = Me.FunctionArguments(9)
            .m_CurrentUserLevel = Me.FunctionArguments(10)
            .m_ResetPassword = Me.FunctionArguments(11)
            .m_FlagShowAccessLevel = Me.FunctionArguments(12)
            .m_Help_Text = Me.FunctionArguments(13)
        End With

        'Setting all controls to a defined positions
        'changing of positions only as the parameter is an Integer-Value
        'items remain at their position as taken from Mask

        ComboBoxCurrentUserLevel.Location = New Point(PARAMETER_INPUT_PISITION_X, ComboBoxCurrentUserLevel.Location.Y)
        ButtonResetPassword.Location = New Point(PARAMETER_INPUT_PISITION_X, ButtonResetPassword.Location.Y)
        ' Masks the typed value.
        TextBoxResetPassword1.PasswordChar = "*"


        'change position of controls in case that Accesslevel-Parameter flag_showaccesslevel is not used (equals to zero)
        'controls are moved up by defined Drift
        If m_Arguments.m_FlagShowAccessLevel.IntValue = 0 Then

            ' With the flag at zero the user level row is hidden and the reset row moves up by 40
            ' pixels, e.g. a label at Y 100 ends at Y 60.
            LabelCurrentUserLevel.Visible = False
            ComboBoxCurrentUserLevel.Visible = False
            LabelResetPassword.Location = New Point(LabelResetPassword.Location.X, LabelResetPassword.Location.Y - LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y)
            TextBoxResetPassword1.Location = New Point(TextBoxResetPassword1.Location.X, TextBoxResetPassword1.Location.Y - LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y)
            ButtonResetPassword.Location = New Point(ButtonResetPassword.Location.X, ButtonResetPassword.Location.Y - LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y)
        End If


        ' Must exist before SetLanguage, which calls RemoveAll on it.
        m_Tooltip = New ToolTip()

    End Sub
#End Region

#Region "Sub SetLanguage"
    ''' <summary>
    ''' Can run again on a language change; it rebuilds the combo items with new texts while keeping
    ''' the selection.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        'Get the current configured Language and show all information in the configured Language according to the dictionary file
        LabelHeadline.Text = Me.Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        LabelCurrentUserLevel.Text = Me.Translator.GetEntry(m_Arguments.m_LabelCurrentUserLevel.Value)
        LabelResetPassword.Text = Me.Translator.GetEntry(m_Arguments.m_LabelResetPassword.Value)
        ButtonResetPassword.Text = Me.Translator.GetEntry(m_Arguments.m_ButtonText.Value)

        'add elements to the combox 
        Dim selectedIndex As Integer = ComboBoxCurrentUserLevel.SelectedIndex
        ' Clearing resets the selection, so the index saved just before is restored after the
        ' items are re-added; on the first call it is -1 and nothing is selected.
        ComboBoxCurrentUserLevel.Items.Clear()

        ' Each item's value equals its position, so the level read from the device can be used
        ' directly as SelectedIndex, e.g. level 2 selects the Expert item.
        Dim l_cboItemUserLevelUser As New ComboBoxItem
        l_cboItemUserLevelUser.arg = m_ComboboxTexts.m_User 'userlevel
        l_cboItemUserLevelUser.value = 0
        l_cboItemUserLevelUser.text = Me.Translator.GetEntry(m_ComboboxTexts.m_User.Value)

        Dim l_cboItemUserLevelOperator As New ComboBoxItem
        l_cboItemUserLevelOperator.arg = m_ComboboxTexts.m_Operator 'userlevel
        l_cboItemUserLevelOperator.value = 1
        l_cboItemUserLevelOperator.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Operator.Value)

        Dim l_cboItemUserLevelExpert As New ComboBoxItem
        l_cboItemUserLevelExpert.arg = m_ComboboxTexts.m_Expert 'userlevel
        l_cboItemUserLevelExpert.value = 2
        l_cboItemUserLevelExpert.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Expert.Value)

        Dim l_cboItemUserLevelService As New ComboBoxItem
        l_cboItemUserLevelService.arg = m_ComboboxTexts.m_Service 'userlevel
        l_cboItemUserLevelService.value = 3
        l_cboItemUserLevelService.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Service.Value)

        Dim l_cboItemUserLevelFactory As New ComboBoxItem
        l_cboItemUserLevelFactory.arg = m_ComboboxTexts.m_Factory 'userlevel
        l_cboItemUserLevelFactory.value = 4
        l_cboItemUserLevelFactory.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Factory.Value)

        ComboBoxCurrentUserLevel.Items.Add(l_cboItemUserLevelUser)
        ComboBoxCurrentUserLevel.Items.Add(l_cboItemUserLevelOperator)
        ComboBoxCurrentUserLevel.Items.Add(l_cboItemUserLevelExpert)
        ComboBoxCurrentUserLevel.Items.Add(l_cboItemUserLevelService)
        ComboBoxCurrentUserLevel.Items.Add(l_cboItemUserLevelFactory)
        ComboBoxCurrentUserLevel.SelectedIndex = selectedIndex

        'Tooltips
        m_Tooltip.RemoveAll()
        ' Tooltips stay visible for 15000 ms, i.e. 15 seconds.
        m_Tooltip.AutoPopDelay = 15000

        ' The same help text is attached to both labels and both inputs.
        m_Tooltip.SetToolTip(LabelCurrentUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(ComboBoxCurrentUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(LabelResetPassword, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(TextBoxResetPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))

    End Sub
#End Region

#Region "Sub SetStateToInitial"
    ''' <summary>
    ''' Common end point after every completed or failed transaction; re-enables the button so a new
    ''' reset can be started.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial
        ButtonResetPassword.Enabled = True

    End Sub
#End Region

#Region "Sub ReadInitialValues, calls subs from WritingFramework"
    Private Sub ReadInitialValues(ByVal a_args() As IFunctionArgument)
        ' Only argument 10 is requested; the result is picked up in the CommTransactionsFinished
        ' handler while the state is InitialReadingUserLevel.
        ReadFromDevice(New IFunctionArgument() {a_args(10)})
    End Sub
#End Region

#Region "Sub ButtonChangePassword_clic"
    ''' <summary>
    ''' The state check ignores clicks while a read or write is still pending; the button is
    ''' disabled and the state changed before writing so a second click cannot queue another write.
    ''' </summary>
    Private Sub ButtonChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonResetPassword.Click

        If (m_MyState = MyState.Initial) Then
            ButtonResetPassword.Enabled = False
            m_MyState = MyState.ResettingPassword
            ' The text box content is copied as an integer into argument 11, which is then the
            ' only argument written.
            m_Arguments.m_ResetPassword.IntValue = TextBoxResetPassword1.GetIntValue
            WriteToDevice(New IFunctionArgument() {m_Arguments.m_ResetPassword})
        End If
    End Sub
#End Region

#Region "Sub UserControl_CommTransactionsFinished"
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        ' Runs after any finished transaction; the state says whether it was the initial read or
        ' the password write.
        If (m_MyState = MyState.InitialReadingUserLevel) Then
            ' read current user level from DTM
            ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue
            SetStateToInitial()

            ButtonResetPassword.Enabled = True

        ElseIf (m_MyState = MyState.ResettingPassword) Then
            ' After a successful write, a translated success text is shown before returning to
            ' Initial.
            Dim l_eMessage As String
            l_eMessage = Me.Translator.GetEntry(m_Arguments.m_TextPasswordResetWithSuccess.Value)
            Me.AppEnvironment.ShowMessage(l_eMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)

            SetStateToInitial()
        End If
    End Sub
#End Region

#Region "Sub UserControl_CommTransactionsFinishedWithError"
    ''' <summary>
    ''' Only a failed initial read shows the connection message; in every state the control returns
    ''' to Initial, so after a failed write the button is enabled again without a message.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError

        If (m_MyState = MyState.InitialReadingUserLevel) Then
            Dim StrMsg As String = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            Dim StrMsgTitel As String = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            Dim l_eResponse As System.Windows.Forms.DialogResult = Me.AppEnvironment.ShowMessage(StrMsg, StrMsgTitel, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)

        End If
        SetStateToInitial()
    End Sub
#End Region

#Region "Sub UserLevelResetPassword_Disposed"
    Private Sub UserLevelResetPassword_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Guards against disposing twice and clears the reference afterwards.
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
#End Region

#Region "Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished"
    ''' <summary>
    ''' Tracks the current connection by enabling or disabling the control; a read is started only
    ''' when leaving NotConnected, so later updates do not read again.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
            If (m_MyState = MyState.NotConnected) Then
                m_MyState = MyState.InitialReadingUserLevel
                ReadInitialValues(FunctionArguments)
            End If
        End If

    End Sub
#End Region

End Class
End Namespace
