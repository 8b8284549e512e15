' Runs a five-page wizard that walks a connected device through a two-step function in which the
' user types a low value and then a high value and writes each one to the device. Entering page 3
' reads the device's function arguments. If another function is running, it terminates it, asking
' first when private dialogs are allowed, and then writes step 1. Page 4 writes step 2, and page 5
' waits for the function to finish and writes the 251/251/251/250 pattern back. Each request first
' stores the reply it expects in m_MyState, and UserControl_CommTransactionsFinished dispatches on
' that value to the next step. So m_MyState and the argument objects in m_Arguments are the state
' the whole chain shares.
Imports System.Threading.Thread

Imports JALDETO.GUI.Controls

Imports IKS.DTM.PrivateFunctions

Namespace PrFunc_HART45Optiswirl4200
<CLSCompliant(False)> _
Partial Public Class TwoPointCalibrateCurrentOutForService
    Inherits JALDETO.GUI.CWizardCtrl


    ''' <summary>
    ''' Although this is a structure, every field is an interface reference to an object taken from
    ''' FunctionArguments. Setting IntValue or Value through a field changes that shared object, and
    ''' the same objects are passed to ReadFromDevice and WriteToDevice and inspected after each
    ''' transaction.
    ''' </summary>
    Private Structure ArgData
        'first argument for MakeLabelText
        Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument

        'argument for CreateCommuincation 
        Public functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionState As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument

        'arguments to write the new calibration values to device
        Public userInputCurrentOutputValue As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure

    ''' <summary>
    ''' Each value names the request that is outstanding or the user action that is allowed. The
    ''' completion handler and the two button handlers read it to decide what to do next, and
    ''' DoNothing means no request from this control is pending.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing
        CreateCommunication_CheckFunctionRunning
        CreateCommunication_TerminatingRunningFunction
        CreateCommunication_WaitingForFunctionTermination
        DeviceFunctionStep1 ' Calibration low
        WaitingForUserInputCalibrationLow
        SendingUserInputCalibrationLow
        CanDoUserInputAgainCalibrationLow
        DeviceFunctionStep2 ' Calibration high
        WaitingForUserInputCalibrationHigh
        SendingUserInputCalibrationHigh
        CanDoUserInputAgainCalibrationHigh
        AbortCommunication_WaitingForFunctionTermination
        AbortCommunication_ResettingFunctionStep
        AbortCommunication_PerformingResetFunctionStep
        AbortCommunication_WaitingForResetFunctionStep
    End Enum

    ''' <summary>
    ''' Holds the wizard page that StateChanged last completed. Case 1 uses it to tell a fresh start
    ''' from a return out of page 3 or 4.
    ''' </summary>
    Private m_PreviousState As Integer = 0
    ''' <summary>
    ''' These fields hold dictionary keys, not display text. InitializeParameter fills them from
    ''' arguments 8 to 16, and SetLanguage translates them into the panel labels and button
    ''' captions.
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
    ''' <summary>
    ''' Dictionary key for the question that Close asks when a sequence is still in progress.
    ''' </summary>
    Private Const NAME_MESSAGE_METHOD_RUNNING As String = "MSG_METHOD_RUNNING_WITH_USER_QUESTION"

    Private m_Arguments As ArgData

    Private m_MyState As MyStateMachine

    ''' <summary>
    ''' The wait loops compare the counter against this value. Since the counter starts at -1, the
    ''' sixth wait raises it to 5, which exceeds 4 and ends the sequence; the first five waits each
    ''' lead to another read.
    ''' </summary>
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4
    ''' <summary>
    ''' The abort path resets this to -1 once and shares it between its two waiting phases, so their
    ''' waits count toward one limit.
    ''' </summary>
    Private m_StepsWaitedForFunctionTermination As Integer
    ''' <summary>
    ''' Copied from AppEnvironment.PrivateDialogEnabled. When False, a running device function is
    ''' terminated without asking and Close does not ask before closing.
    ''' </summary>
    Private m_PrivateDialogsAllowed As Boolean
    ''' <summary>
    ''' Translated question shown before a running device function is terminated.
    ''' </summary>
    Private m_StillRunningFunctionWarningText As String

    ''' <summary>
    ''' Both text boxes use the same position and size because each sits in its own panel, Panel3 or
    ''' Panel4.
    ''' </summary>
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_X As Integer = 135
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_Y As Integer = 170
    Private Const TEXTBOX_CURRENT_VALUE_Size_X As Integer = 120
    Private Const TEXTBOX_CURRENT_VALUE_Size_Y As Integer = 19

    ''' <summary>
    ''' Created in code by InitializeParameter instead of by the designer. Their text is sent
    ''' unchanged as the user value, and StateChanged resets it to "4.0" or "20.0" on page entry.
    ''' </summary>
    Public m_CurrentValueTextBoxForPanel3 As TextBoxDouble
    Public m_CurrentValueTextBoxForPanel4 As TextBoxDouble

#Region "INVALID STANDARD CONSTRUCTOR"

    '' <summary>
    '' invalid constructor, should not be used unless the class can not be instantiated
    '' </summary>
    '' <remarks></remarks>
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

    ''' <summary>
    ''' New Construktor, should be used
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        ' The base receives the argument array that InitializeParameter indexes from 0 to 16. A
        ' call with fewer than 17 arguments makes that indexing fail.
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        ' InitializeParameter has to run before SetLanguage, since SetLanguage reads
        ' m_Arguments.m_LabelHeadline and the key fields that InitializeParameter assigns.
        InitializeParameter(a_env)
        SetLanguage(Me.AppEnvironment.Language)
        m_PrivateDialogsAllowed = False
        ' Overwrites the False set just above with the environment's setting.
        SetPrivateDialogBehaviour()
    End Sub

    ''' <summary>
    ''' Sets the flag to the environment setting, True or False.
    ''' </summary>
    Private Sub SetPrivateDialogBehaviour()
        If Me.AppEnvironment.PrivateDialogEnabled Then
            m_PrivateDialogsAllowed = True
        Else
            m_PrivateDialogsAllowed = False
        End If
    End Sub

    ''' <summary>
    ''' Method located in New(args, env)
    ''' </summary>
    ''' <param name="a_env"></param>
    ''' <remarks></remarks>
    Public Sub InitializeParameter(ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        ' Both value boxes are built here and added to the designer panels, so they exist before
        ' SetLanguage and StateChanged use them.
        Me.m_CurrentValueTextBoxForPanel3 = New TextBoxDouble
        Me.m_CurrentValueTextBoxForPanel3.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        Me.m_CurrentValueTextBoxForPanel3.Name = "TextBox2"
        Me.m_CurrentValueTextBoxForPanel3.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        Me.m_CurrentValueTextBoxForPanel3.TabIndex = 4
        Me.m_CurrentValueTextBoxForPanel3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Panel3.Controls.Add(Me.m_CurrentValueTextBoxForPanel3)

        Me.m_CurrentValueTextBoxForPanel4 = New TextBoxDouble
        Me.m_CurrentValueTextBoxForPanel4.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        Me.m_CurrentValueTextBoxForPanel4.Name = "TextBox2"
        Me.m_CurrentValueTextBoxForPanel4.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        Me.m_CurrentValueTextBoxForPanel4.TabIndex = 4
        Me.m_CurrentValueTextBoxForPanel4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Panel4.Controls.Add(Me.m_CurrentValueTextBoxForPanel4)

        'first argument for MakeLabelText
        m_Arguments.m_LabelHeadline = MyBase.FunctionArguments(0)

        'argument for CreateCommuincation
        m_Arguments.functionScope = MyBase.FunctionArguments(1)
        m_Arguments.functionChannel = MyBase.FunctionArguments(2)
        m_Arguments.functionCode = MyBase.FunctionArguments(3)
        m_Arguments.functionStep = MyBase.FunctionArguments(4)
        m_Arguments.functionState = MyBase.FunctionArguments(5)
        m_Arguments.functionTime = MyBase.FunctionArguments(6)

        'argument for Writing the new calibration values to device
        m_Arguments.userInputCurrentOutputValue = MyBase.FunctionArguments(7)

        'The names of the texts to be displayed are taken from the arguments.
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP0 = MyBase.FunctionArguments(8).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP1 = MyBase.FunctionArguments(9).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP2 = MyBase.FunctionArguments(10).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE = MyBase.FunctionArguments(11).Value
        TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE = MyBase.FunctionArguments(12).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP3 = MyBase.FunctionArguments(13).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE = MyBase.FunctionArguments(14).Value
        TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE = MyBase.FunctionArguments(15).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP4 = MyBase.FunctionArguments(16).Value

        'initialize state machine
        m_MyState = MyStateMachine.DoNothing

        'Abort if no device is connected
        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            Me.NextButtonEnabled = True
            Me.Enabled = False
            'write error message for user
            MyBase.SetLanguage(Me.AppEnvironment.Language)
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        'default behaviour
        Me.NextButtonEnabled = True
        Me.Enabled = False

    End Sub

    ''' <summary>
    ''' set the language of all GUI elements in this window
    ''' </summary>
    ''' <param name="a_strLanguage">Language identifier like "ENU", "FRA", "DEU" or "PTB"</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        'call generated code
        MyBase.SetLanguage(a_strLanguage)

        ' CreateCommunication_CheckIfFunctionRunning shows this text when it finds a device
        ' function already running.
        m_StillRunningFunctionWarningText = Me.Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")


        'Translate windows caption
        Me.Caption = Me.Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)

        'Set the position related texts 
        Label1ForPanel1.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP0)
        Label1ForPanel2.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP1)
        Label1ForPanel3.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP2)
        Label2ForPanel3.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE)
        Button1ForPanel3.Text = Me.Translator.GetEntry(TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE)
        Label1ForPanel4.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP3)
        Label2ForPanel4.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE)
        Button1ForPanel4.Text = Me.Translator.GetEntry(TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE)
        Label1ForPanel5.Text = Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP4)

    End Sub

    Private Sub ResetStateMashine()
        m_MyState = MyStateMachine.DoNothing
        CurrentStep = 1
    End Sub

    Private Sub ResetStateMashineWithError()
        m_MyState = MyStateMachine.DoNothing
        CurrentStep = 1
    End Sub

    'State changes
    Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
        'if the language of the wizard window has already been set, 
        'the following lines will set the language for the steps/pages of the windows
        MyBase.StateChanged(a_NewState, a_Trigger)

        ' The pages run in order from 1 to 5. Pages 3 to 5 disable the navigation buttons and
        ' start device traffic; the completion handlers enable them again.
        Select Case a_NewState
            Case 1
                'Seletion of method
                If (m_PreviousState = 3 Or m_PreviousState = 4) Then
                    Me.NextButtonEnabled = True
                    Me.CurrentStep = 5
                    Exit Sub
                Else
                    Panel1.Visible = True
                    Panel2.Visible = False
                    Panel3.Visible = False
                    Panel4.Visible = False
                    Panel5.Visible = False
                    Me.BackButtonEnabled = False
                    Me.NextButtonEnabled = True
                    Me.CancelButtonEnabled = True
                    ' Any state left from earlier use is cleared so that
                    ' CreateDeviceControlCommunication accepts the next entry to page 3.
                    m_MyState = MyStateMachine.DoNothing
                End If
            Case 2
                Panel1.Visible = False
                Panel2.Visible = True
                Panel3.Visible = False
                Panel4.Visible = False
                Panel5.Visible = False
                Me.BackButtonEnabled = True
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True
            Case 3
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = True
                Panel4.Visible = False
                Panel5.Visible = False
                ' Back, Next and Cancel stay off until UserControl_CommTransactionsFinished
                ' reports that step 1 has been written.
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                Me.Button1ForPanel3.Enabled = False
                ' The box is reset to its default on every entry, so a value typed in an earlier
                ' run is not sent again unnoticed.
                Me.m_CurrentValueTextBoxForPanel3.Text = "4.0"
                CreateDeviceControlCommunication()
            Case 4
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = False
                Panel4.Visible = True
                Panel5.Visible = False
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                Me.Button1ForPanel4.Enabled = False
                Me.m_CurrentValueTextBoxForPanel4.Text = "20.0"
                ' Step 2 is written directly, without a new check for a running function, because
                ' page 3 has already claimed the device function.
                CalibrateCurrentOutputStep2()
            Case 5
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = False
                Panel4.Visible = False
                Panel5.Visible = True
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                ' Next and Cancel stay disabled until
                ' AbortCommunication_WaitingForResetFunctionStep sees the function finished.
                AbortDeviceControlCommunication()
        End Select
        m_PreviousState = a_NewState
    End Sub

    Public Sub CreateDeviceControlCommunication()
        ' The guard stops a second sequence from starting while one is still outstanding.
        If m_MyState = MyStateMachine.DoNothing Then

            ' Starting at -1 means the first wait raises the counter to 0 (see
            ' MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION).
            m_StepsWaitedForFunctionTermination = -1
            'call generated code
            If (Me.ICommunication Is Nothing) Then
                'abort here if no device is connected
                ResetStateMashine()
                Exit Sub
            End If

            ' Reads all six function arguments. After the transaction,
            ' CreateCommunication_CheckIfFunctionRunning inspects the same objects.
            Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionScope
            args(1) = m_Arguments.functionChannel
            args(2) = m_Arguments.functionCode
            args(3) = m_Arguments.functionStep
            args(4) = m_Arguments.functionState
            args(5) = m_Arguments.functionTime

            ' The state is set before the request is issued, so that
            ' UserControl_CommTransactionsFinished can route the reply.
            m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning

            Me.ReadFromDevice(args)

        End If
    End Sub

    Private Sub CreateCommunication_CheckIfFunctionRunning()
        ' Only the exact combination 251, 251, 251, 250 with state 0 counts as free. Any other
        ' value leads to the termination path, for example a code of 31 left over from an earlier
        ' run.
        If (m_Arguments.functionCode.IntValue = 251 And m_Arguments.functionScope.IntValue = 251 And m_Arguments.functionStep.IntValue = 251 And m_Arguments.functionChannel.IntValue = 250 And m_Arguments.functionState.IntValue = 0) Then
            'start calibration
            CalibrateCurrentOutputStep1()
            Exit Sub
        End If
        'Ask the user if the function shall be cancelled
        If m_PrivateDialogsAllowed Then
            ' The Yes branch starts termination, and the No branch returns the wizard to its first
            ' page without touching the device.
            Dim done As DialogResult = Me.AppEnvironment.ShowMessage(m_StillRunningFunctionWarningText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If done = DialogResult.Yes Then
                'function shall be terminated
                CreateCommunication_AbortRunningFunction()
            End If
            If done = DialogResult.No Then
                'Abort because function is already running
                ResetStateMashineWithError()
            End If
        Else
            'function shall be terminated
            CreateCommunication_AbortRunningFunction()
        End If
    End Sub

    ''' <summary>
    ''' Writes the same 251/251/251/250 pattern that CreateCommunication_CheckIfFunctionRunning
    ''' accepts as free. The device's answer is then read back by
    ''' CreateCommunication_CheckIfFunctionTerminatingRunning.
    ''' </summary>
    Private Sub CreateCommunication_AbortRunningFunction()
        'Write resetFunction
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            ResetStateMashine()
            Exit Sub
        End If

        Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.functionCode
        args(1) = m_Arguments.functionScope
        args(2) = m_Arguments.functionStep
        args(3) = m_Arguments.functionChannel
        m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction
        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Called once the termination write completes, and again after each wait, to re-read the
    ''' function state and time.
    ''' </summary>
    Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
        'call generated code
        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            ResetStateMashine()
            Exit Sub
        End If

        Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination

        Me.ReadFromDevice(args)
    End Sub

    ''' <summary>
    ''' State 3 with a positive time means wait and read again. For example, a time Value of "2.5"
    ''' gives 2501 ms, which the 50 ms loop covers in 51 sleeps, about 2.55 s. The loop then counts
    ''' one wait toward the limit.
    ''' </summary>
    Private Sub CreateCommunication_WaitForFunctionTerminating()
        If ((m_Arguments.functionState.IntValue = 3) And (Convert.ToDouble(m_Arguments.functionTime.Value) > 0)) Then
            'Wait the apropriate time and resend the read message on the functionState
            Dim waiting As Integer = Convert.ToInt32((Convert.ToDouble(m_Arguments.functionTime.Value) * 1000) + 1)
            While (waiting > 0)
                Sleep(50)
                waiting = waiting - 50
                'unblock the GUI
                Application.DoEvents()
            End While
            'verify if we wait for too long a time 
            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1
            If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
                'we have already waited for a considerable amount of time 
                ResetStateMashineWithError()
                Exit Sub
            End If
            'Check again for function if it has terminated
            CreateCommunication_CheckIfFunctionTerminatingRunning()
        ElseIf (m_Arguments.functionState.IntValue = 0) Then
            'Start the analog output calibration process
            CalibrateCurrentOutputStep1()
        Else
            ResetStateMashineWithError()
        End If
    End Sub

    ''' <summary>
    ''' Writes the four argument values that select step 1. The device's reply advances the state to
    ''' WaitingForUserInputCalibrationLow.
    ''' </summary>
    Private Sub CalibrateCurrentOutputStep1()
        'Start here as test
        m_Arguments.functionScope.IntValue = 3
        m_Arguments.functionChannel.IntValue = 0
        m_Arguments.functionCode.IntValue = 31
        m_Arguments.functionStep.IntValue = 1

        'call generated code
        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            ResetStateMashine()
            Exit Sub
        End If

        Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument

        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionStep

        m_MyState = MyStateMachine.DeviceFunctionStep1

        Me.WriteToDevice(args)
    End Sub

    Private Sub SendUserInputCalibrationLow()
        'Set new value to the device
        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel3.Text

        Dim args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.userInputCurrentOutputValue
        ' After this write completes, the state moves to CanDoUserInputAgainCalibrationLow. That
        ' state lets the button send a corrected value again and enables Next.
        m_MyState = MyStateMachine.SendingUserInputCalibrationLow

        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Mirrors SendUserInputCalibrationLow, but uses the page 4 value box and the high-side states.
    ''' </summary>
    Private Sub SendUserInputCalibrationHigh()
        'Set new value to the device
        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel4.Text

        Dim args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.userInputCurrentOutputValue

        m_MyState = MyStateMachine.SendingUserInputCalibrationHigh

        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Differs from CalibrateCurrentOutputStep1 only in step value 2 and the DeviceFunctionStep2
    ''' state that routes the reply.
    ''' </summary>
    Private Sub CalibrateCurrentOutputStep2()
        'Start here as test
        m_Arguments.functionScope.IntValue = 3
        m_Arguments.functionChannel.IntValue = 0
        m_Arguments.functionCode.IntValue = 31
        m_Arguments.functionStep.IntValue = 2

        'call generated code
        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            ResetStateMashine()
            Exit Sub
        End If

        Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument

        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionStep

        m_MyState = MyStateMachine.DeviceFunctionStep2

        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Entry point for page 5. It resets the wait counter once for both waiting phases of the abort
    ''' and then reads the function state.
    ''' </summary>
    Public Sub AbortDeviceControlCommunication()
        m_StepsWaitedForFunctionTermination = -1
        AbortCommunication_CheckIfFunctionIsRunning()
    End Sub

    ''' <summary>
    ''' Also called again after each wait in AbortCommunication_WaitingForFunctionTermination, until
    ''' the state stops being 3 or the wait limit is reached.
    ''' </summary>
    Private Sub AbortCommunication_CheckIfFunctionIsRunning()
        'call generated code
        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            ResetStateMashine()
            Exit Sub
        End If

        Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination

        Me.ReadFromDevice(args)
    End Sub

    ''' <summary>
    ''' Uses the same wait-and-count logic as CreateCommunication_WaitForFunctionTerminating. Any
    ''' answer other than state 3 with a positive time leads to the reset write instead of an error.
    ''' </summary>
    Private Sub AbortCommunication_WaitingForFunctionTermination()
        If ((m_Arguments.functionState.IntValue = 3) And (Convert.ToDouble(m_Arguments.functionTime.Value) > 0)) Then
            'Wait the apropriate time and resend the read message on the functionState
            Dim waiting As Integer = Convert.ToInt32((Convert.ToDouble(m_Arguments.functionTime.Value) * 1000) + 1)
            While (waiting > 0)
                Sleep(50)
                waiting = waiting - 50
                'unblock the GUI
                Application.DoEvents()
            End While
            'Verify if we wait for too long a time 
            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1
            If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
                'We have already waited for a considerable amount of time 
                ResetStateMashineWithError()
                Exit Sub
            End If
            AbortCommunication_CheckIfFunctionIsRunning()
        Else
            'here the function is either 'finished' or 'undefined'
            'set the function to 'not started'
            m_MyState = MyStateMachine.AbortCommunication_ResettingFunctionStep
            AbortCommunication_ResetFunctionStep()
        End If
    End Sub

    ''' <summary>
    ''' Writes the same four-value pattern as CreateCommunication_AbortRunningFunction. When that
    ''' write completes, AbortCommunication_CheckFunctionResetState reads the state back.
    ''' </summary>
    Private Sub AbortCommunication_ResetFunctionStep()
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        'call generated code
        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            ResetStateMashine()
            Exit Sub
        End If

        Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.functionCode
        args(1) = m_Arguments.functionScope
        args(2) = m_Arguments.functionStep
        args(3) = m_Arguments.functionChannel

        m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep

        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Runs after the read that follows the reset write. It keeps waiting while the state is 3 with
    ''' a positive time, and its waits share the counter used by the first abort phase.
    ''' </summary>
    Private Sub AbortCommunication_WaitingForResetFunctionStep()
        If ((m_Arguments.functionState.IntValue = 3) And (Convert.ToDouble(m_Arguments.functionTime.Value) > 0)) Then
            'Wait the apropriate time and resend the read message on the functionState
            Dim waiting As Integer = Convert.ToInt32((Convert.ToDouble(m_Arguments.functionTime.Value) * 1000) + 1)
            While (waiting > 0)
                Sleep(50)
                waiting = waiting - 50
                'unblock the GUI
                Application.DoEvents()
            End While
            'Verify if we wait for too long a time 
            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1
            If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
                'We have already waited for a considerable amount of time 
                ResetStateMashineWithError()
                Exit Sub
            End If
            AbortCommunication_CheckFunctionResetState()
        Else
            'Abort has been successfull, we can consider that the function has been terminated 
            'either due to the Abort command or the function has naturally terminated before the reception of the Abort command
            m_MyState = MyStateMachine.DoNothing
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Issues the read whose reply AbortCommunication_WaitingForResetFunctionStep evaluates. This
    ''' read runs once after the reset write and again after each wait.
    ''' </summary>
    Private Sub AbortCommunication_CheckFunctionResetState()
        'call generated code
        If (Me.ICommunication Is Nothing) Then
            'abort here if no device is connected
            ResetStateMashine()
            Exit Sub
        End If

        Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.functionScope
        args(1) = m_Arguments.functionChannel
        args(2) = m_Arguments.functionCode
        args(3) = m_Arguments.functionTime
        args(4) = m_Arguments.functionState
        args(5) = m_Arguments.functionTime

        m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep

        Me.ReadFromDevice(args)
    End Sub

    'Backgound Comm
    Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        'just to avoid real data exchange when no call for exchange was
        If m_MyState <> MyStateMachine.DoNothing Then
            'Reset all in the case of error condition
            If (m_Arguments.functionState.IntValue = 255) AndAlso (m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Or
               m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction Or
               m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination) Then
                ResetStateMashineWithError()
                Exit Sub
            End If

            ' Each branch below matches one state set just before a request. It either issues the
            ' next request or, in the step and send states, hands control back to the user through
            ' the buttons.
            If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                'handle here the value from the functionState
                CreateCommunication_CheckIfFunctionRunning()
                Exit Sub
            End If

            If m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
                'handle here the value from the functionState
                CreateCommunication_CheckIfFunctionTerminatingRunning()
                Exit Sub
            End If

            If m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
                CreateCommunication_WaitForFunctionTerminating()
                Exit Sub
            End If

            ' The step 1 write has been accepted, so the user can now send the low value.
            If m_MyState = MyStateMachine.DeviceFunctionStep1 Then
                m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow
                Me.Button1ForPanel3.Enabled = True
                Me.CancelButtonEnabled = True
                Exit Sub
            End If

            ' The low value has been written. Next becomes available, and the button stays usable
            ' for another send.
            If m_MyState = MyStateMachine.SendingUserInputCalibrationLow Then
                m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True
                Exit Sub
            End If

            If m_MyState = MyStateMachine.DeviceFunctionStep2 Then
                m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh
                Me.Button1ForPanel4.Enabled = True
                Me.CancelButtonEnabled = True
                Exit Sub
            End If

            If m_MyState = MyStateMachine.SendingUserInputCalibrationHigh Then
                m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True
                Exit Sub
            End If


            If m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                AbortCommunication_WaitingForFunctionTermination()
                Exit Sub
            End If

            If m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                AbortCommunication_WaitingForResetFunctionStep()
                Exit Sub
            End If

            ' The reset write has completed, so its result is read back before it is judged.
            If m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
                AbortCommunication_CheckFunctionResetState()
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any failed transaction ends the sequence. The connection message appears only when the very
    ''' first read of a sequence fails.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then


            Dim title As String
            Dim userMsg As String = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            title = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            Dim applicationResponse As DialogResult = Me.AppEnvironment.ShowMessage(userMsg, title, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

        ResetStateMashineWithError()
    End Sub

    ''' <summary>
    ''' A click counts only after step 1 is confirmed, so a value cannot reach the device before the
    ''' step that expects it.
    ''' </summary>
    Private Sub Button1ForPanel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1ForPanel3.Click
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow Or
           m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow Then
            SendUserInputCalibrationLow()
        End If
    End Sub

    ''' <summary>
    ''' Same gate as the page 3 button, applied to the high-side states.
    ''' </summary>
    Private Sub Button1ForPanel4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1ForPanel4.Click
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh Or
           m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh Then
            SendUserInputCalibrationHigh()
        End If
    End Sub

    ''' <summary>
    ''' The constructor leaves the control disabled, so it becomes usable here only when the
    ''' environment has a communication object.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        If (Me.AppEnvironment.Communication Is Nothing) Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' When a sequence is still in progress and private dialogs are allowed, the user can refuse,
    ''' and Close then returns False without closing. In every other case the base Close runs and
    ''' the result is True. Closing does not run the device-side abort.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        If Not (m_MyState = MyStateMachine.DoNothing) Then

            Dim runningMessage As String = Me.Translator.GetEntry(NAME_MESSAGE_METHOD_RUNNING)

            If m_PrivateDialogsAllowed Then
                Dim done As DialogResult = Me.AppEnvironment.ShowMessage(runningMessage, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If done = DialogResult.Yes Then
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
        MyBase.Close()
        Return True
    End Function

End Class
End Namespace
