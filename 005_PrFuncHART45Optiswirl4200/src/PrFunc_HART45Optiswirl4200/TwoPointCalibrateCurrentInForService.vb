' Runs a five-page wizard that performs a two-point calibration on the device through a state
' machine driven by communication-completion events. Entering page 3 reads the device's function
' registers. If they don't hold the code set that the check treats as no function running, the
' running function is stopped and polled until it ends (after asking the user, when private
' dialogs are allowed). Then step 1 is written and the user sends a low value. Page 4 writes step
' 2 and sends a high value, and page 5 polls until the device function finishes and writes the
' idle code set back. Each request sets m_MyState before its read or write, and
' UserControl_CommTransactionsFinished picks the follow-up from that state, so the order of
' setting state and then calling must be kept.
Imports IKS.DTM.PrivateFunctions

Namespace PrFunc_HART45Optiswirl4200
Partial Public Class TwoPointCalibrateCurrentInForService
    Inherits JALDETO.GUI.CWizardCtrl

#Region "structures and enums"
    ''' <summary>
    ''' Holds the function arguments taken by position from FunctionArguments. The same instances
    ''' are read and written by every device transaction, so values read by one step (state, time)
    ''' are what the next step inspects.
    ''' </summary>
    Private Structure ArgData
        Public m_LabelHeadline As IFunctionArgument
        Public functionScope As IFunctionArgument
        Public functionChannel As IFunctionArgument
        Public functionCode As IFunctionArgument
        Public functionStep As IFunctionArgument
        Public functionState As IFunctionArgument
        Public functionTime As IFunctionArgument
        Public userInputCurrentOutputValue As IFunctionArgument
    End Structure

    ''' <summary>
    ''' Each value records which request is pending, so the completion handler knows what to run
    ''' next. DoNothing means no transaction of this wizard is pending, and completions are then
    ''' ignored.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing = 0
        ' Creating Communication
        CreateCommunication_CheckFunctionRunning = 1
        CreateCommunication_TerminatingRunningFunction = 2
        CreateCommunication_WaitingForFunctionTermination = 3
        ' 1. Calibration
        DeviceFunctionStep1 = 4
        WaitingForUserInputCalibrationLow = 5
        SendingUserInputCalibrationLow = 6
        CanDoUserInputAgainCalibrationLow = 7
        ' 2. Calibration
        DeviceFunctionStep2 = 8
        WaitingForUserInputCalibrationHigh = 9
        SendingUserInputCalibrationHigh = 10
        CanDoUserInputAgainCalibrationHigh = 11
        ' Abbrechen der Kalibration
        AbortCommunication_WaitingForFunctionTermination = 12
        AbortCommunication_ResettingFunctionStep = 13
        AbortCommunication_PerformingResetFunctionStep = 14
        AbortCommunication_WaitingForResetFunctionStep = 15
    End Enum
#End Region

#Region "members"
    Private Const NAME_CAPTION_METHOD_RUNNING As String = "CAPTION_METHOD_RUNNING"
    Private Const NAME_MESSAGE_METHOD_RUNNING As String = "MSG_METHOD_RUNNING_WITH_USER_QUESTION"

    ''' <summary>
    ''' Filled from FunctionArguments 8 to 16 in InitializeParameter and used only as dictionary
    ''' keys for page texts in SetLanguage.
    ''' </summary>
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP0 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP1 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP2 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE As String
    Private TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP3 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE As String
    Private TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP4 As String

    ''' <summary>
    ''' The counter starts at -1, so up to five re-polls after a wait are made. The sixth wait
    ''' raises the counter to 5, which exceeds this limit and resets the machine.
    ''' </summary>
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_X As Integer = 135
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_Y As Integer = 170
    Private Const TEXTBOX_CURRENT_VALUE_Size_X As Integer = 120
    Private Const TEXTBOX_CURRENT_VALUE_Size_Y As Integer = 19

    ''' <summary>
    ''' Last wizard page handled by StateChanged. Page 1 uses it to tell a reset from page 3 or 4
    ''' apart from a normal start.
    ''' </summary>
    Private m_PreviousState As Integer = 0
    Private m_Arguments As ArgData
    Private m_MyState As MyStateMachine
    ''' <summary>
    ''' Set to -1 at the start of the create phase and of the abort phase. Both abort wait loops
    ''' share one budget within that phase.
    ''' </summary>
    Private m_StepsWaitedForFunctionTermination As Integer

    ''' <summary>
    ''' Copied from the environment once at construction. When false, a running function is stopped
    ''' and the wizard closes without asking the user.
    ''' </summary>
    Private m_PrivateDialogsAllowed As Boolean
    Private m_StillRunningFunctionWarningText As String

    ''' <summary>
    ''' Created in code and placed on Panel3 and Panel4 at the same coordinates. Their text is what
    ''' gets sent as the low and high values.
    ''' </summary>
    Public m_CurrentValueTextBoxForPanel3 As TextBoxDouble
    Public m_CurrentValueTextBoxForPanel4 As TextBoxDouble
#End Region

#Region "construction, initialization and destruction"
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order matters: InitializeParameter fills m_Arguments and the text keys that SetLanguage
    ''' reads, so SetLanguage must run after it or it would find m_Arguments.m_LabelHeadline unset.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()

        ' Dictionary files must be added before any GetEntry lookup in InitializeParameter or
        ' SetLanguage.
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        Call InitializeParameter(a_env)
        Call SetLanguage(Me.AppEnvironment.Language)

        m_PrivateDialogsAllowed = False
        SetPrivateDialogBehaviour()
    End Sub

    Private Sub SetPrivateDialogBehaviour()
        If Me.AppEnvironment.PrivateDialogEnabled = True Then
            m_PrivateDialogsAllowed = True
        Else
            m_PrivateDialogsAllowed = False
        End If
    End Sub

    ''' <summary>
    ''' Reads indices 0 to 16 of FunctionArguments, so the caller must supply at least seventeen
    ''' arguments in exactly this order.
    ''' </summary>
    Public Sub InitializeParameter(ByVal a_env As IAppEnvironment)
        m_CurrentValueTextBoxForPanel3 = New TextBoxDouble()
        m_CurrentValueTextBoxForPanel3.Location = New Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        m_CurrentValueTextBoxForPanel3.Name = "TextBox2"
        m_CurrentValueTextBoxForPanel3.Size = New Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        m_CurrentValueTextBoxForPanel3.TabIndex = 4
        m_CurrentValueTextBoxForPanel3.TextAlign = HorizontalAlignment.Right
        Me.Panel3.Controls.Add(m_CurrentValueTextBoxForPanel3)

        m_CurrentValueTextBoxForPanel4 = New TextBoxDouble()
        m_CurrentValueTextBoxForPanel4.Location = New Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        m_CurrentValueTextBoxForPanel4.Name = "TextBox2"
        m_CurrentValueTextBoxForPanel4.Size = New Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        m_CurrentValueTextBoxForPanel4.TabIndex = 4
        m_CurrentValueTextBoxForPanel4.TextAlign = HorizontalAlignment.Right
        Me.Panel4.Controls.Add(m_CurrentValueTextBoxForPanel4)

        m_Arguments.m_LabelHeadline = Me.FunctionArguments(0)
        m_Arguments.functionScope = Me.FunctionArguments(1)
        m_Arguments.functionChannel = Me.FunctionArguments(2)
        m_Arguments.functionCode = Me.FunctionArguments(3)
        m_Arguments.functionStep = Me.FunctionArguments(4)
        m_Arguments.functionState = Me.FunctionArguments(5)
        m_Arguments.functionTime = Me.FunctionArguments(6)
        m_Arguments.userInputCurrentOutputValue = Me.FunctionArguments(7)

        NAME_CURRENT_OUTPUT_CALIBRATION_STEP0 = Me.FunctionArguments(8).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP1 = Me.FunctionArguments(9).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP2 = Me.FunctionArguments(10).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE = Me.FunctionArguments(11).Value
        TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE = Me.FunctionArguments(12).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP3 = Me.FunctionArguments(13).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE = Me.FunctionArguments(14).Value
        TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE = Me.FunctionArguments(15).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP4 = Me.FunctionArguments(16).Value

        m_MyState = MyStateMachine.DoNothing

        ' Without a connection the control is disabled and only a message is shown. The state
        ' machine stays at DoNothing, so no page start can reach the device through
        ' CreateDeviceControlCommunication.
        If Me.ICommunication Is Nothing Then
            Me.NextButtonEnabled = True
            Me.Enabled = False

            MyBase.SetLanguage(Me.AppEnvironment.Language)

            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs after InitializeParameter. Besides the labels, it caches the translated warning that
    ''' CreateCommunication_CheckIfFunctionRunning shows.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        m_StillRunningFunctionWarningText = Me.Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")
        Me.Caption = Me.Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        Me.Label1ForPanel1.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP0)
        Me.Label1ForPanel2.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP1)
        Me.Label1ForPanel3.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP2)
        Me.Label2ForPanel3.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE)
        Me.Button1ForPanel3.Text = Me.Translator.GetEntry(TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE)
        Me.Label1ForPanel4.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP3)
        Me.Label2ForPanel4.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE)
        Me.Button1ForPanel4.Text = Me.Translator.GetEntry(TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE)
        Me.Label1ForPanel5.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP4)
    End Sub

#End Region

#Region "Error-Handling"
    ''' <summary>
    ''' Moves the wizard to page 1. When StateChanged sees page 1 right after page 3 or 4, it
    ''' forwards to page 5 so the stop sequence still runs.
    ''' </summary>
    Private Sub ResetStateMashine()
        m_MyState = MyStateMachine.DoNothing
        Me.CurrentStep = 1
    End Sub

    Private Sub ResetStateMashineWithError()
        m_MyState = MyStateMachine.DoNothing
        Me.CurrentStep = 1
    End Sub
#End Region

    ''' <summary>
    ''' Each page shows only its own panel. Pages 3 to 5 disable Back, Next and Cancel and start a
    ''' device transaction, and the completion handler re-enables buttons only when that transaction
    ''' ends.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
        MyBase.StateChanged(a_NewState, a_Trigger)

        Select Case a_NewState
            Case 1
                ' Reaching page 1 from a calibration page means a reset happened mid-calibration,
                ' so the wizard goes to page 5 to run the stop sequence instead. The early Return
                ' leaves m_PreviousState unchanged.
                If m_PreviousState = 3 Or m_PreviousState = 4 Then
                    Me.NextButtonEnabled = True
                    Me.CurrentStep = 5
                    Return
                End If
                Me.Panel1.Visible = True
                Me.Panel2.Visible = False
                Me.Panel3.Visible = False
                Me.Panel4.Visible = False
                Me.Panel5.Visible = False
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True

                m_MyState = MyStateMachine.DoNothing
            Case 2
                Me.Panel1.Visible = False
                Me.Panel2.Visible = True
                Me.Panel3.Visible = False
                Me.Panel4.Visible = False
                Me.Panel5.Visible = False
                Me.BackButtonEnabled = True
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True
            Case 3
                Me.Panel1.Visible = False
                Me.Panel2.Visible = False
                Me.Panel3.Visible = True
                Me.Panel4.Visible = False
                Me.Panel5.Visible = False
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                Me.Button1ForPanel3.Enabled = False
                ' Preset every time the page is entered, so a value typed on an earlier pass is
                ' replaced.
                m_CurrentValueTextBoxForPanel3.Text = "4.0"
                ' Starts only if the machine is idle. A page 3 entry while a transaction is
                ' pending does nothing.
                Call CreateDeviceControlCommunication()
            Case 4
                Me.Panel1.Visible = False
                Me.Panel2.Visible = False
                Me.Panel3.Visible = False
                Me.Panel4.Visible = True
                Me.Panel5.Visible = False
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                Me.Button1ForPanel4.Enabled = False
                m_CurrentValueTextBoxForPanel4.Text = "20.0"
                ' Unlike page 3, page 4 writes step 2 directly and does not repeat the
                ' running-function check.
                Call CalibrateCurrentInputStep2()
            Case 5
                Me.Panel1.Visible = False
                Me.Panel2.Visible = False
                Me.Panel3.Visible = False
                Me.Panel4.Visible = False
                Me.Panel5.Visible = True
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                ' Page 5 always runs the stop sequence, including after a successful page 4. Next
                ' and Cancel come back only when the device reports that the function has ended.
                Call AbortDeviceControlCommunication()
        End Select

        ' Updated after the switch so that the next page 1 entry can compare against the page just
        ' left.
        m_PreviousState = a_NewState
    End Sub

#Region "Setup the device control communication"
    ''' <summary>
    ''' Reads the six function registers. The result is handled in
    ''' CreateCommunication_CheckIfFunctionRunning once the completion event fires.
    ''' </summary>
    Public Sub CreateDeviceControlCommunication()
        If m_MyState = MyStateMachine.DoNothing Then
            ' Gives this phase a fresh wait budget; see
            ' MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION.
            m_StepsWaitedForFunctionTermination = -1

            If Me.ICommunication Is Nothing Then
                Call ResetStateMashine()
                Return
            End If

            Dim args(5) As IFunctionArgument

            args(0) = m_Arguments.functionScope
            args(1) = m_Arguments.functionChannel
            args(2) = m_Arguments.functionCode
            args(3) = m_Arguments.functionStep
            args(4) = m_Arguments.functionState
            args(5) = m_Arguments.functionTime

            m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning
            Me.ReadFromDevice(args)
        End If
    End Sub

    Private Sub CreateCommunication_CheckIfFunctionRunning()
        ' All five values must match. For example, state 0 with code 32 still counts as busy and
        ' takes the stop path.
        If m_Arguments.functionCode.IntValue = 251 And m_Arguments.functionScope.IntValue = 251 And m_Arguments.functionStep.IntValue = 251 And m_Arguments.functionChannel.IntValue = 250 And m_Arguments.functionState.IntValue = 0 Then
            ' there is no function running, so start this function
            CalibrateCurrentInputStep1()
        Else
            If (m_PrivateDialogsAllowed) Then
                ' Yes stops the running function. No resets the wizard to page 1 without touching
                ' the device.
                Dim result As DialogResult = Me.AppEnvironment.ShowMessage(m_StillRunningFunctionWarningText, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                If result = Windows.Forms.DialogResult.Yes Then
                    CreateCommunication_AbortRunningFunction()
                End If
                If result = Windows.Forms.DialogResult.No Then
                    ResetStateMashineWithError()
                End If
            Else
                CreateCommunication_AbortRunningFunction()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the code set that the check treats as idle, then reads back state and time to see
    ''' whether the device has finished.
    ''' </summary>
    Private Sub CreateCommunication_AbortRunningFunction()
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        If Me.ICommunication Is Nothing Then
            Call ResetStateMashine()
            Return
        End If

        Dim args(3) As IFunctionArgument

        args(0) = m_Arguments.functionCode
        args(1) = m_Arguments.functionScope
        args(2) = m_Arguments.functionStep
        args(3) = m_Arguments.functionChannel

        ' The state is set before the write so that the completion event routes to
        ' CreateCommunication_CheckIfFunctionTerminatingRunning.
        m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction
        Me.WriteToDevice(args)
    End Sub

    Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
        If Me.ICommunication Is Nothing Then
            Call ResetStateMashine()
            Return
        End If

        ' The state and time values read here drive
        ' CreateCommunication_WaitForFunctionTerminating.
        Dim args(5) As IFunctionArgument

        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
        Me.ReadFromDevice(args)
    End Sub

    Private Sub CreateCommunication_WaitForFunctionTerminating()
        ' State 3 with a positive time means wait that long and poll again. State 0 starts step 1,
        ' and any other state resets the machine.
        If m_Arguments.functionState.IntValue = 3 And Convert.ToDouble(m_Arguments.functionTime.Value) > 0 Then
            ' Converts seconds to milliseconds and adds one. For example, time 0.2 gives t = 201,
            ' and the loop then sleeps five times (at t = 201, 151, 101, 51 and 1), about 250 ms
            ' in all.
            Dim t As Integer = Convert.ToInt32((Convert.ToDouble(m_Arguments.functionTime.Value) * 1000) + 1)

            ' Sleeping in 50 ms slices and calling DoEvents keeps the window responsive, but it
            ' also lets other UI events run inside this handler.
            While t > 0
                System.Threading.Thread.Sleep(50)
                t -= 50
                Application.DoEvents()
            End While

            ' Counted after the sleep, so the last pass still waits in full before it resets.
            m_StepsWaitedForFunctionTermination += 1

            If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
                ResetStateMashineWithError()
                Return
            End If
            CreateCommunication_CheckIfFunctionTerminatingRunning()
        ElseIf m_Arguments.functionState.IntValue = 0 Then
            CalibrateCurrentInputStep1()
        Else
            ResetStateMashineWithError()
        End If
    End Sub
#End Region

#Region "1. Current Calibration"
    ''' <summary>
    ''' Writes scope, channel, code and step 1. On completion the state becomes
    ''' WaitingForUserInputCalibrationLow and the send button is enabled.
    ''' </summary>
    Private Sub CalibrateCurrentInputStep1()
        m_Arguments.functionScope.IntValue = 3
        m_Arguments.functionChannel.IntValue = 2
        m_Arguments.functionCode.IntValue = 32
        m_Arguments.functionStep.IntValue = 1

        If Me.ICommunication Is Nothing Then
            Call ResetStateMashine()
            Return
        End If

        Dim args(3) As IFunctionArgument

        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionStep

        m_MyState = MyStateMachine.DeviceFunctionStep1
        Me.WriteToDevice(args)
    End Sub

    Private Sub SendUserInputCalibrationLow()
        ' The text box content is sent as a string, with no parsing or range check here.
        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel3.Text

        Dim args(0) As IFunctionArgument

        args(0) = m_Arguments.userInputCurrentOutputValue

        ' When this write completes, the state becomes CanDoUserInputAgainCalibrationLow, which
        ' allows resending and enables Next.
        m_MyState = MyStateMachine.SendingUserInputCalibrationLow
        Me.WriteToDevice(args)
    End Sub
#End Region

#Region "2. Current Calibration"
    Private Sub SendUserInputCalibrationHigh()
        ' Same flow as the low value. Completion sets CanDoUserInputAgainCalibrationHigh and
        ' enables Next to reach page 5.
        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel4.Text

        Dim args(0) As IFunctionArgument

        args(0) = m_Arguments.userInputCurrentOutputValue

        m_MyState = MyStateMachine.SendingUserInputCalibrationHigh
        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Uses the same register set as step 1 but with step 2. Completion enables the page 4 send
    ''' button.
    ''' </summary>
    Private Sub CalibrateCurrentInputStep2()
        m_Arguments.functionScope.IntValue = 3
        m_Arguments.functionChannel.IntValue = 2
        m_Arguments.functionCode.IntValue = 32
        m_Arguments.functionStep.IntValue = 2

        If Me.ICommunication Is Nothing Then
            Call ResetStateMashine()
            Return
        End If

        Dim args(3) As IFunctionArgument

        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionStep

        m_MyState = MyStateMachine.DeviceFunctionStep2
        Me.WriteToDevice(args)
    End Sub
#End Region

#Region "Abort the device control communication"
    ''' <summary>
    ''' The wait counter is reset here, so waits in this phase get a fresh budget of their own.
    ''' </summary>
    Public Sub AbortDeviceControlCommunication()
        m_StepsWaitedForFunctionTermination = -1
        AbortCommunication_CheckIfFunctionIsRunning()
    End Sub

    ''' <summary>
    ''' Starts the stop sequence by reading state and time. The answer goes to
    ''' AbortCommunication_WaitingForFunctionTermination.
    ''' </summary>
    Private Sub AbortCommunication_CheckIfFunctionIsRunning()
        If Me.ICommunication Is Nothing Then
            Call ResetStateMashine()
            Return
        End If

        Dim args(5) As IFunctionArgument

        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
        Me.ReadFromDevice(args)
    End Sub

    Private Sub AbortCommunication_WaitingForFunctionTermination()
        ' Unlike the create phase, any result other than state 3 with a positive time moves on to
        ' writing the idle code set, whatever the state value is.
        If m_Arguments.functionState.IntValue = 3 And Convert.ToDouble(m_Arguments.functionTime.Value) > 0 Then

            ' Same timing as the create phase: time 0.2 gives t = 201 and about 250 ms of
            ' sleeping.
            Dim t As Integer = Convert.ToInt32((Convert.ToDouble(m_Arguments.functionTime.Value) * 1000) + 1)

            While t > 0
                System.Threading.Thread.Sleep(50)
                t -= 50
                Application.DoEvents()
            End While

            m_StepsWaitedForFunctionTermination += 1

            If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
                ResetStateMashineWithError()
                Return
            End If
            AbortCommunication_CheckIfFunctionIsRunning()
        Else
            m_MyState = MyStateMachine.AbortCommunication_ResettingFunctionStep
            AbortCommunication_ResetFunctionStep()
        End If
    End Sub

    ''' <summary>
    ''' Writes the idle code set. The completion handler then reads state and time through
    ''' AbortCommunication_CheckFunctionResetState.
    ''' </summary>
    Private Sub AbortCommunication_ResetFunctionStep()
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        If Me.ICommunication Is Nothing Then
            Call ResetStateMashine()
            Return
        End If

        Dim args(3) As IFunctionArgument

        args(0) = m_Arguments.functionCode
        args(1) = m_Arguments.functionScope
        args(2) = m_Arguments.functionStep
        args(3) = m_Arguments.functionChannel

        m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Shares m_StepsWaitedForFunctionTermination with the previous abort wait, so waits in both
    ''' loops together count against the five re-polls.
    ''' </summary>
    Private Sub AbortCommunication_WaitingForResetFunctionStep()
        If m_Arguments.functionState.IntValue = 3 And Convert.ToDouble(m_Arguments.functionTime.Value) > 0 Then

            Dim t As Integer = Convert.ToInt32((Convert.ToDouble(m_Arguments.functionTime.Value) * 1000) + 1)

            While t > 0
                System.Threading.Thread.Sleep(50)
                t -= 50
                Application.DoEvents()
            End While

            m_StepsWaitedForFunctionTermination += 1

            If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
                ResetStateMashineWithError()
                Return
            End If
            AbortCommunication_CheckFunctionResetState()
        Else
            ' End of the sequence. The machine is idle, so Close no longer asks, and Next and
            ' Cancel let the user leave page 5.
            m_MyState = MyStateMachine.DoNothing
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reads state and time after the reset write. The completion goes to
    ''' AbortCommunication_WaitingForResetFunctionStep.
    ''' </summary>
    Private Sub AbortCommunication_CheckFunctionResetState()
        If Me.ICommunication Is Nothing Then
            Call ResetStateMashine()
            Return
        End If

        Dim args(5) As IFunctionArgument

        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
        Me.ReadFromDevice(args)
    End Sub
#End Region

#Region "handling the communication eventhandler"
    ''' <summary>
    ''' Every read or write completion lands here, and the current m_MyState picks the follow-up
    ''' call.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        'interrupt or stop current communication access
        If m_MyState = MyStateMachine.DoNothing Then
            Return
        End If

        ' State 255 after a create-phase transaction resets the machine. In later phases this
        ' check does not apply.
        If (m_Arguments.functionState.IntValue = 255) Then
            If (m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning) Or (m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction) Or (m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination) Then
                ResetStateMashineWithError()
                Return
            End If
        End If

        'this is the task state machine
        If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
            Call CreateCommunication_CheckIfFunctionRunning()
        ElseIf m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
            Call CreateCommunication_CheckIfFunctionTerminatingRunning()
        ElseIf m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
            Call CreateCommunication_WaitForFunctionTerminating()
        ElseIf m_MyState = MyStateMachine.DeviceFunctionStep1 Then
            ' The device accepted step 1, so the user may now send the low value or cancel.
            m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow
            Me.Button1ForPanel3.Enabled = True
            Me.CancelButtonEnabled = True
        ElseIf m_MyState = MyStateMachine.SendingUserInputCalibrationLow Then
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        ElseIf m_MyState = MyStateMachine.DeviceFunctionStep2 Then
            m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh
            Me.Button1ForPanel4.Enabled = True
            Me.CancelButtonEnabled = True
        ElseIf m_MyState = MyStateMachine.SendingUserInputCalibrationHigh Then
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        ElseIf m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
            AbortCommunication_WaitingForFunctionTermination()
        ElseIf m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
            AbortCommunication_WaitingForResetFunctionStep()
        ElseIf m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
            AbortCommunication_CheckFunctionResetState()
        ElseIf m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
            AbortCommunication_CheckFunctionResetState()
        End If
    End Sub

    ''' <summary>
    ''' Any failed transaction resets the machine. Only a failure of the first register read shows a
    ''' no-connection message.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        'this is the task state machine
        If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
            ' SHOW MESSAGE
            Dim messageText As String = Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            Dim cpt As String = Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            Dim result As DialogResult = AppEnvironment.ShowMessage(messageText, cpt, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
        Call ResetStateMashineWithError()
    End Sub
#End Region

#Region "handling gui eventhandler"
    Private Sub Button1ForPanel3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1ForPanel3.Click
        ' Clicks while a send is pending are ignored, because the state is then
        ' SendingUserInputCalibrationLow.
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow Or m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow Then
            SendUserInputCalibrationLow()
        End If
    End Sub

    Private Sub Button1ForPanel4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1ForPanel4.Click
        ' Same guard as page 3. A click during SendingUserInputCalibrationHigh or before step 2
        ' completes does nothing.
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh Or m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh Then
            SendUserInputCalibrationHigh()
        End If
    End Sub

    ''' <summary>
    ''' After external data updates, enables or disables the whole control by the environment's
    ''' Communication rather than ICommunication.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub
#End Region

#Region "closing the dialog"
    ''' <summary>
    ''' Closing while idle closes at once. While a transaction is pending, the user is asked when
    ''' private dialogs are allowed; otherwise it closes without asking, and no stop sequence is
    ''' started here.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        'perform specific close activities of your class here

        If m_MyState = MyStateMachine.DoNothing Then
            MyBase.Close()
            Return True
        Else
            Dim messageText As String
            messageText = Me.Translator.GetEntry(NAME_MESSAGE_METHOD_RUNNING)

            If m_PrivateDialogsAllowed = True Then
                Dim result As DialogResult
                result = Me.AppEnvironment.ShowMessage(messageText, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                If result = Windows.Forms.DialogResult.Yes Then
                    MyBase.Close()
                    Return True
                Else
                    Return False
                End If
            Else
                MyBase.Close()
                Return True
            End If
        End If
    End Function
#End Region

End Class
End Namespace
