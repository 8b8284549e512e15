' Runs a five-panel wizard that takes a device through a two-step sensor calibration, with each
' device exchange driven by a private state machine that the base class's CommTransactionsFinished
' event moves forward. Entering panel 3 reads the device's function status, ends any function
' still active by writing a fixed code set, waits for it to stop and then writes step 1; entering
' panel 4 writes step 2 directly. In each step the value in the panel's text box is written once
' the step write completes, and it can be sent again until Next is pressed. Panel 5 runs an abort
' path that waits for the function to end and writes the same fixed code set again, and entering
' step 1 right after step 3 or 4 is redirected to step 5. Every read or write sets m_MyState
' first, so the completion handler knows which routine carries the sequence on.
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls

Namespace PrFunc_HART45Optiswirl4200
<System.CLSCompliant(False)> _
Public Class TwoPointCalibrateSensor
    Inherits JALDETO.GUI.CWizardCtrl

#Region "FIELDS (14) "

#Region "PRIVATE FIELDS (14) "

    ''' <summary>
    ''' Translation keys for the panel texts. Despite their constant-style names they are set at run
    ''' time from FunctionArguments 8 to 16 in InitializeParameter, and SetLanguage looks them up.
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


    Private Const NAME_CAPTION_METHOD_RUNNING As String = "CAPTION_METHOD_RUNNING"
    Private Const NAME_MESSAGE_METHOD_RUNNING As String = "MSG_METHOD_RUNNING_WITH_USER_QUESTION"
    ''' <summary>
    ''' Limit for still-running waits: the counter starts at -1 and the sequence gives up once the
    ''' count exceeds this value, so five waits pass and the sixth ends in
    ''' ResetStateMashineWithError.
    ''' </summary>
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4

    ''' <summary>
    ''' Both calibration text boxes use this same position and size, each inside its own panel.
    ''' </summary>
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_X As Integer = 135
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_Y As Integer = 170
    Private Const TEXTBOX_CURRENT_VALUE_Size_X As Integer = 120
    Private Const TEXTBOX_CURRENT_VALUE_Size_Y As Integer = 19


    ''' <summary>
    ''' Step last handled by StateChanged; step 1 reads it to tell a fresh start from a return out
    ''' of the calibration panels 3 and 4.
    ''' </summary>
    Private m_PreviousState As Integer = 0
    ''' <summary>
    ''' Holds the device function arguments taken from FunctionArguments; the routines below change
    ''' their values and pass them to ReadFromDevice and WriteToDevice.
    ''' </summary>
    Private m_Arguments As ArgData

    ''' <summary>
    ''' Current position in the device exchange. It is set before each read or write so
    ''' UserControl_CommTransactionsFinished can route the completion, and DoNothing makes that
    ''' handler ignore completions.
    ''' </summary>
    Private m_MyState As MyStateMachine
    ''' <summary>
    ''' Counts still-running waits; both the create path and the abort path set it to -1 before they
    ''' begin.
    ''' </summary>
    Private m_StepsWaitedForFunctionTermination As Integer
    ''' <summary>
    ''' Gates the Yes/No prompts in Close and CreateCommunication_CheckIfFunctionRunning; when it is
    ''' False those prompts are skipped and the default action is taken.
    ''' </summary>
    Private m_PrivateDialogsAllowed As Boolean

    ''' <summary>
    ''' Translated in SetLanguage and shown when a function is found still active on entering panel
    ''' 3.
    ''' </summary>
    Private m_StillRunningFunctionWarningText As String
#End Region 'PRIVATE FIELDS 

    ''' <summary>
    ''' States come in groups: CreateCommunication_* check for and end an active function before
    ''' step 1, the DeviceFunctionStep, WaitingFor, Sending and CanDoUserInputAgain states cover the
    ''' two calibration steps, and AbortCommunication_* end the function when panel 5 is reached.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing = 0

        CreateCommunication_CheckFunctionRunning
        CreateCommunication_TerminatingRunningFunction
        CreateCommunication_WaitingForFunctionTermination

        DeviceFunctionStep1
        WaitingForUserInputCalibrationLow
        SendingUserInputCalibrationLow
        CanDoUserInputAgainCalibrationLow

        DeviceFunctionStep2
        WaitingForUserInputCalibrationHigh
        SendingUserInputCalibrationHigh
        CanDoUserInputAgainCalibrationHigh

        AbortCommunication_WaitingForFunctionTermination
        AbortCommunication_ResettingFunctionStep
        AbortCommunication_PerformingResetFunctionStep
        AbortCommunication_WaitingForResetFunctionStep
    End Enum

    ''' <summary>
    ''' Named slots for the arguments at FunctionArguments indices 0 to 7, assigned in
    ''' InitializeParameter.
    ''' </summary>
    Private Structure ArgData
        Public m_LabelHeadline As IFunctionArgument
        Public functionScope As IFunctionArgument
        Public functionChannel As IFunctionArgument
        Public functionCode As IFunctionArgument
        Public functionStep As IFunctionArgument
        Public functionState As IFunctionArgument
        Public functionTime As IFunctionArgument

        ''' <summary>
        ''' Carries the value from the panel 3 or panel 4 text box to the device.
        ''' </summary>
        Public userInputCurrentOutputValue As IFunctionArgument
    End Structure

    ''' <summary>
    ''' Created in code by InitializeParameter rather than by the designer; StateChanged presets
    ''' their text on entering panels 3 and 4.
    ''' </summary>
    Public m_CurrentValueTextBoxForPanel3 As TextBoxDouble
    Public m_CurrentValueTextBoxForPanel4 As TextBoxDouble

#End Region

#Region "CONSTRUCTORS (2) "

    Public Sub New()
        MyBase.New()

        'Required for Windows.Forms Class Composition Designer support
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Run-time constructor. The order of calls matters: InitializeParameter needs the translator
    ''' dictionaries, and SetLanguage needs the keys and argument slots that InitializeParameter
    ''' fills.
    ''' </summary>
    Public Sub New(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'Required for Windows.Forms Class Composition Designer support
        Me.InitializeComponent()

        ' Both dictionaries must be loaded before InitializeParameter, because it may already look
        ' up the not-connected message.
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel") 'This file is used for message box contents like "No Connection!"

        Me.InitializeParameter(a_env) 'copy arguments locally

        Me.SetLanguage(Me.AppEnvironment.Language)
        m_PrivateDialogsAllowed = False
        SetPrivateDialogBehaviour()
    End Sub

#End Region 'CONSTRUCTORS 

#Region "METHODS (22) "

#Region "PRIVATE METHODS (18) "

    ''' <summary>
    ''' Copies AppEnvironment.PrivateDialogEnabled into m_PrivateDialogsAllowed; only the
    ''' constructor calls it.
    ''' </summary>
    Private Sub SetPrivateDialogBehaviour()
        If AppEnvironment.PrivateDialogEnabled Then
            m_PrivateDialogsAllowed = True
        Else
            m_PrivateDialogsAllowed = False
        End If
    End Sub 'SetPrivateDialogBehaviour

    ''' <summary>
    ''' Reads status and remaining time back after the reset write; the completion lands in
    ''' AbortCommunication_WaitingForResetFunctionStep.
    ''' </summary>
    Private Sub AbortCommunication_CheckFunctionResetState()
        Dim args(5) As IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
        ReadFromDevice(args)
    End Sub
    ''' <summary>
    ''' First read on the abort path, also used to poll again after each wait; the completion goes
    ''' to AbortCommunication_WaitingForFunctionTermination.
    ''' </summary>
    Private Sub AbortCommunication_CheckIfFunctionIsRunning()
        Dim args(5) As IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination

        ReadFromDevice(args)
    End Sub

    ''' <summary>
    ''' Writes the same 251/251/251/250 values that CreateCommunication_AbortRunningFunction writes,
    ''' which are the pattern CreateCommunication_CheckIfFunctionRunning requires before step 1 may
    ''' start. The completion leads to AbortCommunication_CheckFunctionResetState.
    ''' </summary>
    Private Sub AbortCommunication_ResetFunctionStep()
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        Dim args(3) As IFunctionArgument
        args(0) = m_Arguments.functionCode
        args(1) = m_Arguments.functionScope
        args(2) = m_Arguments.functionStep
        args(3) = m_Arguments.functionChannel
        m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
        WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Decides from the last read whether the device function is still active. State 3 with a
    ''' positive time means: wait about that many seconds, count one more wait and read again. Any
    ''' other reading moves on to writing the reset codes.
    ''' </summary>
    Private Sub AbortCommunication_WaitingForFunctionTermination()
        If m_Arguments.functionState.IntValue = 3 And Convert.ToDouble(m_Arguments.functionTime.Value) > 0 Then
            'the function is still running 
            Dim milliSecondsToWait As Integer = Convert.ToInt32(Convert.ToDouble(m_Arguments.functionTime.Value) * 1000 + 1.0)
            ' Example: a functionTime of 2.5 gives 2501 ms, which is spent in 51 sleeps of 50 ms;
            ' Application.DoEvents keeps the window processing messages meanwhile.
            While milliSecondsToWait > 0
                System.Threading.Thread.Sleep(50)
                milliSecondsToWait = milliSecondsToWait - 50
                Application.DoEvents()
            End While

            ' This counter is reset when the abort path starts, so these waits get a fresh budget
            ' of their own.
            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1
            ' Because the counter runs from -1, the sixth still-running result exceeds 4 and ends
            ' the sequence without a further read.
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                ResetStateMashineWithError()
                Return
            End If

            AbortCommunication_CheckIfFunctionIsRunning()

        Else
            'function is Terminated let us set the function state back to idle. The final function terminatin event will reste the step in 
            'the Function step approach
            m_MyState = MyStateMachine.AbortCommunication_ResettingFunctionStep

            AbortCommunication_ResetFunctionStep()
        End If
    End Sub 'AbortCommunication_WaitingForFunctionTermination

    ''' <summary>
    ''' Same wait-and-retry logic as AbortCommunication_WaitingForFunctionTermination. It shares the
    ''' counter with that method, so the waits before and after the reset write draw on one budget.
    ''' </summary>
    Private Sub AbortCommunication_WaitingForResetFunctionStep()
        If m_Arguments.functionState.IntValue = 3 And Convert.ToDouble(m_Arguments.functionTime.Value) > 0 Then
            'the function is still running 
            Dim milliSecondsToWait As Integer = Convert.ToInt32(Convert.ToDouble(m_Arguments.functionTime.Value) * 1000 + 1.0)
            While milliSecondsToWait > 0
                System.Threading.Thread.Sleep(50)
                milliSecondsToWait = milliSecondsToWait - 50
                Application.DoEvents()
            End While

            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                ResetStateMashineWithError()
                Return
            End If

            AbortCommunication_CheckFunctionResetState()

        Else
            'function is Terminated let us set the function state back and finish the wizard
            m_MyState = MyStateMachine.DoNothing
            ' Next and Cancel were disabled on entering panel 5 and are turned back on here, once
            ' the reset has been confirmed.
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        End If
    End Sub 'AbortCommunication_WaitingForResetFunctionStep

    ''' <summary>
    ''' Writes scope 2, channel 11, code 31 and step 1 to start the first calibration step; the
    ''' completion enables the panel 3 send button.
    ''' </summary>
    Private Sub CalibrateSensorPT1000Step1()

        m_Arguments.functionScope.IntValue = 2
        m_Arguments.functionChannel.IntValue = 11
        m_Arguments.functionCode.IntValue = 31
        m_Arguments.functionStep.IntValue = 1

        ' The values above are already set, so they stay changed when a missing connection sends
        ' the wizard back to step 1.
        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        Dim args(3) As IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionStep

        'Wait until the step 1 is over
        Me.m_MyState = MyStateMachine.DeviceFunctionStep1

        WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Counterpart of CalibrateSensorPT1000Step1 with step 2. StateChanged calls it directly on
    ''' entering panel 4, without the running-function check that panel 3 does.
    ''' </summary>
    Private Sub CalibrateSensorPt1000Step2()

        m_Arguments.functionScope.IntValue = 2
        m_Arguments.functionChannel.IntValue = 11
        m_Arguments.functionCode.IntValue = 31
        m_Arguments.functionStep.IntValue = 2

        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        Dim args(3) As IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionStep
        'Wait until the step 2 is over
        Me.m_MyState = MyStateMachine.DeviceFunctionStep2
        WriteToDevice(args)

    End Sub
    ''' <summary>
    ''' Ends the device sequence and sends the wizard to step 1. If that reaches StateChanged while
    ''' m_PreviousState is 3 or 4, the redirect there moves on to step 5.
    ''' </summary>
    Private Sub ResetStateMashine()
        m_MyState = MyStateMachine.DoNothing
        Me.CurrentStep = 1
    End Sub
    ''' <summary>
    ''' Used after failed reads, timeouts and a No answer; it changes state exactly as
    ''' ResetStateMashine does.
    ''' </summary>
    Private Sub ResetStateMashineWithError()
        m_MyState = MyStateMachine.DoNothing
        Me.CurrentStep = 1
    End Sub
    ''' <summary>
    ''' Copies the panel 3 text as it stands into the user input argument and writes only that
    ''' argument. The completion moves to CanDoUserInputAgainCalibrationLow, where the button can
    ''' send again.
    ''' </summary>
    Private Sub SendUserInputSensorPT1000Low()

        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel3.Text

        Dim args(0) As IFunctionArgument
        args(0) = m_Arguments.userInputCurrentOutputValue
        m_MyState = MyStateMachine.SendingUserInputCalibrationLow
        WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Same as the low-side send, but it takes the panel 4 text and ends in the high-side states.
    ''' </summary>
    Private Sub SendUserUnputSensorPT1000High()

        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel4.Text

        Dim args(0) As IFunctionArgument
        args(0) = m_Arguments.userInputCurrentOutputValue
        m_MyState = MyStateMachine.SendingUserInputCalibrationHigh
        WriteToDevice(args)
    End Sub


    ''' <summary>
    ''' Central dispatcher: runs after each read or write finishes and calls the routine that
    ''' belongs to m_MyState. Each branch returns, so only one runs per completion.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        If m_MyState = MyStateMachine.DoNothing Then
            Return
        End If

        ' A functionState of 255 stops only the three create-phase states; the calibration and
        ' abort states go on to their usual branches.
        If m_Arguments.functionState.IntValue = 255 Then
            If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Or m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction Or m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
                'this is missing monitoring data from Datamodell
                ResetStateMashineWithError()
                Return
            End If
        End If

        If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
            CreateCommunication_CheckIfFunctionRunning()
            Return
        End If

        If m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
            CreateCommunication_CheckIfFunctionTerminatingRunning()
            Return
        End If

        If m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
            CreateCommunication_WaitForFunctionTerminating()
            Return
        End If

        ' The step write is done, so the user can now press the panel 3 button. Next stays
        ' disabled until a value has been sent.
        If m_MyState = MyStateMachine.DeviceFunctionStep1 Then
            m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow
            Me.Button1ForPanel3.Enabled = True
            Me.CancelButtonEnabled = True
            Return
        End If

        ' After the first send Next is enabled, but the state still lets the button send a
        ' corrected value.
        If m_MyState = MyStateMachine.SendingUserInputCalibrationLow Then
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
            Return
        End If

        If m_MyState = MyStateMachine.DeviceFunctionStep2 Then
            m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh
            Me.Button1ForPanel4.Enabled = True
            Me.CancelButtonEnabled = True
            Return
        End If

        If m_MyState = MyStateMachine.SendingUserInputCalibrationHigh Then
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
            Return
        End If

        ' The abort path's reads and writes complete in the branches from here down.
        If m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
            AbortCommunication_WaitingForFunctionTermination()
            Return
        End If


        If m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
            AbortCommunication_WaitingForResetFunctionStep()
            Return
        End If

        ' The reset write has finished; read the status back to confirm it.
        If m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
            AbortCommunication_CheckFunctionResetState()
            Return
        End If

        If m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then

            AbortCommunication_CheckFunctionResetState()
            Return
        End If


    End Sub
    ''' <summary>
    ''' Any failed transaction ends the sequence. Only a failure of the first status read on panel 3
    ''' is reported to the user, as a missing connection.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
            Dim mainText As String
            Dim headerText As String

            mainText = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            headerText = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")

            Dim result As Windows.Forms.DialogResult
            result = Me.AppEnvironment.ShowMessage(mainText, headerText, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

        ResetStateMashineWithError()
    End Sub
    ''' <summary>
    ''' Clicks are ignored while a write is pending or outside panel 3's step, since only the two
    ''' listed states send.
    ''' </summary>
    Private Sub Button1ForPanel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1ForPanel3.Click
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow Or m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow Then
            SendUserInputSensorPT1000Low()
        End If
    End Sub

    ''' <summary>
    ''' Same guard as the panel 3 button, for the high-side states.
    ''' </summary>
    Private Sub Button1ForPanel4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1ForPanel4.Click
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh Or m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh Then
            SendUserUnputSensorPT1000High()
        End If
    End Sub

    ''' <summary>
    ''' Enables the whole control only while the environment has a communication object.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub


#End Region 'PRIVATE METHODS 

#Region "PROTECTED METHODS (4) "

    'Methode wird ausgeführt, wenn z.B. der Finish Button gedrückt wird (Bsp: OK Button gedrückt)
    Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
        ' Runs on each step change: it sets which panel shows and which buttons work, then starts
        ' the device routine for steps 3, 4 and 5.
        MyBase.StateChanged(a_NewState, a_Trigger)

        Select Case a_NewState

            Case 1
                ' Reaching step 1 straight from a calibration panel goes to the final panel
                ' instead, so the abort path runs. Returning here skips the m_PreviousState
                ' update, which step 5 then performs.
                If (m_PreviousState = 3) Or (m_PreviousState = 4) Then
                    Me.NextButtonEnabled = True
                    Me.CurrentStep = 5
                    Return
                    'Switch to the last panel
                End If
                Me.Panel1.Visible = True
                Me.Panel2.Visible = False
                Me.Panel3.Visible = False
                Me.Panel4.Visible = False
                Me.Panel5.Visible = False
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True
                ' A normal entry to step 1 drops any device state, so Close no longer asks before
                ' closing.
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
                ' All wizard buttons stay off while panel 3 talks to the device; the completion
                ' handler turns Cancel, and later Next, back on.
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False

                Me.Button1ForPanel3.Enabled = False
                ' Preset value in the text box; the user can edit it before sending.
                m_CurrentValueTextBoxForPanel3.Text = "1000.0"
                ' Does nothing if a device sequence is already active.
                CreateDeviceControlCommunication()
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
                m_CurrentValueTextBoxForPanel4.Text = "1500.0"
                CalibrateSensorPt1000Step2()

            Case 5

                Me.Panel1.Visible = False
                Me.Panel2.Visible = False
                Me.Panel3.Visible = False
                Me.Panel4.Visible = False
                Me.Panel5.Visible = True
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False

                ' Starts the abort path. Next and Cancel come back on only when
                ' AbortCommunication_WaitingForResetFunctionStep confirms the reset.
                AbortDeviceControlCommunication()


        End Select
        m_PreviousState = a_NewState
    End Sub

#End Region 'PROTECTED METHODS 

#Region "PUBLIC METHODS (4) "

    ''' <summary>
    ''' Asks before closing only while a device sequence is active and prompts are allowed. A No
    ''' answer keeps the wizard open by returning False; in every other case the base Close runs and
    ''' True is returned.
    ''' </summary>
    Public Overrides Function Close() As Boolean

        If (m_MyState <> MyStateMachine.DoNothing) Then
            'we have to close!
            Dim mainText As String
            mainText = Me.Translator.GetEntry(NAME_MESSAGE_METHOD_RUNNING)

            If (m_PrivateDialogsAllowed = True) Then
                Dim result As Windows.Forms.DialogResult
                result = Me.AppEnvironment.ShowMessage(mainText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                If (result = Windows.Forms.DialogResult.Yes) Then
                    MyBase.Close()
                    Return True
                End If
                Return False
            Else
                MyBase.Close()
                Return True
            End If
        Else
            MyBase.Close()
            Return True
        End If

    End Function

    ''' <summary>
    ''' Adds the two value text boxes to panels 3 and 4, then maps FunctionArguments by fixed index:
    ''' 0 to 7 into m_Arguments and 8 to 16 into the translation keys. At least 17 arguments are
    ''' therefore needed, in this order.
    ''' </summary>
    Public Sub InitializeParameter(ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        m_CurrentValueTextBoxForPanel3 = New TextBoxDouble
        m_CurrentValueTextBoxForPanel3.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        m_CurrentValueTextBoxForPanel3.Name = "TextBox2"
        m_CurrentValueTextBoxForPanel3.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        m_CurrentValueTextBoxForPanel3.TabIndex = 4
        m_CurrentValueTextBoxForPanel3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Panel3.Controls.Add(m_CurrentValueTextBoxForPanel3)

        m_CurrentValueTextBoxForPanel4 = New TextBoxDouble
        m_CurrentValueTextBoxForPanel4.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        m_CurrentValueTextBoxForPanel4.Name = "TextBox2"
        m_CurrentValueTextBoxForPanel4.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        m_CurrentValueTextBoxForPanel4.TabIndex = 4
        m_CurrentValueTextBoxForPanel4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Panel4.Controls.Add(m_CurrentValueTextBoxForPanel4)

        Me.m_Arguments.m_LabelHeadline = Me.FunctionArguments(0)
        Me.m_Arguments.functionScope = Me.FunctionArguments(1)
        Me.m_Arguments.functionChannel = Me.FunctionArguments(2)
        Me.m_Arguments.functionCode = Me.FunctionArguments(3)
        Me.m_Arguments.functionStep = Me.FunctionArguments(4)
        Me.m_Arguments.functionState = Me.FunctionArguments(5)
        Me.m_Arguments.functionTime = Me.FunctionArguments(6)
        Me.m_Arguments.userInputCurrentOutputValue = Me.FunctionArguments(7)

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
        ' Without a connection the control is disabled and the user is told. Only the base
        ' SetLanguage runs here, so the message is translated before the constructor calls the
        ' full SetLanguage.
        If ICommunication Is Nothing Then
            Me.NextButtonEnabled = True
            Me.Enabled = False
            MyBase.SetLanguage(AppEnvironment.Language)
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        Else
            Me.NextButtonEnabled = True
            Me.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Needs InitializeParameter to have run first, because it looks up m_LabelHeadline and the key
    ''' fields filled there.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)


        m_StillRunningFunctionWarningText = Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")

        Me.Caption = Me.Translator.GetEntry(Me.m_Arguments.m_LabelHeadline.Value)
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


    ''' <summary>
    ''' Sets the wait counter to -1 so the abort path gets its own five waits, then reads the
    ''' function status.
    ''' </summary>
    Public Sub AbortDeviceControlCommunication()
        '==================
        'Required in order to terminate a running Function (if not already terminated )
        '==================
        m_StepsWaitedForFunctionTermination = -1
        AbortCommunication_CheckIfFunctionIsRunning()
    End Sub

    ''' <summary>
    ''' Entry point for panel 3: it reads scope, channel, code, step, state and time so
    ''' CreateCommunication_CheckIfFunctionRunning can tell whether step 1 may start.
    ''' </summary>
    Public Sub CreateDeviceControlCommunication()
        'Button1 must be set to enabled via event received from the datamodel. The transactions are finished by default

        If m_MyState <> MyStateMachine.DoNothing Then
            Return
        End If
        m_StepsWaitedForFunctionTermination = -1

        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If


        '==================
        'Required in order to terminate a running Function (if not already terminated )
        '==================
        Dim args(5) As IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionStep
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning

        ReadFromDevice(args)

    End Sub 'CreateDeviceControlCommunication

    ''' <summary>
    ''' Writes the 251/251/251/250 code set to end whatever function is active. On completion,
    ''' CreateCommunication_CheckIfFunctionTerminatingRunning reads the status.
    ''' </summary>
    Private Sub CreateCommunication_AbortRunningFunction()
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        Dim args(3) As IFunctionArgument
        args(0) = m_Arguments.functionCode
        args(1) = m_Arguments.functionScope
        args(2) = m_Arguments.functionStep
        args(3) = m_Arguments.functionChannel

        m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction
        WriteToDevice(args)
    End Sub

    Private Sub CreateCommunication_CheckIfFunctionRunning()
        ' Step 1 starts only when the read-back equals the code set that the terminate routines
        ' write and the state is 0. Any other reading is treated as a function still active.
        If m_Arguments.functionCode.IntValue = 251 And m_Arguments.functionScope.IntValue = 251 And m_Arguments.functionStep.IntValue = 251 And m_Arguments.functionChannel.IntValue = 250 And m_Arguments.functionState.IntValue = 0 Then
            'A running Funcion has been aborted. We can start here
            CalibrateSensorPT1000Step1()
        Else
            If m_PrivateDialogsAllowed Then
                'OK, the current function is not Terminated for any strange reason. Let us terminate and free the resources for the new function

                'Newly added since of HS 1.10 the DTM may not show any Messages since not allowed for HN use

                Dim result As Windows.Forms.DialogResult
                ' Yes terminates the function before step 1 and No ends the sequence.
                result = Me.AppEnvironment.ShowMessage(m_StillRunningFunctionWarningText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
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
    ''' Polls status and time after the terminate write or after a wait; the completion goes to
    ''' CreateCommunication_WaitForFunctionTerminating.
    ''' </summary>
    Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        Dim args(5) As IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
        ReadFromDevice(args)

    End Sub

    ''' <summary>
    ''' Three outcomes. Still running (state 3 with time above 0) waits and polls again within the
    ''' wait budget, state 0 starts step 1, and any other state ends the sequence.
    ''' </summary>
    Private Sub CreateCommunication_WaitForFunctionTerminating()
        If m_Arguments.functionState.IntValue = 3 And Convert.ToDouble(m_Arguments.functionTime.Value) > 0 Then
            'the function is still running 
            Dim milliSecondsToWait As Integer = Convert.ToInt32(Convert.ToDouble(m_Arguments.functionTime.Value) * 1000 + 1.0)
            While milliSecondsToWait > 0
                System.Threading.Thread.Sleep(50)
                milliSecondsToWait = milliSecondsToWait - 50
                Application.DoEvents()
            End While

            ' Create-path waits count from the -1 set in CreateDeviceControlCommunication, so, as
            ' on the abort path, five waits pass before the sequence gives up.
            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                ResetStateMashineWithError()
                Return
            End If

            CreateCommunication_CheckIfFunctionTerminatingRunning()

        ElseIf m_Arguments.functionState.IntValue = 0 Then
            'the termination process is over. so let us do something now
            CalibrateSensorPT1000Step1()
        Else
            'Done, we are not waiting for anything. So missing data from the DataModel. Something went wrong. Let us play save an leave the Wizard
            ResetStateMashineWithError()
        End If
    End Sub


#End Region 'PUBLIC METHODS 

#End Region 'METHODS 

End Class
End Namespace
