' Provides a panel for switching a connected device's meter type. It reads the current type from
' the device, lets the user pick a new type and enter a password, writes both, and then reads the
' type back. Every asynchronous read or write ends in the same CommTransactionsFinished handler,
' which branches on the state field to choose the next step. After the read-back, a counter
' argument is bumped and an update event raised; when the data model update finishes, the user is
' asked whether to read the whole device again. Any communication error returns the control to the
' idle state with the button enabled.
Imports JALDETO.GUI
Imports IKS.DTM.PrivateFunctions

Namespace PrFunc_HART45Optiswirl4200
Public Class BuyableFeaturesFunction
    Inherits CJaldetoAuxPrivateGUIComm

#Region "member variables"
    ''' <summary>
    ''' States of the write and read-back sequence; the completion handlers check this value to
    ''' decide what just finished and what comes next.
    ''' </summary>
    Private Enum MyState
        NotConnected = 0
        InitialReadingMeterType = 1
        Initial = 2
        SettingNewMeterTypeSelection = 3
        ReReadingCurrentMeterTypeSelection = 4
        UpdatingDataModel = 5
        ReadingAllData = 6
    End Enum

    Private Structure ArgData
        Public m_LabelHeadline As IFunctionArgument
        Public m_LabelCurrentMeterType As IFunctionArgument
        Public m_LabelNewMeterType As IFunctionArgument
        Public m_LabelPassword As IFunctionArgument
        Public m_ButtonText As IFunctionArgument
        Public m_CurrentMeterType As IFunctionArgument
        Public m_NewMeterType As IFunctionArgument
        Public m_Password As IFunctionArgument
        ''' <summary>
        ''' True only when the optional 15th argument is "WithStandard"; then the standard type
        ''' (value 0) is offered as a new type.
        ''' </summary>
        Public m_WithStandard As Boolean
        Public m_DummyParameterToChangeDataModel As IFunctionArgument
        Public m_Help_Text As IFunctionArgument
    End Structure

    Private Structure MeterTypeComboboxTextsArgs
        Public m_standard As IFunctionArgument
        Public m_GrossNetHeat As IFunctionArgument
        Public m_GrossNetHeatDensity As IFunctionArgument
        Public m_GrossNetHeatDensityFAD As IFunctionArgument
    End Structure

    Private m_MyState As MyState
    Private m_Arguments As ArgData
    Private m_ComboboxTexts As MeterTypeComboboxTextsArgs
    ''' <summary>
    ''' Combobox index recorded at the initial read, compared with the index read back after a write
    ''' to detect whether the type changed.
    ''' </summary>
    Private m_MeterTypeBefore As Integer
    Private m_requestFullDownloadText As String
    Private m_Tooltip As System.Windows.Forms.ToolTip
#End Region

    Public Sub New()
        MyBase.new()

        InitializeComponent()
    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        InitializeParameter()
        SetLanguage(Me.AppEnvironment.Language)

        ' Index 0 of the new-type list is the standard item only with WithStandard; otherwise the
        ' first item is the one with value 1.
        ComboBoxCurrentMeterType.SelectedIndex = 0
        ComboBoxNewMeterType.SelectedIndex = 0

        ' Without a communication object the control stays disabled in NotConnected; the
        ' UpdateDataToExternalControlFinished handler starts the initial read once a connection
        ' appears.
        If Me.ICommunication Is Nothing Then
            m_MyState = MyState.NotConnected
            Me.Enabled = False
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk, System.Windows.Forms.MessageBoxDefaultButton.Button1)

        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingMeterType
            ReadInitialValues(a_args)
        End If


    End Sub

    Private Sub InitializeParameter()
        Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        LabelMeterTypeChangeResult.Visible = False

        ' Fixed argument layout: 0-4 are label and button texts, 5-8 the four meter type names,
        ' and 9-13 device parameters and help text. At least 14 arguments are required, and a 15th
        ' is optional.
        m_Arguments.m_LabelHeadline = FunctionArguments(0)
        m_Arguments.m_LabelCurrentMeterType = FunctionArguments(1)
        m_Arguments.m_LabelNewMeterType = FunctionArguments(2)
        m_Arguments.m_LabelPassword = FunctionArguments(3)
        m_Arguments.m_ButtonText = FunctionArguments(4)

        m_ComboboxTexts.m_standard = FunctionArguments(5)
        m_ComboboxTexts.m_GrossNetHeat = FunctionArguments(6)
        m_ComboboxTexts.m_GrossNetHeatDensity = FunctionArguments(7)
        m_ComboboxTexts.m_GrossNetHeatDensityFAD = FunctionArguments(8)

        m_Arguments.m_CurrentMeterType = FunctionArguments(9)
        m_Arguments.m_NewMeterType = FunctionArguments(10)
        m_Arguments.m_Password = FunctionArguments(11)
        m_Arguments.m_DummyParameterToChangeDataModel = FunctionArguments(12)
        m_Arguments.m_Help_Text = FunctionArguments(13)

        m_Arguments.m_WithStandard = False
        If FunctionArguments.Length >= 15 Then
            If FunctionArguments(14).Value = "WithStandard" Then
                m_Arguments.m_WithStandard = True
            End If
        End If

        ' The button stays disabled until the initial meter type read completes and
        ' SetStateToInitial enables it.
        ButtonSetNewmeterType.Enabled = False
        m_Tooltip = New Windows.Forms.ToolTip
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)    'Translate the part that was added by the aux class


        LabelHeadline.Text = Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        LabelCurrentMeterType.Text = Translator.GetEntry(m_Arguments.m_LabelCurrentMeterType.Value)
        LabelNewMeterType.Text = Translator.GetEntry(m_Arguments.m_LabelNewMeterType.Value)
        LabelPassword.Text = Translator.GetEntry(m_Arguments.m_LabelPassword.Value)
        ButtonSetNewmeterType.Text = Translator.GetEntry(m_Arguments.m_ButtonText.Value)

        ' Both lists are rebuilt on each language change so item texts follow the current
        ' translation; each item's value is the device code written or read, 0 to 3.
        ComboBoxCurrentMeterType.Items.Clear()
        ComboBoxNewMeterType.Items.Clear()
        Dim cbiStandard As New ComboBoxItem()
        cbiStandard.arg = m_ComboboxTexts.m_standard
        cbiStandard.value = 0
        cbiStandard.text = Translator.GetEntry(m_ComboboxTexts.m_standard.Value)
        Dim cbiGrossNetHeat As New ComboBoxItem()
        cbiGrossNetHeat.arg = m_ComboboxTexts.m_GrossNetHeat
        cbiGrossNetHeat.value = 1
        cbiGrossNetHeat.text = Translator.GetEntry(m_ComboboxTexts.m_GrossNetHeat.Value)

        Dim cbiGrossNetHeatDensity As New ComboBoxItem()
        cbiGrossNetHeatDensity.arg = m_ComboboxTexts.m_GrossNetHeatDensity
        cbiGrossNetHeatDensity.value = 2
        cbiGrossNetHeatDensity.text = Translator.GetEntry(m_ComboboxTexts.m_GrossNetHeatDensity.Value)

        Dim cbiGrossNetHeatDensityFAD As New ComboBoxItem()
        cbiGrossNetHeatDensityFAD.arg = m_ComboboxTexts.m_GrossNetHeatDensityFAD
        cbiGrossNetHeatDensityFAD.value = 3
        cbiGrossNetHeatDensityFAD.text = Translator.GetEntry(m_ComboboxTexts.m_GrossNetHeatDensityFAD.Value)

        ComboBoxCurrentMeterType.Items.Add(cbiStandard)
        ComboBoxCurrentMeterType.Items.Add(cbiGrossNetHeat)
        ComboBoxCurrentMeterType.Items.Add(cbiGrossNetHeatDensity)
        ComboBoxCurrentMeterType.Items.Add(cbiGrossNetHeatDensityFAD)

        ' The current-type list always holds all four items, so its index equals the device value;
        ' the new-type list may omit standard, so there index and value can differ by one.
        If m_Arguments.m_WithStandard Then
            ComboBoxNewMeterType.Items.Add(cbiStandard)
        End If
        ComboBoxNewMeterType.Items.Add(cbiGrossNetHeat)
        ComboBoxNewMeterType.Items.Add(cbiGrossNetHeatDensity)
        ComboBoxNewMeterType.Items.Add(cbiGrossNetHeatDensityFAD)

        m_requestFullDownloadText = Translator.GetEntry("TXT_USER_QUESTION_FULL_DOWNLOAD")

        m_Tooltip.RemoveAll()
        ' Tooltips stay visible for 15000 ms, i.e. 15 seconds.
        m_Tooltip.AutoPopDelay = 15000
        m_Tooltip.SetToolTip(Me.LabelCurrentMeterType, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.ComboBoxCurrentMeterType, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.LabelNewMeterType, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.ComboBoxNewMeterType, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.LabelPassword, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.TextBoxPassword1, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
    End Sub

    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial
        ButtonSetNewmeterType.Enabled = True
    End Sub

    Private Sub ReadInitialValues(ByVal a_args() As IFunctionArgument)
        ' Only the current meter type argument is read at start; its completion is handled in the
        ' InitialReadingMeterType branch.
        Dim argsToRead(0) As IFunctionArgument
        argsToRead(0) = a_args(9)

        ReadFromDevice(argsToRead)
    End Sub

    Private Sub SetNewMeterType()
        Try
            m_MyState = MyState.SettingNewMeterTypeSelection
            ' The item's value, not its index, is written: without standard, picking the first
            ' entry writes 1.
            m_Arguments.m_NewMeterType.IntValue = CType(ComboBoxNewMeterType.SelectedItem, ComboBoxItem).value
            m_Arguments.m_Password.IntValue = TextBoxPassword1.GetIntValue
            Dim argsToWrite(1) As IFunctionArgument
            argsToWrite(0) = m_Arguments.m_NewMeterType
            argsToWrite(1) = m_Arguments.m_Password
            ' Completion arrives through CommTransactionsFinished, which in this state starts the
            ' read-back of the current type.
            WriteToDevice(argsToWrite)
        Catch ex As Exception
            ' Any exception while preparing or starting the write returns to Initial, so the
            ' button becomes usable again.
            SetStateToInitial()
        End Try
    End Sub

    Private Sub ButtonSetNewmeterTypeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSetNewmeterType.Click
        ' Both checks act only in the Initial state, so clicks while a sequence is running are
        ' ignored.
        If m_MyState = MyState.Initial And Me.ICommunication Is Nothing Then
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        End If

        ' A password value of -1 from the text box blocks the write; once started, the button
        ' stays disabled until the sequence ends in SetStateToInitial.
        If m_MyState = MyState.Initial And (Not Me.ICommunication Is Nothing) And (Not TextBoxPassword1.GetIntValue = -1) Then

            ButtonSetNewmeterType.Enabled = False
            LabelMeterTypeChangeResult.Visible = False
            LabelMeterTypeChangeResult.Text = ""
            SetNewMeterType()
        End If
    End Sub

    ''' <summary>
    ''' Reads the current type again after a write; the result is handled in the
    ''' ReReadingCurrentMeterTypeSelection branch.
    ''' </summary>
    Public Sub ReReadMeterType()
        m_MyState = MyState.ReReadingCurrentMeterTypeSelection
        Dim args(0) As IFunctionArgument
        args(0) = m_Arguments.m_CurrentMeterType
        ReadFromDevice(args)
    End Sub

    Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        If m_MyState = MyState.InitialReadingMeterType Then
            ' The device value is used directly as the combobox index, which matches because the
            ' current-type list holds values 0 to 3 in order.
            ComboBoxCurrentMeterType.SelectedIndex = m_Arguments.m_CurrentMeterType.IntValue
            m_MeterTypeBefore = ComboBoxCurrentMeterType.SelectedIndex
            ButtonSetNewmeterType.Enabled = True
            RaiseUpdateDataEvent()
            SetStateToInitial()
        ElseIf m_MyState = MyState.SettingNewMeterTypeSelection Then
            ReReadMeterType()
        ElseIf m_MyState = MyState.ReReadingCurrentMeterTypeSelection Then
            ComboBoxCurrentMeterType.SelectedIndex = m_Arguments.m_CurrentMeterType.IntValue
            ' The result label is shown only when the type read back differs from the one read at
            ' start; m_MeterTypeBefore is not updated here.
            If Not (m_MeterTypeBefore = ComboBoxCurrentMeterType.SelectedIndex) Then
                LabelMeterTypeChangeResult.Visible = True
                For nIndex As Integer = 0 To (ComboBoxCurrentMeterType.Items.Count - 1) Step 1
                    If CType(ComboBoxCurrentMeterType.Items(nIndex), ComboBoxItem).value = ComboBoxCurrentMeterType.SelectedIndex Then
                        LabelMeterTypeChangeResult.Text = Translator.GetEntry("TXT_METER_TYPE_SET")
                    End If
                Next
            End If
            m_MyState = MyState.UpdatingDataModel
            ' Changing this argument's value accompanies the raised update event; it cycles
            ' through 1 to 99, e.g. 99 becomes 100 and is reset to 1.
            m_Arguments.m_DummyParameterToChangeDataModel.IntValue += 1
            If m_Arguments.m_DummyParameterToChangeDataModel.IntValue >= 100 Then
                m_Arguments.m_DummyParameterToChangeDataModel.IntValue = 1
            End If
            RaiseUpdateDataEvent()
        End If
    End Sub

    ''' <summary>
    ''' Any failed read or write ends the sequence and re-enables the button, whatever state it was
    ''' in.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        SetStateToInitial()
    End Sub

    Private Sub UserControl_UpdateDataFromExternalControlFinished() Handles MyBase.UpdateDataFromExternalControlFinished
        ' Only the update started after a read-back, in UpdatingDataModel, leads to the
        ' full-download question.
        If m_MyState = MyState.UpdatingDataModel Then
            Dim drResult As System.Windows.Forms.DialogResult
            drResult = AppEnvironment.ShowMessage(m_requestFullDownloadText, "", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)

            If drResult = Windows.Forms.DialogResult.Yes Then
                m_MyState = MyState.ReadingAllData
                ' The progress callback returns the control to Initial once it reports 100
                ' percent.
                AppEnvironment.Communication.readCompleteDeviceAsync(AddressOf MyProgressDelegate)
            Else
                SetStateToInitial()
            End If
        End If
    End Sub

    Public Sub MyProgressDelegate(ByVal a_nProgressPercent As Integer, ByVal a_strErrorMsg As String)
        If m_MyState = MyState.ReadingAllData Then
            ' Progress below 100 keeps the control busy; the error message is not inspected.
            If a_nProgressPercent >= 100 Then
                SetStateToInitial()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a connection appearing or vanishing after construction; a control still in
    ''' NotConnected starts its initial read here.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
            If m_MyState = MyState.NotConnected Then
                m_MyState = MyState.InitialReadingMeterType
                ReadInitialValues(FunctionArguments)
            End If
        End If
    End Sub

    Private Sub BuyableFeaturesFunction_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Releases the tooltip created in InitializeParameter; the null check and reset keep a
        ' second call from disposing it again.
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class

End Namespace
