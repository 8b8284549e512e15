' Lets the user read the device's current user level and request a new one by writing the chosen
' level together with a numeric password. After the write, the level is read back and the data
' model is updated. Then the user is offered a full read of the device. Progress is driven by
' m_MyState: each finished-transaction or data-model event checks the current state and starts the
' next step. Errors and the end of each sequence return to Initial, which is the only state in
' which the set button acts. Texts and device values come from function arguments picked by fixed
' position.
Imports PrFunc_HART45Optiswirl4200.PrFunc_HART45Optiswirl4200.ProgressBarForm
Imports JALDETO.Communication.Codecs
Imports JALDETO.Communication.Device.HART

Imports IKS.DTM.PrivateFunctions
Imports JALDETO.Communication.Device.HART.SpecificCommands.Jaldeto
Imports JALDETO.Communication.Device.HART.SpecificCommands.Device

Imports System.Windows.Forms
Imports CommonCtrls

Namespace PrFunc_HART45Optiswirl4200
''' <summary>
''' Each event handler below first checks m_MyState, so the same event means a different step
''' depending on which request is in flight.
''' </summary>
Public Class UserLevelLoginFunction
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm


#Region "Types"

    ''' <summary>
    ''' structure that holds the arguments of this function (set by user selection of the menu item)
    ''' the menu item will be deactivated if the device does not support this function
    ''' </summary>
    Private Structure ArgData
        Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelCurrentUserLevel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelNewUserLevel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelPassword As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_ButtonText As IKS.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>
        ''' Filled from the device; its IntValue is used directly as the index of the current-level
        ''' combo box.
        ''' </summary>
        Public m_CurrentUserLevel As IKS.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>
        ''' Sent in the same WriteToDevice call as m_Password, level first.
        ''' </summary>
        Public m_NewUserLevel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Password As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Help_Text As IKS.DTM.PrivateFunctions.IFunctionArgument

    End Structure

    ''' <summary>
    ''' A level change passes through Initial, SettingNewUserLevelSelection,
    ''' ReReadingCurrentUserLevelSelection and UpdatingDataModel, then ReadingAllData only if the
    ''' full read is accepted.
    ''' </summary>
    Private Enum MyState
        NotConnected
        InitialReadingUserLevel
        Initial
        SettingNewUserLevelSelection
        ReReadingCurrentUserLevelSelection
        UpdatingDataModel
        ReadingAllData
    End Enum

    ''' <summary>
    ''' Keys for the five level names; SetLanguage builds one list item per field, with values 0 to
    ''' 4 in this order.
    ''' </summary>
    Private Structure UserLevelComboboxTextsArgs
        Public m_User As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Operator As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Expert As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Service As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Factory As IKS.DTM.PrivateFunctions.IFunctionArgument

    End Structure

#End Region

#Region "Variables"

    ''' <summary>
    ''' The button click acts only while this is Initial; every completion handler branches on it.
    ''' </summary>
    Dim m_MyState As MyState
    Dim m_Arguments As ArgData
    Dim m_ComboboxTexts As UserLevelComboboxTextsArgs
    ''' <summary>
    ''' Level captured at the last successful read, compared after a re-read to decide whether the
    ''' access-level message is shown.
    ''' </summary>
    Dim m_UserLevelBefore As Integer

    ''' <summary>
    ''' Translated prompt, refreshed by SetLanguage, shown once the data model update after a level
    ''' change has finished.
    ''' </summary>
    Private m_requestFullDownloadText As String

    ''' <summary>
    ''' Created in InitializeParameter, which must run before SetLanguage uses it.
    ''' </summary>
    Private m_Tooltip As ToolTip

#End Region


#Region "Construction and Initialization"
    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Order matters: InitializeParameter fills the argument fields and creates the tooltip,
    ''' SetLanguage then reads them and fills the lists, and only after that can index 0 be
    ''' selected.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        InitializeParameter()
        SetLanguage(Me.AppEnvironment.Language)

        ComboBoxCurrentUserLevel.SelectedIndex = 0
        ComboBoxNewUserLevel.SelectedIndex = 0

        ' Without a communication object the control stays disabled in NotConnected until
        ' UpdateDataToExternalControlFinished finds one.
        If (ICommunication Is Nothing) Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingUserLevel
            ' The result arrives later through CommTransactionsFinished while the state is
            ' InitialReadingUserLevel.
            ReadInitialValues(a_args)
        End If
    End Sub

    ''' <summary>
    ''' Argument positions are fixed: 0 to 4 are label and button keys, 5 to 9 are level names, and
    ''' 10 to 13 are device values and the help text.
    ''' </summary>
    Private Sub InitializeParameter()
        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        LabelUserLevelChangeResult.Visible = False

        TextBoxPassword1.PasswordChar = "*"c

        ' All Arguments Names that defined in the PrFunc_RadticOptiswirl4200.xml file "With ID".

        ' Static Text Variables
        m_Arguments.m_LabelHeadline = FunctionArguments(0)
        m_Arguments.m_LabelCurrentUserLevel = FunctionArguments(1)
        m_Arguments.m_LabelNewUserLevel = FunctionArguments(2)
        m_Arguments.m_LabelPassword = FunctionArguments(3)
        m_Arguments.m_ButtonText = FunctionArguments(4)

        m_ComboboxTexts.m_User = FunctionArguments(5)
        m_ComboboxTexts.m_Operator = FunctionArguments(6)
        m_ComboboxTexts.m_Expert = FunctionArguments(7)
        m_ComboboxTexts.m_Service = FunctionArguments(8)
        m_ComboboxTexts.m_Factory = FunctionArguments(9)


        ' Dynamic Text Variables
        m_Arguments.m_CurrentUserLevel = FunctionArguments(10)
        m_Arguments.m_NewUserLevel = FunctionArguments(11)
        m_Arguments.m_Password = FunctionArguments(12)
        m_Arguments.m_Help_Text = FunctionArguments(13)

        ' Stays disabled until the first read of the current level has completed.
        ButtonSetNewUserLevel.Enabled = False

        m_Tooltip = New ToolTip()

    End Sub

#End Region


#Region "Language Support"

    ''' <summary>
    ''' Called from the constructor after InitializeParameter; each call rebuilds both lists and all
    ''' tooltips from the argument keys.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        LabelHeadline.Text = Me.Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        LabelCurrentUserLevel.Text = Me.Translator.GetEntry(m_Arguments.m_LabelCurrentUserLevel.Value)
        LabelNewUserLevel.Text = Me.Translator.GetEntry(m_Arguments.m_LabelNewUserLevel.Value)
        LabelPassword.Text = Me.Translator.GetEntry(m_Arguments.m_LabelPassword.Value)
        ButtonSetNewUserLevel.Text = Me.Translator.GetEntry(m_Arguments.m_ButtonText.Value)


        ' Rebuilding the lists drops the current selection in both combo boxes, so it is restored
        ' after the adds. Both lists share the same item objects.
        Dim currentIndex As Integer = ComboBoxCurrentUserLevel.SelectedIndex
        Dim newIndex As Integer = ComboBoxNewUserLevel.SelectedIndex
        ComboBoxCurrentUserLevel.Items.Clear()
        ComboBoxNewUserLevel.Items.Clear()
        ' Each item's value is the level number written to and compared with the device, e.g.
        ' Expert carries 2 and sits at index 2, so index and value agree.
        Dim l_user As New ComboBoxItem
        l_user.arg = m_ComboboxTexts.m_User
        l_user.value = 0
        l_user.text = Me.Translator.GetEntry(m_ComboboxTexts.m_User.Value)
        Dim l_operator As New ComboBoxItem
        l_operator.arg = m_ComboboxTexts.m_Operator
        l_operator.value = 1
        l_operator.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Operator.Value)
        Dim l_expert As New ComboBoxItem
        l_expert.arg = m_ComboboxTexts.m_Expert
        l_expert.value = 2
        l_expert.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Expert.Value)
        Dim l_service As New ComboBoxItem
        l_service.arg = m_ComboboxTexts.m_Service
        l_service.value = 3
        l_service.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Service.Value)
        Dim l_factory As New ComboBoxItem
        l_factory.arg = m_ComboboxTexts.m_Factory
        l_factory.value = 4
        l_factory.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Factory.Value)

        ComboBoxCurrentUserLevel.Items.Add(l_user)
        ComboBoxCurrentUserLevel.Items.Add(l_operator)
        ComboBoxCurrentUserLevel.Items.Add(l_expert)
        ComboBoxCurrentUserLevel.Items.Add(l_service)
        ComboBoxCurrentUserLevel.Items.Add(l_factory)

        ComboBoxNewUserLevel.Items.Add(l_user)
        ComboBoxNewUserLevel.Items.Add(l_operator)
        ComboBoxNewUserLevel.Items.Add(l_expert)
        ComboBoxNewUserLevel.Items.Add(l_service)
        ComboBoxNewUserLevel.Items.Add(l_factory)
        ' If nothing was selected, the saved index is -1, and restoring it leaves the box without
        ' a selection.
        ComboBoxCurrentUserLevel.SelectedIndex = currentIndex
        ComboBoxNewUserLevel.SelectedIndex = newIndex

        m_requestFullDownloadText = Me.Translator.GetEntry("TXT_USER_QUESTION_FULL_DOWNLOAD")

        ' Clears the previous language's tips before the same help text is attached to six
        ' controls; the delay of 15000 ms keeps each tip up for 15 seconds.
        m_Tooltip.RemoveAll()
        m_Tooltip.AutoPopDelay = 15000

        m_Tooltip.SetToolTip(LabelCurrentUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(ComboBoxCurrentUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(LabelNewUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(ComboBoxNewUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))

        m_Tooltip.SetToolTip(LabelPassword, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(TextBoxPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))

    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Common exit point for errors, a declined full read and a finished full read; it re-enables
    ''' the button that the click disabled.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial
        ButtonSetNewUserLevel.Enabled = True
    End Sub

    ''' <summary>
    ''' Reads only position 10, the current user level.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        Dim l_args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument

        l_args(0) = a_args(10)
        ReadFromDevice(l_args)
    End Sub

    ''' <summary>
    ''' The level comes from the selected item's value, e.g. choosing Service writes 3. The state is
    ''' set first, so an exception in the conversions or the write is caught, returns to Initial and
    ''' shows its message.
    ''' </summary>
    Private Sub SetNewUserLevel()
        Try
            m_MyState = MyState.SettingNewUserLevelSelection
            m_Arguments.m_NewUserLevel.IntValue = CType(ComboBoxNewUserLevel.SelectedItem, ComboBoxItem).value
            m_Arguments.m_Password.IntValue = TextBoxPassword1.GetIntValue
            Dim l_args(1) As IKS.DTM.PrivateFunctions.IFunctionArgument

            l_args(0) = m_Arguments.m_NewUserLevel
            l_args(1) = m_Arguments.m_Password
            WriteToDevice(l_args)
        Catch ex As Exception
            SetStateToInitial()
            Me.AppEnvironment.ShowMessage(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

#End Region

#Region "Event Handles"
    ''' <summary>
    ''' Both checks use And, so all three conditions are evaluated each time; a password value of -1
    ''' suppresses both the message and the write.
    ''' </summary>
    Private Sub ButtonSetNewUserLevelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetNewUserLevel.Click

        If (m_MyState = MyState.Initial And ICommunication Is Nothing And TextBoxPassword1.GetIntValue <> -1) Then
            Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        End If
        If (m_MyState = MyState.Initial And Not (ICommunication Is Nothing) And TextBoxPassword1.GetIntValue <> -1) Then
            ' Disabling the button blocks a second write while the sequence runs;
            ' SetStateToInitial enables it again.
            ButtonSetNewUserLevel.Enabled = False
            LabelUserLevelChangeResult.Visible = False
            LabelUserLevelChangeResult.Text = ""
            SetNewUserLevel()
        End If

    End Sub

    ''' <summary>
    ''' Reads the same argument as the initial read, but under a state that makes
    ''' CommTransactionsFinished compare the result with m_UserLevelBefore.
    ''' </summary>
    Public Sub ReReadUserLevel()
        m_MyState = MyState.ReReadingCurrentUserLevelSelection
        Dim l_args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        l_args(0) = m_Arguments.m_CurrentUserLevel
        ReadFromDevice(l_args)
    End Sub

    ''' <summary>
    ''' Runs when a read or write batch completes; the state tells which request it was.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If (m_MyState = MyState.InitialReadingUserLevel) Then
            ' The read value is used as the list index, so it is expected to be 0 to 4; e.g. a
            ' read of 3 selects Service.
            ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue
            m_UserLevelBefore = ComboBoxCurrentUserLevel.SelectedIndex
            ButtonSetNewUserLevel.Enabled = True
            ' Its completion arrives in UpdateDataFromExternalControlFinished, which ends the
            ' initial sequence.
            RaiseUpdateDataEvent()
        ElseIf (m_MyState = MyState.SettingNewUserLevelSelection) Then
            ' The completed write is not taken as the new level; the level is read back from the
            ' device.
            ReReadUserLevel()
        ElseIf (m_MyState = MyState.ReReadingCurrentUserLevelSelection) Then
            ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue
            ' A message appears only when the reread level differs from the level captured by the
            ' previous read. The values 0 to 4 are unique, so the loop shows it at most once.
            If (Not m_UserLevelBefore = ComboBoxCurrentUserLevel.SelectedIndex) Then
                For num As Integer = 0 To (ComboBoxCurrentUserLevel.Items.Count - 1)
                    If (CType(ComboBoxCurrentUserLevel.Items(num), ComboBoxItem).value = ComboBoxCurrentUserLevel.SelectedIndex) Then
                        Dim l_accesslevelset As String = Me.Translator.GetEntry("TXT_ACCESS_LEVEL_SET")
                        Me.AppEnvironment.ShowMessage(l_accesslevelset, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                    End If
                Next
            End If
            ' Recorded even when unchanged, so the next comparison starts from this read.
            m_UserLevelBefore = ComboBoxCurrentUserLevel.SelectedIndex
            ' Its completion triggers the full-read prompt in
            ' UpdateDataFromExternalControlFinished.
            m_MyState = MyState.UpdatingDataModel
            RaiseUpdateDataEvent()
        End If
    End Sub

    ''' <summary>
    ''' A failed read or write returns to Initial and re-enables the button, leaving the
    ''' current-level box as it was.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        SetStateToInitial()
    End Sub


    ''' <summary>
    ''' Either ends the initial sequence or, after a level change, asks whether the whole device
    ''' should be read.
    ''' </summary>
    Private Sub UserControl_UpdateDataFromExternalControlFinished() Handles Me.UpdateDataFromExternalControlFinished
        If (m_MyState = MyState.InitialReadingUserLevel) Then
            SetStateToInitial()
        ElseIf (m_MyState = MyState.UpdatingDataModel) Then
            If m_MyState = MyState.UpdatingDataModel Then
                Dim dlgResult As DialogResult = Me.AppEnvironment.ShowMessage(m_requestFullDownloadText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If dlgResult = Windows.Forms.DialogResult.Yes Then
                    m_MyState = MyState.ReadingAllData

                    ' Progress is reported to MyProgressDelegate, which ends ReadingAllData.
                    Me.AppEnvironment.Communication.readCompleteDeviceAsync(New IKS.DTM.PrivateFunctions.ProgressDelegate(AddressOf MyProgressDelegate))
                Else
                    SetStateToInitial()
                End If
            End If
        End If
    End Sub

#End Region

#Region "State Machine"

    ''' <summary>
    ''' Besides toggling Enabled, starts the first read once communication exists, but only from
    ''' NotConnected, so a sequence already running is not restarted.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
            If (m_MyState = MyState.NotConnected) Then
                m_MyState = MyState.InitialReadingUserLevel
                ReadInitialValues(FunctionArguments)  'read
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports below 100 percent, and reports arriving in any other state, change nothing; only 100
    ''' or more ends the full read.
    ''' </summary>
    Sub MyProgressDelegate(ByVal a_nProgressPercent As Integer, ByVal a_strErrorMsg As String)
        If m_MyState = MyState.ReadingAllData Then
            If a_nProgressPercent >= 100 Then
                SetStateToInitial()
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Releases the tooltip created in InitializeParameter and clears the field so it is not
    ''' released twice.
    ''' </summary>
    Private Sub UserLevelLoginFunction_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class
End Namespace
