' Builds a panel of totalizer function rows from a flat argument list and runs the chosen function
' as a device conversation whose progress is held in m_MyState. Header arguments 0 to 16 are
' mapped into m_Header. The remaining arguments are read in groups, each creating one label, an
' optional value box with unit label, and a button. A button click opens device control
' communication; the communication events then read the measurement selection, write scope,
' channel, code and step, optionally write the start value, and abort the communication, moving
' the progress bar through 1, 2 and 3. Success, error and rejected status all return through
' SetStateToInitial, which re-enables the buttons.
Option Strict On
Option Explicit On

Namespace PrFunc_HART45Optiswirl4200
<System.CLSCompliant(False)> _
Partial Public Class TotalizerFunctions
    Inherits CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling

#Region "Constructors"

    ''' <summary>
    ''' Builds only the designer components; the header, rows and state are set up by the argument
    ''' constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Order matters: InitializeParameter fills m_Header, which InitializeTotalizerFunctions needs
    ''' for the group start and step, and SetLanguage needs the labels and rows those create. With
    ''' no communication the control is disabled and left in NotConnected; otherwise the first read
    ''' of the selection and unit parameters starts at once.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()



        InitializeParameter()

        InitializeTotalizerFunctions()

        Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Translator.AddDictionaryFile("DTMDataModel")

        SetLanguage(AppEnvironment.Language)

        ' When during acquisition of a function the device is disconnected, the function has to be informed about that NotConnected = 0 state has to be used
        If ICommunication Is Nothing Then
            m_LabelInitializing.Visible = False
            m_LabelOverallProgress.Visible = False
            Enabled = False
            ' NotConnected is the state the UpdateDataToExternalControlFinished handler at the end
            ' checks, so it can start the initial read once a connection exists.
            m_MyState = MyState.NotConnected
            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        Else
            'If the Communikation is established during DTM Start the Function can be directly read from the Device
            m_LabelInitializing.Visible = True
            m_LabelOverallProgress.Visible = True
            Enabled = True

            m_MyState = MyState.InitialReadingMeasurementSelection
            ' The reply to this read arrives in CommTransactionsFinished_S, where the
            ' InitialReadingMeasurementSelection branch finishes startup.
            ReadInitialValues(a_args)
        End If
    End Sub


#End Region

#Region "Enum"

    ''' <summary>
    ''' Steps of the function sequence. A button run goes Initial, SetupCommunication,
    ''' ReadingMeasurementSelection, PerformingTotalizerFunction, optionally
    ''' WritingTotalizerStartValue, then AbortCommunication and back to Initial.
    ''' </summary>
    Private Enum MyState As Integer
        NotConnected = 0
        InitialReadingMeasurementSelection = 1
        Initial = 2
        SetupCommunication = 3
        ReadingMeasurementSelection = 4
        PerformingTotalizerFunction = 5
        WritingTotalizerStartValue = 6
        AbortCommunication = 7
    End Enum

#End Region

#Region "Type Declaration"

    ''' <summary>
    ''' One row of the panel. functionTextBox and functionUnitLabel are set only for rows whose
    ''' fifth group argument is "Digital Value"; a Nothing functionTextBox is what later selects the
    ''' path that skips writing a start value.
    ''' </summary>
    Private Structure ArgData
        Public functionLabelText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionLabel As Label
        Public functionTextBox As TextBoxDouble
        Public functionUnitLabel As Label
        Public buttonText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public button As Button
        Public functionScope As Integer
        Public functionCode As Integer
    End Structure

    ''' <summary>
    ''' Fixed header arguments 0 to 16. The argument fields hold references to the argument objects,
    ''' so setting IntValue or Value on them changes the same arguments that are later read or
    ''' written.
    ''' </summary>
    Private Structure ArgHeader
        Public headerLength As Integer
        Public typeOfTotalizer As String
        Public headLineRead As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionState As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public unit1 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public unit2 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public unit3 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public startValueUnitClassAndCode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public startValue As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public measurementSelection As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public dummyParameter As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public NumberOfDataEachButton As Integer
    End Structure

    ''' <summary>
    ''' Pairs a unit label with the parameter whose Unit it shows, so the labels can be refreshed
    ''' after data updates.
    ''' </summary>
    Private Structure LabelWithUnitParameter
        Public a_label As Label
        Public a_Parameter As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure

#End Region

#Region "Constants"
    Private Const LABEL_HEADLINE_POSITION_START_X As Integer = 5
    Private Const LABEL_HEADLINE_POSITION_START_Y As Integer = 10
    Private Const LABEL_HEADLINE_SIZE_X As Integer = 200
    Private Const LABEL_HEADLINE_SIZE_Y As Integer = 16
    Private Const LABEL_OVERALL_PROGRESS_POSITION_X As Integer = 10
    Private Const LABEL_OVERALL_PROGRESS_POSITION_Y As Integer = 13
    Private Const LABEL_OVERALL_PROGRESS_SIZE_X As Integer = 150
    Private Const LABEL_OVERALL_PROGRESS_SIZE_Y As Integer = 16
    Private Const LABEL_INITIALIZING_POSITION_START_X As Integer = 160
    Private Const LABEL_INITIALIZING_POSITION_START_Y As Integer = 13
    Private Const LABEL_INITIALIZING_SIZE_X As Integer = 200
    Private Const LABEL_INITIALIZING_SIZE_Y As Integer = 16
    Private Const PROGRESSBAR_POSITION_X As Integer = 10
    Private Const PROGRESSBAR_POSITION_Y As Integer = 13
    Private Const PROGRESSBAR_SIZE_X As Integer = 500
    Private Const PROGRESSBAR_SIZY_Y As Integer = 16

    Private Const LABEL_FUNCTION_POSITION_START_X As Integer = 10
    Private Const Label_FUNCTION_SIZE_X As Integer = 200
    Private Const Label_FUNCTION_SIZE_Y As Integer = 16
    Private Const TEXTBOX_POSITION_START_X As Integer = 230
    Private Const TEXTBOX_Size_X As Integer = 93
    Private Const TEXTBOX_Size_Y As Integer = 20
    Private Const LABEL_UNITS_POSITION_START_X As Integer = 330
    Private Const LABEL_UNITS_SIZE_X As Integer = 40
    Private Const LABEL_UNITS_SIZE_Y As Integer = 16
    Private Const BUTTON_EXCECUTE_POSITION_START_X As Integer = 400
    Private Const BUTTON_EXCECUTE_SIZE_X As Integer = 130
    Private Const BUTTON_EXCECUTE_SIZE_Y As Integer = 20
    ''' <summary>
    ''' Rows are stacked from y 65 in steps of 28, so the zero-based row 2 sits at 65 + 2 * 28 =
    ''' 121; unit labels use 67 and buttons 60 as their base instead.
    ''' </summary>
    Private Const FUNCTION_ARRAY_START_Y As Integer = 65
    Private Const FUNCTION_ARRAY_GAP_X As Integer = 28


#End Region

#Region "Private Member Variables"

    ''' <summary>
    ''' Current step of the sequence; read and advanced by the communication event handlers.
    ''' </summary>
    Private m_MyState As MyState
    ''' <summary>
    ''' Copy of the ArgData of the clicked row, kept for the whole run.
    ''' </summary>
    Private m_CurrentTotalizerFunction As ArgData
    Private m_Header As ArgHeader
    Private m_Label_Headline As Label
    ''' <summary>
    ''' One-based Collection of ArgData, one per row in creation order; the button named n maps to
    ''' item n + 1.
    ''' </summary>
    Private m_Functions As New Collection
    Private m_LabelsWithUnitParameter As New Collection
    Private m_Tooltip As ToolTip
    Private m_LabelOverallProgress As Label
    Private m_Progressbar As ProgressBar
    Private m_LabelInitializing As Label

#End Region

#Region "Methods"
    ''' <summary>
    ''' Requires at least 17 arguments in the fixed order read below.
    ''' </summary>
    Private Sub InitializeParameter()

        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION


        m_MyState = MyState.InitialReadingMeasurementSelection



        m_Functions = New Collection

        ' Index where the row groups begin, used as the start of the loop in
        ' InitializeTotalizerFunctions.
        m_Header.headerLength = FunctionArguments(0).IntValue

        m_Header.typeOfTotalizer = FunctionArguments(1).Value

        m_Header.headLineRead = FunctionArguments(2)

        m_Header.functionScope = FunctionArguments(3)
        m_Header.functionChannel = FunctionArguments(4)
        m_Header.functionCode = FunctionArguments(5)
        m_Header.functionStep = FunctionArguments(6)
        m_Header.functionState = FunctionArguments(7)
        m_Header.functionTime = FunctionArguments(8)

        m_Header.unit1 = FunctionArguments(9)
        m_Header.unit2 = FunctionArguments(10)
        m_Header.unit3 = FunctionArguments(11)

        m_Header.startValueUnitClassAndCode = FunctionArguments(12)
        m_Header.startValue = FunctionArguments(13)

        m_Header.measurementSelection = FunctionArguments(14)

        m_Header.dummyParameter = FunctionArguments(15)

        ' Number of arguments per row, used as the loop step; a value of 0 would never advance the
        ' loop, and each row reads offsets up to 4.
        m_Header.NumberOfDataEachButton = FunctionArguments(16).IntValue
        m_Tooltip = New ToolTip
    End Sub

    ''' <summary>
    ''' Copies the unit code that matches the current measurement selection into
    ''' startValueUnitClassAndCode. For Flow_Totalizer, selections 7, 8 and 9 take unit1, unit2 and
    ''' unit3; for Energy_Totalizer, 4 and 6 take unit1 and unit2. Any other selection leaves the
    ''' local at 0, which is then written; other totalizer types change nothing.
    ''' </summary>
    Private Sub calculateSpecialUnitDependencies()

        If (m_Header.typeOfTotalizer = "Flow_Totalizer") Then
            Dim tmpCodeForUnitClassAndUnit As Integer
            Select Case m_Header.measurementSelection.IntValue
                Case 7
                    tmpCodeForUnitClassAndUnit = m_Header.unit1.IntValue
                Case 8
                    tmpCodeForUnitClassAndUnit = m_Header.unit2.IntValue
                Case 9
                    tmpCodeForUnitClassAndUnit = m_Header.unit3.IntValue
            End Select
            m_Header.startValueUnitClassAndCode.IntValue = tmpCodeForUnitClassAndUnit
        End If
        If (m_Header.typeOfTotalizer = "Energy_Totalizer") Then
            Dim tmpCodeForUnitClassAndUnit As Integer
            Select Case m_Header.measurementSelection.IntValue
                Case 4
                    tmpCodeForUnitClassAndUnit = m_Header.unit1.IntValue
                Case 6
                    tmpCodeForUnitClassAndUnit = m_Header.unit2.IntValue
            End Select
            m_Header.startValueUnitClassAndCode.IntValue = tmpCodeForUnitClassAndUnit
        End If


    End Sub


    ''' <summary>
    ''' Creates the headline, progress label, progress bar and initializing label, then one row per
    ''' argument group. Within a group starting at index i, i is the label text, i+1 the button
    ''' text, i+2 the scope, i+3 the code and i+4 the value type.
    ''' </summary>
    Private Sub InitializeTotalizerFunctions()

        Dim VertButtonPos As Integer = 0

        'Initialize the headline label in the upper panel
        m_Label_Headline = New Label()

        m_Label_Headline.Font = New Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        m_Label_Headline.AutoSize = False
        m_Label_Headline.Location = New Point(LABEL_HEADLINE_POSITION_START_X, LABEL_HEADLINE_POSITION_START_Y)
        m_Label_Headline.Size = New Size(LABEL_HEADLINE_SIZE_X, LABEL_HEADLINE_SIZE_Y)
        Panel1.Controls.Add(m_Label_Headline)

        'Initialize the label for positioning in the panel indicating the progress state
        m_LabelOverallProgress = New Label()

        m_LabelOverallProgress.AutoSize = False
        m_LabelOverallProgress.Location = New Point(LABEL_OVERALL_PROGRESS_POSITION_X, LABEL_OVERALL_PROGRESS_POSITION_Y)
        m_LabelOverallProgress.Size = New Size(LABEL_OVERALL_PROGRESS_SIZE_X, LABEL_OVERALL_PROGRESS_SIZE_Y)
        Panel2.Controls.Add(m_LabelOverallProgress)

        'Initialize the progress bar in the lower panel
        m_Progressbar = New ProgressBar()

        m_Progressbar.Location = New Point(PROGRESSBAR_POSITION_X, PROGRESSBAR_POSITION_Y)
        m_Progressbar.Name = "ProgressBar1"
        m_Progressbar.Size = New Size(PROGRESSBAR_SIZE_X, PROGRESSBAR_SIZY_Y)
        ' A maximum of 3 matches the three progress points set during a run: 1 after the link is
        ' established, 2 when the abort starts and 3 when it completes.
        m_Progressbar.Maximum = 3
        m_Progressbar.Step = 1
        m_Progressbar.Value = 0
        m_Progressbar.TabIndex = 100
        m_Progressbar.Visible = False

        Panel2.Controls.Add(m_Progressbar)

        'Initialize the LabelInitializing for positioning in the panel indicating initializing
        m_LabelInitializing = New Label()

        m_LabelInitializing.AutoSize = False
        m_LabelInitializing.Location = New Point(LABEL_INITIALIZING_POSITION_START_X, LABEL_INITIALIZING_POSITION_START_Y)
        m_LabelInitializing.Size = New Size(LABEL_INITIALIZING_SIZE_X, LABEL_INITIALIZING_SIZE_Y)
        Panel2.Controls.Add(m_LabelInitializing)

        ' Example: headerLength 17, five arguments per row and 27 arguments give i = 17 and 22, so
        ' two rows. Each group must reach index i + 4, since that entry is read for every row.
        For i As Integer = m_Header.headerLength To FunctionArguments.Length - 1 Step m_Header.NumberOfDataEachButton

            Dim m_CurrentMeasurementFunction As ArgData = Nothing

            'Set the function label
            Dim m_FunctionLabel As Label = New Label()

            m_FunctionLabel.AutoSize = False
            m_FunctionLabel.Location = New Point(LABEL_FUNCTION_POSITION_START_X, FUNCTION_ARRAY_START_Y + VertButtonPos * FUNCTION_ARRAY_GAP_X)
            m_FunctionLabel.Size = New Size(Label_FUNCTION_SIZE_X, Label_FUNCTION_SIZE_Y)
            m_FunctionLabel.TabIndex = i + 1
            m_FunctionLabel.Text = FunctionArguments(i).Value
            m_CurrentMeasurementFunction.functionLabelText = FunctionArguments(i)

            Controls.Add(m_FunctionLabel)

            ' Only rows marked "Digital Value" get an input box and unit label; the box text
            ' becomes the start value written during the run.
            If FunctionArguments(i + 4).Value = "Digital Value" Then
                Dim m_CurrentTextBox As TextBoxDouble = New TextBoxDouble()
                'TextBox2
                m_CurrentTextBox.Location = New Point(TEXTBOX_POSITION_START_X, FUNCTION_ARRAY_START_Y + VertButtonPos * FUNCTION_ARRAY_GAP_X)
                m_CurrentTextBox.Name = "TextBox2"
                m_CurrentTextBox.Size = New Size(TEXTBOX_Size_X, TEXTBOX_Size_Y)
                m_CurrentTextBox.TabIndex = i
                m_CurrentMeasurementFunction.functionTextBox = m_CurrentTextBox
                Controls.Add(m_CurrentTextBox)

                Dim m_Label As Label = New Label

                m_Label.AutoSize = False
                m_Label.Location = New Point(LABEL_UNITS_POSITION_START_X, 67 + VertButtonPos * FUNCTION_ARRAY_GAP_X)
                m_Label.Size = New Size(LABEL_UNITS_SIZE_X, 16)
                m_Label.TabIndex = i + 1
                m_Label.Text = m_Header.startValue.Unit

                m_CurrentMeasurementFunction.functionUnitLabel = m_Label

                Controls.Add(m_Label)

                Dim Temp As LabelWithUnitParameter
                Temp.a_label = m_Label
                Temp.a_Parameter = m_Header.startValue
                ' Every such unit label points at the same startValue parameter, so all of them
                ' show its unit after each refresh.
                m_LabelsWithUnitParameter.Add(Temp)

                ' Runs once per value row, using whatever measurement selection the header holds
                ' at this point.
                calculateSpecialUnitDependencies()


            Else
                m_CurrentMeasurementFunction.functionTextBox = Nothing
            End If

            Dim m_Button As Button = New Button()

            m_Button.Location = New Point(BUTTON_EXCECUTE_POSITION_START_X, 60 + VertButtonPos * FUNCTION_ARRAY_GAP_X)
            ' The name carries the zero-based row number; ButtonFunctionClick converts it back
            ' with CInt to find the row.
            m_Button.Name = VertButtonPos.ToString
            m_Button.Size = New Size(BUTTON_EXCECUTE_SIZE_X, BUTTON_EXCECUTE_SIZE_Y)
            m_Button.TabIndex = i + 2
            m_Button.Text = FunctionArguments(i + 1).Value
            m_Button.UseVisualStyleBackColor = True
            ' Buttons start disabled and are enabled by SetStateToInitial once the initial read
            ' ends.
            m_Button.Enabled = False
            m_CurrentMeasurementFunction.buttonText = FunctionArguments(i + 1)

            Controls.Add(m_Button)

            ' All buttons share one handler; the sender's Name tells them apart.
            AddHandler m_Button.Click, AddressOf ButtonFunctionClick


            m_CurrentMeasurementFunction.functionLabel = m_FunctionLabel
            m_CurrentMeasurementFunction.button = m_Button
            m_CurrentMeasurementFunction.functionScope = FunctionArguments(i + 2).IntValue
            m_CurrentMeasurementFunction.functionCode = FunctionArguments(i + 3).IntValue

            m_Functions.Add(m_CurrentMeasurementFunction)

            VertButtonPos += 1
        Next
    End Sub


    ''' <summary>
    ''' Translates the headline key from argument 2 and each row's stored label and button keys;
    ''' this needs the controls from InitializeTotalizerFunctions to exist.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        m_Label_Headline.Text = Translator.GetEntry(m_Header.headLineRead.Value)
        m_LabelOverallProgress.Text = Translator.GetEntry("TXT_OVERALL_PROGRESS")
        m_LabelInitializing.Text = Translator.GetEntry("TXT_INITIALIZING")

        Dim name As String
        Dim name_Button As String

        For i As Integer = 1 To m_Functions.Count
            name = Translator.GetEntry(CType(m_Functions.Item(i), ArgData).functionLabelText.Value)
            name_Button = Translator.GetEntry(CType(m_Functions.Item(i), ArgData).buttonText.Value)
            CType(m_Functions.Item(i), ArgData).functionLabel.Text = name
            CType(m_Functions.Item(i), ArgData).button.Text = name_Button


        Next
    End Sub

#End Region

#Region "Parameter Initialzation"

    ''' <summary>
    ''' Common end point of startup and of every run. It hides and zeroes the progress bar,
    ''' re-enables all row buttons and calls the base OnUnlockClosing.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_Progressbar.Value = 0
        m_Progressbar.Visible = False
        m_MyState = MyState.Initial

        For i As Integer = 1 To m_Functions.Count

            CType(m_Functions.Item(i), ArgData).button.Enabled = True
        Next
        MyBase.OnUnlockClosing()
    End Sub

    ''' <summary>
    ''' Reads arguments 14, 13, 9, 10 and 11, which are the same objects held in m_Header as
    ''' measurementSelection, startValue and unit1 to unit3.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)

        Dim Args(4) As IKS.DTM.PrivateFunctions.IFunctionArgument
        Args(0) = a_args(14)
        Args(1) = a_args(13)
        Args(2) = a_args(9)
        Args(3) = a_args(10)
        Args(4) = a_args(11)
        ReadFromDevice(Args)

    End Sub

    ''' <summary>
    ''' Answers CreateDeviceControlCommunication. Only in SetupCommunication with a status of 1 or
    ''' below does the run continue, by reading the measurement selection; status 2 or 3, or any
    ''' other state, returns to Initial.
    ''' </summary>
    Private Sub FunctionDeviceControlCommunicationEstablished(ByVal status As Integer) Handles Me.DeviceControlCommunicationEstablished

        If m_MyState = MyState.SetupCommunication And status <= 1 Then
            m_MyState = MyState.ReadingMeasurementSelection
            m_Progressbar.Value = 1
            ReadFromDevice(m_Header.measurementSelection)
        ElseIf m_MyState = MyState.SetupCommunication And status = 2 Then
            SetStateToInitial()
        ElseIf m_MyState = MyState.SetupCommunication And status = 3 Then
            SetStateToInitial()
        ElseIf m_MyState <> MyState.SetupCommunication Then
            SetStateToInitial()
        End If

    End Sub

    ''' <summary>
    ''' Answers AbortDeviceControlCommunication. During AbortCommunication, status 0 fills the
    ''' progress bar and starts Timer1, whose tick returns to Initial, so the full bar stays visible
    ''' until then; status 1 returns at once. In any other state the control is reset directly.
    ''' </summary>
    Private Sub FunctionDeviceControlCommunicationAbortd(ByVal status As Integer) Handles Me.DeviceControlCommunicationAbortd
        If m_MyState = MyState.AbortCommunication Then
            If status = 0 Then
                m_Progressbar.Value = 3
                Timer1.Start()
            End If
            If status = 1 Then
                SetStateToInitial()
            End If
        Else
            SetStateToInitial()

        End If
    End Sub

    ''' <summary>
    ''' Copies the row's text box into startValue, sets the unit code argument for the current
    ''' selection, and writes startValue alone; completion arrives in CommTransactionsFinished_S.
    ''' </summary>
    Private Sub WriteTotalizerStartValue()

        m_MyState = MyState.WritingTotalizerStartValue

        m_Header.startValue.Value = m_CurrentTotalizerFunction.functionTextBox.Text

        calculateSpecialUnitDependencies()

        Dim Arg(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        Arg(0) = m_Header.startValue
        WriteToDevice(Arg)

    End Sub

    ''' <summary>
    ''' Loads the row's scope and code, uses the measurement selection just read as the channel,
    ''' sets step 1, and writes these four arguments.
    ''' </summary>
    Private Sub PerformTotalizerFunction()

        m_Header.functionScope.IntValue = m_CurrentTotalizerFunction.functionScope

        m_Header.functionChannel.IntValue = m_Header.measurementSelection.IntValue

        m_Header.functionCode.IntValue = m_CurrentTotalizerFunction.functionCode

        m_Header.functionStep.IntValue = 1

        Dim Args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
        Args(0) = m_Header.functionScope
        Args(1) = m_Header.functionChannel
        Args(2) = m_Header.functionCode
        Args(3) = m_Header.functionStep
        WriteToDevice(Args)

        m_MyState = MyState.PerformingTotalizerFunction

    End Sub

    ''' <summary>
    ''' Advances the sequence after each finished read or write, and a functionState of 255 resets
    ''' to Initial. The checks below are separate Ifs, so their order decides which steps can follow
    ''' one another within one call.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinished_S() Handles Me.CommTransactionsFinished_S

        ' Loop for running down the state machine

        If m_Header.functionState.IntValue = 255 Then
            SetStateToInitial()
        ElseIf m_MyState = MyState.InitialReadingMeasurementSelection Then
            ' Cycles the dummy parameter through 1 to 100: 100 becomes 101 and wraps to 1, so each
            ' startup changes its value before RaiseUpdateDataEvent.
            Dim tmpDummyParameter As Integer = m_Header.dummyParameter.IntValue + 1
            If (tmpDummyParameter > 100) Then tmpDummyParameter = 1
            m_Header.dummyParameter.IntValue = tmpDummyParameter
            RaiseUpdateDataEvent()
            m_LabelInitializing.Visible = False

            SetStateToInitial()
        End If

        If m_MyState = MyState.PerformingTotalizerFunction Then
            ' Rows without a value box have nothing more to write, so the run goes straight to
            ' aborting the device control communication.
            If m_CurrentTotalizerFunction.functionTextBox Is Nothing Then
                m_MyState = MyState.AbortCommunication
                m_Progressbar.Value = 2
                AbortDeviceControlCommunication(m_Header.functionScope, m_Header.functionChannel, m_Header.functionCode, m_Header.functionStep, m_Header.functionState, m_Header.functionTime)

            Else
                WriteTotalizerStartValue()

            End If
        End If

        ' Reached after the measurement selection read requested in
        ' FunctionDeviceControlCommunicationEstablished.
        If m_MyState = MyState.ReadingMeasurementSelection Then
            PerformTotalizerFunction()

        End If

        ' After the start value write, the run ends the same way as a row without a value box.
        If m_MyState = MyState.WritingTotalizerStartValue Then
            m_MyState = MyState.AbortCommunication
            m_Progressbar.Value = 2
            AbortDeviceControlCommunication(m_Header.functionScope, m_Header.functionChannel, m_Header.functionCode, m_Header.functionStep, m_Header.functionState, m_Header.functionTime)

        End If

    End Sub

    ''' <summary>
    ''' Any failed transaction, during startup or a run, ends it and re-enables the buttons.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinishedWithError_S(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError_S
        SetStateToInitial()
    End Sub


    ''' <summary>
    ''' Fires once per run: the timer stops on its first tick before resetting.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        SetStateToInitial()
    End Sub
#End Region

#Region "Eventhandler"

    ''' <summary>
    ''' Acts only in Initial. Without communication it just shows a message. Otherwise it disables
    ''' all buttons, picks the row from the button name (the name "2" selects item 3) and opens
    ''' device control communication; a value row with an empty box returns to Initial without any
    ''' device access.
    ''' </summary>
    Private Sub ButtonFunctionClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If m_MyState = MyState.Initial And ICommunication Is Nothing Then
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        End If

        If m_MyState = MyState.Initial And ICommunication Is Nothing = False Then

            For i As Integer = 1 To m_Functions.Count
                CType(m_Functions.Item(i), ArgData).button.Enabled = False
            Next

            m_MyState = MyState.SetupCommunication

            Dim Temp As Button = CType(sender, Button)
            Dim buttonNumber As Integer = CInt(Temp.Name)
            m_CurrentTotalizerFunction = CType(m_Functions.Item(buttonNumber + 1), ArgData)

            If m_CurrentTotalizerFunction.functionTextBox Is Nothing Then
                m_Progressbar.Visible = True
                CreateDeviceControlCommunication(m_Header.functionScope, m_Header.functionChannel, m_Header.functionCode, m_Header.functionStep, m_Header.functionState, m_Header.functionTime)

            ElseIf m_CurrentTotalizerFunction.functionTextBox.Text <> "" Then
                m_Progressbar.Visible = True
                CreateDeviceControlCommunication(m_Header.functionScope, m_Header.functionChannel, m_Header.functionCode, m_Header.functionStep, m_Header.functionState, m_Header.functionTime)

            Else
                SetStateToInitial()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Refreshes each unit label from its parameter's current Unit.
    ''' </summary>
    Private Sub UserControl_UpdateDataFromExternalControlFinished() Handles MyBase.UpdateDataFromExternalControlFinished

        For i As Integer = 1 To m_LabelsWithUnitParameter.Count
            Dim Temp As LabelWithUnitParameter = CType(m_LabelsWithUnitParameter.Item(i), LabelWithUnitParameter)
            Temp.a_label.Text = Temp.a_Parameter.Unit
        Next
    End Sub
    ''' <summary>
    ''' Refreshes the unit labels after data is sent out, as the incoming handler does.
    ''' </summary>
    Private Sub UserControl_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished

        Dim name As String
        Dim name_Button As String

        For i As Integer = 1 To m_LabelsWithUnitParameter.Count
            Dim Temp As LabelWithUnitParameter = CType(m_LabelsWithUnitParameter.Item(i), LabelWithUnitParameter)
            Temp.a_label.Text = Temp.a_Parameter.Unit
        Next

        If Me.ICommunication Is Nothing = False Then
            For i As Integer = 1 To m_Functions.Count
                name = Translator.GetEntry(CType(m_Functions.Item(i), ArgData).functionLabelText.Value)
                name_Button = Translator.GetEntry(CType(m_Functions.Item(i), ArgData).buttonText.Value)
            Next
        Else
            For i As Integer = 1 To m_Functions.Count
                name = Translator.GetEntry(CType(m_Functions.Item(i), ArgData).functionLabelText.Value)
                name_Button = Translator.GetEntry(CType(m_Functions.Item(i), ArgData).buttonText.Value)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Handles the same event as the method above. It tracks the connection through
    ''' AppEnvironment.Communication, and when a connection appears while still in NotConnected, it
    ''' starts the initial read that the constructor skipped.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished

        If Me.AppEnvironment.Communication Is Nothing Then
            Enabled = False
        Else
            Enabled = True
            ' In case the device is connected but the user interface is still set to NotConnected = 0
            If m_MyState = MyState.NotConnected Then
                m_MyState = MyState.InitialReadingMeasurementSelection
                ReadInitialValues(Me.FunctionArguments)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Disposes the ToolTip created in InitializeParameter and clears the field.
    ''' </summary>
    Private Sub TotalizerFunctions_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class
End Namespace
