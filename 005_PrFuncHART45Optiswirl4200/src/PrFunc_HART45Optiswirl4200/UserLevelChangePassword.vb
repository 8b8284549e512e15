' Shows the device's current user level and lets the user change a numeric password on the device.
' The constructor binds the incoming function arguments by position, translates the texts, and
' then either disables the control when there is no communication or starts a read of the user
' level. Device results come back through the CommTransactionsFinished and
' CommTransactionsFinishedWithError handlers, which decide what a finished transfer means from
' m_MyState. The normal cycle is InitialReadingUserLevel, then Initial, then SettingNewPassword on
' a click, then back to Initial. When communication appears later, the
' UpdateDataToExternalControlFinished handler restarts the read from NotConnected.
#Region " Imports "

Imports HARTLib
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.GUI.CStyleGuideColors
Imports System.Windows.Forms.TextBox

#End Region

Namespace PrFunc_HART45Optiswirl4200
Public Class UserLevelChangePassword

    Inherits CJaldetoAuxPrivateGUIComm

#Region " Constructor "

    ''' <summary>
    ''' Builds only the designer controls; it binds no arguments and starts no device read, so
    ''' m_Arguments, m_ComboboxTexts and m_Tooltip stay empty.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' InitializeParameter must run before SetLanguage, because SetLanguage reads the bound
    ''' argument values and calls RemoveAll on m_Tooltip, which InitializeParameter creates.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        InitializeParameter()

        SetLanguage(Me.AppEnvironment.Language)

        ' The level list exists only after SetLanguage has filled it; index 0 (User) is shown
        ' until the device value arrives.
        ComboBoxCurrentUserLevel.SelectedIndex = 0

        m_MyState = MyState.InitialReadingUserLevel

        ButtonChangePassword.Enabled = False

        ' With no communication the state becomes NotConnected, so the
        ' UpdateDataToExternalControlFinished handler can start the read once a connection exists.
        If Me.ICommunication Is Nothing Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingUserLevel
            ReadInitialValues(a_args)
        End If

    End Sub

#End Region

#Region " InitializeParameter "

    ''' <summary>
    ''' Binds arguments purely by position, indices 0 to 16, so FunctionArguments needs at least 17
    ''' entries or the indexing throws. Labels hold dictionary keys in Value, and the data arguments
    ''' carry IntValue to and from the device.
    ''' </summary>
    Private Sub InitializeParameter()

        Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        m_Arguments.m_LabelHeadline = Me.FunctionArguments(0)
        m_Arguments.m_LabelCurrentUserLevel = Me.FunctionArguments(1)
        m_ComboboxTexts.m_User = Me.FunctionArguments(2)
        m_ComboboxTexts.m_Operator = Me.FunctionArguments(3)
        m_ComboboxTexts.m_Expert = Me.FunctionArguments(4)
        m_ComboboxTexts.m_Service = Me.FunctionArguments(5)
        m_ComboboxTexts.m_Factory = Me.FunctionArguments(6)
        m_Arguments.m_LabelOldPassword = Me.FunctionArguments(7)
        m_Arguments.m_LabelNewPassword = Me.FunctionArguments(8)
        m_Arguments.m_LabelConformationPassword = Me.FunctionArguments(9)
        m_Arguments.m_ButtonText = Me.FunctionArguments(10)
        ' ReadInitialValues reads a_args(11) while the completion handler reads this field, so
        ' both rely on index 11 being the user level argument.
        m_Arguments.m_CurrentUserLevel = Me.FunctionArguments(11)
        m_Arguments.m_OldPassword = Me.FunctionArguments(12)
        m_Arguments.m_NewPassword = Me.FunctionArguments(13)
        m_Arguments.m_ConfirmationPassword = Me.FunctionArguments(14)
        m_Arguments.m_PasswordChangeWithSuccess = Me.FunctionArguments(15)
        m_Arguments.m_Help_Text = Me.FunctionArguments(16)

        ' Aligns the inputs at the x position of PARAMETER_INPUT_PISITION_X and keeps their
        ' designer y positions.
        ComboBoxCurrentUserLevel.Location = New System.Drawing.Point(PARAMETER_INPUT_PISITION_X, ComboBoxCurrentUserLevel.Location.Y)
        ButtonChangePassword.Location = New System.Drawing.Point(PARAMETER_INPUT_PISITION_X, ButtonChangePassword.Location.Y)
        ' Masks the typed digits in all three password boxes.
        TextBoxOldPassword1.PasswordChar = Convert.ToChar("*")
        TextBoxNewPassword1.PasswordChar = Convert.ToChar("*")
        TextBoxConfirmationPassword1.PasswordChar = Convert.ToChar("*")
        m_Tooltip = New ToolTip

    End Sub

#End Region

#Region " SetLanguage "

    ''' <summary>
    ''' Can run again on a language switch. Each text is looked up by the dictionary key held in the
    ''' bound argument's Value.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        LabelHeadline.Text = Me.Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        LabelCurrentUserLevel.Text = Me.Translator.GetEntry(m_Arguments.m_LabelCurrentUserLevel.Value)
        LabelOldPassword.Text = Me.Translator.GetEntry(m_Arguments.m_LabelOldPassword.Value)
        LabelNewPassword.Text = Me.Translator.GetEntry(m_Arguments.m_LabelNewPassword.Value)
        LabelPasswordConfirmation.Text = Me.Translator.GetEntry(m_Arguments.m_LabelConformationPassword.Value)
        ButtonChangePassword.Text = Me.Translator.GetEntry(m_Arguments.m_ButtonText.Value)

        ' Rebuilding the list drops the selection, so it is restored after the adds. The add order
        ' below must keep index equal to value, because the level is shown by index.
        Dim selectedIndex As Integer = ComboBoxCurrentUserLevel.SelectedIndex
        ComboBoxCurrentUserLevel.Items.Clear()

        ' Each item keeps its argument, its numeric level and its translated text; the level
        ' equals its list position.
        Dim itemUser As New ComboBoxItem
        itemUser.arg = m_ComboboxTexts.m_User
        itemUser.value = 0
        itemUser.text = Me.Translator.GetEntry(m_ComboboxTexts.m_User.Value)

        Dim itemOperator As New ComboBoxItem
        itemOperator.arg = m_ComboboxTexts.m_Operator
        itemOperator.value = 1
        itemOperator.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Operator.Value)

        Dim itemExpert As New ComboBoxItem
        itemExpert.arg = m_ComboboxTexts.m_Expert
        itemExpert.value = 2
        itemExpert.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Expert.Value)

        Dim itemService As New ComboBoxItem
        itemService.arg = m_ComboboxTexts.m_Service
        itemService.value = 3
        itemService.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Service.Value)

        Dim itemFactory As New ComboBoxItem
        itemFactory.arg = m_ComboboxTexts.m_Factory
        itemFactory.value = 4
        itemFactory.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Factory.Value)

        ComboBoxCurrentUserLevel.Items.Add(itemUser)
        ComboBoxCurrentUserLevel.Items.Add(itemOperator)
        ComboBoxCurrentUserLevel.Items.Add(itemExpert)
        ComboBoxCurrentUserLevel.Items.Add(itemService)
        ComboBoxCurrentUserLevel.Items.Add(itemFactory)
        ' Puts back the earlier selection. For example, if the device reported 2 (Expert) before a
        ' language switch, Expert stays selected after the rebuild.
        ComboBoxCurrentUserLevel.SelectedIndex = selectedIndex

        ' Clearing first keeps repeated calls from stacking tooltips. All six password labels and
        ' boxes share the one help text, which stays visible for 15000 ms.
        m_Tooltip.RemoveAll()
        m_Tooltip.AutoPopDelay = 15000
        m_Tooltip.SetToolTip(LabelOldPassword, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(LabelNewPassword, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(LabelPasswordConfirmation, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(TextBoxOldPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(TextBoxNewPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(TextBoxConfirmationPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))

    End Sub

#End Region

#Region " SetStateToInitial "

    ''' <summary>
    ''' Initial is the state in which a click sends a write, so the button is enabled together with
    ''' it.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial
        ButtonChangePassword.Enabled = True
    End Sub

#End Region

#Region " ReadInitialValues "

    ''' <summary>
    ''' Reads only the user level argument. The result is handled by the CommTransactionsFinished
    ''' handlers, which recognize it by the InitialReadingUserLevel state.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        Dim args(0) As IFunctionArgument
        args(0) = a_args(11)
        ReadFromDevice(args)
    End Sub

#End Region

#Region " ButtonChangePassword_Click "

    ''' <summary>
    ''' Acts only in Initial; a click while reading, writing or not connected does nothing.
    ''' </summary>
    Private Sub ButtonChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonChangePassword.Click

        If (m_MyState = MyState.Initial And Me.ICommunication Is Nothing) Then
            Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

        If (m_MyState = MyState.Initial And ICommunication IsNot Nothing) Then

            ' Disabling the button and leaving Initial stop a second write until a completion
            ' handler calls SetStateToInitial.
            ButtonChangePassword.Enabled = False

            m_MyState = MyState.SettingNewPassword

            ' The passwords are sent as integers taken from the text boxes, not as text.
            m_Arguments.m_OldPassword.IntValue = TextBoxOldPassword1.GetIntValue()
            m_Arguments.m_NewPassword.IntValue = TextBoxNewPassword1.GetIntValue()
            m_Arguments.m_ConfirmationPassword.IntValue = TextBoxConfirmationPassword1.GetIntValue()

            ' Declares three elements, 0 to 2, written in the order old, new, confirmation.
            Dim arg(2) As IFunctionArgument
            arg(0) = m_Arguments.m_OldPassword
            arg(1) = m_Arguments.m_NewPassword
            arg(2) = m_Arguments.m_ConfirmationPassword
            WriteToDevice(arg)

        End If

    End Sub

#End Region

#Region " UserControl_CommTransactionsFinished "

    ''' <summary>
    ''' In NotConnected or Initial a finished transfer changes nothing.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        If (m_MyState = MyState.InitialReadingUserLevel) Then

            ' The device value is used directly as the list index. For example, 3 selects Service,
            ' and a value outside 0 to 4 makes the assignment throw.
            ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue
            SetStateToInitial()
            ButtonChangePassword.Enabled = True

        ElseIf (m_MyState = MyState.SettingNewPassword) Then

            ' A write that finished without error is reported with the translated success text
            ' from argument 15.
            Dim text As String = Me.Translator.GetEntry(m_Arguments.m_PasswordChangeWithSuccess.Value)
            Me.AppEnvironment.ShowMessage(text, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            SetStateToInitial()

        End If
    End Sub

#End Region

#Region " UserControl_CommTransactionsFinishedWithError "

    ''' <summary>
    ''' Only a failed initial read shows a message. A failed password write shows none here, but any
    ''' state still returns to Initial and the button is enabled again.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError


        If (m_MyState = MyState.InitialReadingUserLevel) Then
            ' Reading values caused communication error
            Dim message As String = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            Dim caption As String = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            Dim result As System.Windows.Forms.DialogResult = Me.AppEnvironment.ShowMessage(message, caption, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        End If

        SetStateToInitial()

    End Sub

#End Region

#Region " CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished "

    ''' <summary>
    ''' Runs when the environment's data is updated. It follows the environment's current
    ''' Communication rather than the ICommunication checked in the constructor.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished

        If (Me.AppEnvironment.Communication Is Nothing) Then
            Me.Enabled = False
        Else
            Me.Enabled = True
            ' Restarts the read only from NotConnected, so later updates in other states do not
            ' read the level again.
            If (m_MyState = MyState.NotConnected) Then
                m_MyState = MyState.InitialReadingUserLevel
                ' Uses the stored FunctionArguments because the constructor's array is not kept.
                ReadInitialValues(Me.FunctionArguments)
            End If
        End If

    End Sub

#End Region


#Region "Structures"

    ''' <summary>
    ''' Holds the bound arguments by reference, so setting IntValue on m_OldPassword and the others
    ''' changes the argument objects that WriteToDevice sends.
    ''' </summary>
    Private Structure ArgData

        Public m_LabelHeadline As IFunctionArgument
        Public m_LabelCurrentUserLevel As IFunctionArgument
        Public m_LabelOldPassword As IFunctionArgument
        Public m_LabelNewPassword As IFunctionArgument
        Public m_LabelConformationPassword As IFunctionArgument
        Public m_ButtonText As IFunctionArgument

        Public m_CurrentUserLevel As IFunctionArgument
        Public m_OldPassword As IFunctionArgument
        Public m_NewPassword As IFunctionArgument
        Public m_ConfirmationPassword As IFunctionArgument

        Public m_PasswordChangeWithSuccess As IFunctionArgument

        Public m_Help_Text As IFunctionArgument

    End Structure

    ''' <summary>
    ''' The five level names, whose order fixes the values 0 to 4 given to them in SetLanguage.
    ''' </summary>
    Private Structure UserLevelComboboxTextsArgs

        Public m_User As IFunctionArgument
        Public m_Operator As IFunctionArgument
        Public m_Expert As IFunctionArgument
        Public m_Service As IFunctionArgument
        Public m_Factory As IFunctionArgument

    End Structure

#End Region

#Region "Enum"

    ''' <summary>
    ''' Declaration order gives NotConnected the value 0, so a new field starts in NotConnected.
    ''' </summary>
    Private Enum MyState
        NotConnected
        InitialReadingUserLevel
        Initial
        SettingNewPassword
    End Enum

#End Region

#Region "Constant Variables"

    Const PARAMETER_INPUT_PISITION_X As Integer = 227

#End Region

#Region "Variables"

    ''' <summary>
    ''' Decides how the completion handlers interpret a finished or failed transfer.
    ''' </summary>
    Private m_MyState As MyState
    Private m_Arguments As ArgData
    Private m_ComboboxTexts As UserLevelComboboxTextsArgs
    Private m_Tooltip As ToolTip

#End Region

    ''' <summary>
    ''' Releases the tooltip created in InitializeParameter; setting the field to Nothing makes a
    ''' second Disposed event skip the release.
    ''' </summary>
    Private Sub UserLevelChangePassword_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class
End Namespace
