Imports IKS.DTM.PrivateFunctions

Namespace PrFunc_HART45Optiswirl4200
    <System.CLSCompliant(False)> _
    Public Class CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling

        ''' <summary>
        ''' Create states run while entering device-control mode and Abort states while leaving it.
        ''' Every state except DoNothing waits for CommTransactionsFinished to move on one step.
        ''' </summary>
        Private Enum MyStateMachine
            DoNothing
            CreateCommunication_CheckFunctionRunning
            CreateCommunication_TerminatingRunningFunction
            CreateCommunication_WaitingForFunctionTermination
            AbortCommunication_WaitingForFunctionTermination
            AbortCommunication_ResettingFunctionStep
            AbortCommunication_PerformingResetFunctionStep
            AbortCommunication_WaitingForResetFunctionStep
        End Enum
        'this struct helps to shorten the call in the huge amount of incomming functions from DTM's
        Private Structure CommunicationHeader
            Public functionScope As IFunctionArgument
            Public functionChannel As IFunctionArgument
            Public functionCode As IFunctionArgument
            Public functionStep As IFunctionArgument
            Public functionState As IFunctionArgument
            Public functionTime As IFunctionArgument
        End Structure
        ''' <summary>
        ''' Status 0 means no function was running, 1 means a running function was stopped, 2 means
        ''' the user declined to stop it, and 3 means failure or too many waits. Failed transactions
        ''' while leaving the mode also report 3 here.
        ''' </summary>
        Public Event DeviceControlCommunicationEstablished(ByVal status As Integer)
        ''' <summary>
        ''' Status 0 means the reset step finished. Status 1 means the device reported state 255
        ''' while leaving the mode.
        ''' </summary>
        Public Event DeviceControlCommunicationAbortd(ByVal status As Integer)
        ''' <summary>
        ''' This is set only in SetLanguage, so SetLanguage must run before the question dialog can
        ''' show a text.
        ''' </summary>
        Private stillRunningFunctionWarningText As String

        Private m_MyStateMachineStatus As MyStateMachine
        ''' <summary>
        ''' The steps read IntValue from these stored arguments after each transaction, so they rely
        ''' on the read and write calls filling these same objects.
        ''' </summary>
        Private m_CommunicationHeader As CommunicationHeader
        ''' <summary>
        ''' This starts at -1 for each Create or Abort run, so the first wait makes it 0 and the
        ''' sixth wait passes the limit of 4. In Abort, both wait loops share this count, so waits
        ''' in the first loop leave fewer for the second.
        ''' </summary>
        Private m_StepsWaitedForFunctionTermination As Integer
        Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4
        ''' <summary>
        ''' The parameterless constructor never sets this, so it stays False and a running function
        ''' is then stopped without asking.
        ''' </summary>
        Private m_privateDialogsAllowed As Boolean

        Public Sub New()

            ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()
            m_MyStateMachineStatus = MyStateMachine.DoNothing
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        End Sub
        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)

            ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()
            m_MyStateMachineStatus = MyStateMachine.DoNothing
            m_privateDialogsAllowed = False
            SetPrivateDialogBehaviour()
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        End Sub

        ''' <summary>
        ''' The environment is read only here, so later changes to PrivateDialogEnabled are not
        ''' seen.
        ''' </summary>
        Private Sub SetPrivateDialogBehaviour()
            If Me.AppEnvironment.PrivateDialogEnabled Then
                m_privateDialogsAllowed = True
            Else
                m_privateDialogsAllowed = False
            End If
        End Sub

        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)
            stillRunningFunctionWarningText = Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")
        End Sub


#Region " Enter device controll mode functionality "
        Private Sub ResetStateMashine()
            m_MyStateMachineStatus = MyStateMachine.DoNothing
        End Sub
        'called from insode the device control before the communication starts
        Public Sub CreateDeviceControlCommunication(ByVal functionScope As IFunctionArgument, ByVal functionChannel As IFunctionArgument, _
                                                    ByVal functionCode As IFunctionArgument, ByVal functionStep As IFunctionArgument, _
                                                    ByVal functionState As IFunctionArgument, ByVal functionTime As IFunctionArgument)

            ' A call made while a sequence is running is ignored and raises no event.
            If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
                OnLockClosing()
                m_StepsWaitedForFunctionTermination = -1
                m_CommunicationHeader.functionScope = functionScope
                m_CommunicationHeader.functionChannel = functionChannel
                m_CommunicationHeader.functionCode = functionCode
                m_CommunicationHeader.functionStep = functionStep
                m_CommunicationHeader.functionState = functionState
                m_CommunicationHeader.functionTime = functionTime

                Dim arguments(5) As IFunctionArgument

                arguments(0) = m_CommunicationHeader.functionScope
                arguments(1) = m_CommunicationHeader.functionChannel
                arguments(2) = m_CommunicationHeader.functionCode
                arguments(3) = m_CommunicationHeader.functionStep
                arguments(4) = m_CommunicationHeader.functionState
                arguments(5) = m_CommunicationHeader.functionTime

                ' The state must be set before the read, because the finished handler picks the
                ' next step from it.
                m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning
                ReadFromDevice(arguments)
            End If

        End Sub

        Private Sub CreateCommunication_CheckIfFunctionRunning()

            ' The device counts as free only when all five values match. Any other combination
            ' leads to the question or to the stop write.
            If m_CommunicationHeader.functionCode.IntValue = 251 And m_CommunicationHeader.functionScope.IntValue = 251 _
                And m_CommunicationHeader.functionStep.IntValue = 251 And m_CommunicationHeader.functionChannel.IntValue = 250 _
                And m_CommunicationHeader.functionState.IntValue = 0 Then

                'everything ok, reset the state machine and finish communication
                ResetStateMashine()

                RaiseEvent DeviceControlCommunicationEstablished(0)

            ElseIf m_privateDialogsAllowed Then

                ' Yes writes the stop values. No gives up with status 2 and leaves the running
                ' function as it is.
                Dim retval As DialogResult = Me.AppEnvironment.ShowMessage(stillRunningFunctionWarningText, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                If retval = System.Windows.Forms.DialogResult.Yes Then
                    CreateCommunication_AbortRunningFunction()
                End If
                If retval = System.Windows.Forms.DialogResult.No Then
                    'Something went wrong, the function is no longer responding. Fatal Error!
                    'perhaps there was a communication error here. So try to abort all communication.
                    'this state is terminated! The Instrument acts as before.
                    ResetStateMashine()

                    RaiseEvent DeviceControlCommunicationEstablished(2)
                End If

            Else

                ' Without private dialogs the running function is stopped without asking the user.
                CreateCommunication_AbortRunningFunction()

            End If

        End Sub
        Private Sub CreateCommunication_AbortRunningFunction()
            ' These values are written into the stored arguments, so the following reads also send
            ' them.
            m_CommunicationHeader.functionCode.IntValue = 251
            m_CommunicationHeader.functionScope.IntValue = 251
            m_CommunicationHeader.functionStep.IntValue = 251
            m_CommunicationHeader.functionChannel.IntValue = 250

            ' Without a communication object the run returns to idle and raises no event, so
            ' listeners get no answer.
            If Object.ReferenceEquals(ICommunication, Nothing) Then
                ResetStateMashine()
                Return
            End If

            Dim arguments(3) As IFunctionArgument

            arguments(0) = m_CommunicationHeader.functionCode
            arguments(1) = m_CommunicationHeader.functionScope
            arguments(2) = m_CommunicationHeader.functionStep
            arguments(3) = m_CommunicationHeader.functionChannel

            ' After this write the next finished event re-reads the function state.
            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction
            WriteToDevice(arguments)
        End Sub
        Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()

            If Object.ReferenceEquals(ICommunication, Nothing) Then
                ResetStateMashine()
                Return
            End If

            Dim arguments(5) As IFunctionArgument

            arguments(0) = m_CommunicationHeader.functionScope
            arguments(1) = m_CommunicationHeader.functionChannel
            arguments(2) = m_CommunicationHeader.functionCode
            arguments(3) = m_CommunicationHeader.functionStep
            arguments(4) = m_CommunicationHeader.functionState
            arguments(5) = m_CommunicationHeader.functionTime

            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
            ReadFromDevice(arguments)
        End Sub
        Private Sub CreateCommunication_WaitForFunctionTerminating()

            ' And evaluates both sides, so functionTime is converted even when the state is not 3.
            ' A value that CDbl cannot convert throws.
            If m_CommunicationHeader.functionState.IntValue = 3 And CDbl(m_CommunicationHeader.functionTime.Value) > 0 Then

                ' For example, a time of 0.12 s gives 121 ms, and the loop sleeps three 50 ms
                ' slices, 150 ms in all. Times above about 2147483 s overflow CInt.
                Dim sleepTime As Integer = CInt(CDbl(m_CommunicationHeader.functionTime.Value) * 1000 + 1)
                While sleepTime > 0
                    System.Threading.Thread.Sleep(50)
                    sleepTime -= 50
                    ' DoEvents lets other handlers run during the wait. The state is not idle
                    ' then, so new Create or Abort calls are ignored.
                    Application.DoEvents()
                End While

                m_StepsWaitedForFunctionTermination += 1

                'if there were to many run cycles of waiting for the function to terminate raise error event
                If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                    'reset to nothingload state
                    ResetStateMashine()
                    'Raise an event that something went wrong
                    RaiseEvent DeviceControlCommunicationEstablished(3)
                    ' Leave here so that no further read starts after the error event.
                    Exit Sub
                End If

                'start new run cycle
                CreateCommunication_CheckIfFunctionTerminatingRunning()

            ElseIf m_CommunicationHeader.functionState.IntValue = 0 Then
                'Function returned not wait for termination, terminiation is done now.
                ResetStateMashine()
                'Raise an event that finally the function was terminated
                RaiseEvent DeviceControlCommunicationEstablished(1)
            Else
                'this should not happen, but if this does let the user know, raise an error
                ResetStateMashine()
                'reset to nothingload state
                'Raise an event that something went wrong
                RaiseEvent DeviceControlCommunicationEstablished(3)

            End If

        End Sub

#End Region
#Region " Exit device controll mode functionality "
        Public Sub AbortDeviceControlCommunication(ByVal functionScope As IFunctionArgument, ByVal functionChannel As IFunctionArgument, _
                                                   ByVal functionCode As IFunctionArgument, ByVal functionStep As IFunctionArgument, _
                                                   ByVal functionState As IFunctionArgument, ByVal functionTime As IFunctionArgument)

            ' Like Create, a call is accepted only when idle and is otherwise dropped without an
            ' event.
            If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
                m_StepsWaitedForFunctionTermination = -1
                ' This returns before the arguments are stored and raises no event.
                If Object.ReferenceEquals(ICommunication, Nothing) Then
                    ResetStateMashine()
                    Return
                End If

                m_CommunicationHeader.functionScope = functionScope
                m_CommunicationHeader.functionChannel = functionChannel
                m_CommunicationHeader.functionCode = functionCode
                m_CommunicationHeader.functionStep = functionStep
                m_CommunicationHeader.functionState = functionState
                m_CommunicationHeader.functionTime = functionTime

                'everything ok
                AbortCommunication_CheckIfFunctionIsRunning()

            End If

        End Sub

        Private Sub AbortCommunication_CheckIfFunctionIsRunning()

            If Object.ReferenceEquals(ICommunication, Nothing) Then
                ResetStateMashine()
                Return
            End If

            Dim arguments(5) As IFunctionArgument

            arguments(0) = m_CommunicationHeader.functionScope
            arguments(1) = m_CommunicationHeader.functionChannel
            arguments(2) = m_CommunicationHeader.functionCode
            arguments(3) = m_CommunicationHeader.functionStep
            arguments(4) = m_CommunicationHeader.functionState
            arguments(5) = m_CommunicationHeader.functionTime

            ' The state must be set before the read, because the finished handler dispatches on
            ' it.
            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination

            ReadFromDevice(arguments)
        End Sub
        Private Sub AbortCommunication_WaitingForFunctionTermination()

            If m_CommunicationHeader.functionState.IntValue = 3 And CDbl(m_CommunicationHeader.functionTime.Value) > 0 Then

                Dim sleepTime As Integer = CInt(CDbl(m_CommunicationHeader.functionTime.Value) * 1000 + 1)
                While sleepTime > 0
                    System.Threading.Thread.Sleep(50)
                    sleepTime -= 50
                    Application.DoEvents()
                End While

                m_StepsWaitedForFunctionTermination += 1

                'if there were to many run cycles of waiting for the function to terminate raise error event
                If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                    'reset to nothingload state
                    ResetStateMashine()
                    'Raise an event that something went wrong
                    RaiseEvent DeviceControlCommunicationEstablished(3)
                    Exit Sub
                End If

                'start new run cycle
                AbortCommunication_CheckIfFunctionIsRunning()
            Else
                ' Any state other than 3, and state 3 with a time of 0 or less, counts as finished
                ' and moves to the reset write. ResettingFunctionStep is only transient, because
                ' the next call replaces it before any transaction completes.
                m_MyStateMachineStatus = MyStateMachine.AbortCommunication_ResettingFunctionStep
                AbortCommunication_ResetFunctionStep()
            End If

        End Sub
        Private Sub AbortCommunication_ResetFunctionStep()
            ' These are the same four values as the stop write when entering the mode.
            m_CommunicationHeader.functionCode.IntValue = 251
            m_CommunicationHeader.functionScope.IntValue = 251
            m_CommunicationHeader.functionStep.IntValue = 251
            m_CommunicationHeader.functionChannel.IntValue = 250

            If Object.ReferenceEquals(ICommunication, Nothing) Then
                ResetStateMashine()
                Return
            End If

            Dim arguments(3) As IFunctionArgument

            arguments(0) = m_CommunicationHeader.functionCode
            arguments(1) = m_CommunicationHeader.functionScope
            arguments(2) = m_CommunicationHeader.functionStep
            arguments(3) = m_CommunicationHeader.functionChannel

            ' After this write the next finished event reads the reset result.
            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
            WriteToDevice(arguments)
        End Sub
        Private Sub AbortCommunication_CheckFunctionResetState()
            If Object.ReferenceEquals(ICommunication, Nothing) Then
                ResetStateMashine()
                Return
            End If

            Dim arguments(5) As IFunctionArgument

            arguments(0) = m_CommunicationHeader.functionScope
            arguments(1) = m_CommunicationHeader.functionChannel
            arguments(2) = m_CommunicationHeader.functionCode
            arguments(3) = m_CommunicationHeader.functionTime
            arguments(4) = m_CommunicationHeader.functionState
            arguments(5) = m_CommunicationHeader.functionTime

            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
            ReadFromDevice(arguments)

        End Sub
        Private Sub AbortCommunication_WaitingForResetFunctionStep()

            ' This loop adds to the same wait counter as the first Abort loop.
            If m_CommunicationHeader.functionState.IntValue = 3 And CDbl(m_CommunicationHeader.functionTime.Value) > 0 Then

                Dim sleepTime As Integer = CInt(CDbl(m_CommunicationHeader.functionTime.Value) * 1000 + 1)
                While sleepTime > 0
                    System.Threading.Thread.Sleep(50)
                    sleepTime -= 50
                    Application.DoEvents()
                End While

                m_StepsWaitedForFunctionTermination += 1

                'if there were to many run cycles of waiting for the function to terminate raise error event
                If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                    'reset to nothingload state
                    ResetStateMashine()
                    'Raise an event that something went wrong
                    RaiseEvent DeviceControlCommunicationEstablished(3)
                    Exit Sub
                End If

                'start new run cycle
                AbortCommunication_CheckFunctionResetState()

            Else
                ' Any state other than 3 with a positive time ends leaving the mode with status 0.
                ResetStateMashine()
                RaiseEvent DeviceControlCommunicationAbortd(0)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' This runs after every finished transaction of the control. It first filters state 255,
        ''' then advances the current sequence by one step.
        ''' </summary>
        Private Sub UserControlLoop_CommTransactionsFinished() Handles Me.CommTransactionsFinished

            If m_MyStateMachineStatus <> MyStateMachine.DoNothing Then

                ' State 255 ends the running sequence at once. Whether Established or Abortd
                ' reports it depends on the phase.
                If m_CommunicationHeader.functionState.IntValue = 255 Then
                    'we are in device control and we called a communication but we are not allowed to 
                    'send commands any more. Probably we left the device contorl mode, where do the
                    'event come from ?
                    'this should not happen, but if this does let the user know, raise an error
                    If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning _
                        Or m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction _
                        Or m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then

                        ResetStateMashine()
                        'reset to nothingload state
                        'Raise an event that something went wrong
                        RaiseEvent DeviceControlCommunicationEstablished(3)
                        Exit Sub

                    ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep _
                        Or m_MyStateMachineStatus = MyStateMachine.AbortCommunication_ResettingFunctionStep _
                        Or m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination _
                        Or m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then

                        ResetStateMashine()
                        'reset to nothingload state
                        'Raise an event that something went wrong
                        RaiseEvent DeviceControlCommunicationAbortd(1)
                        Exit Sub

                    End If
                End If

            End If

            ' Each step starts at most one new transaction and sets the next state, so one
            ' finished event advances exactly one step.
            If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then

                CreateCommunication_CheckIfFunctionRunning()
            ElseIf m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then

                CreateCommunication_CheckIfFunctionTerminatingRunning()
            ElseIf m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then

                CreateCommunication_WaitForFunctionTerminating()
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then

                AbortCommunication_WaitingForFunctionTermination()
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then

                AbortCommunication_WaitingForResetFunctionStep()
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then

                AbortCommunication_CheckFunctionResetState()
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then

                AbortCommunication_CheckFunctionResetState()
            ElseIf m_MyStateMachineStatus = MyStateMachine.DoNothing Then
                RaiseEvent CommTransactionsFinished_S()

            End If

        End Sub

        Private Sub UserControlLoop_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

            ' Any failed transaction during a sequence ends it with Established(3), also while
            ' leaving the mode.
            If m_MyStateMachineStatus <> MyStateMachine.DoNothing Then
                'something went wrong, the function is no longer responding. Fatal Error!
                'perhaps there was a communication error here. So try to abort all communication.
                'this state is terminated, do not  further excecute, and give up
                ResetStateMashine()
                RaiseEvent DeviceControlCommunicationEstablished(3)
            ElseIf m_MyStateMachineStatus = MyStateMachine.DoNothing Then

                ' When idle the error is passed on unchanged to the host.
                RaiseEvent CommTransactionsFinishedWithError_S(a_args)

            End If

        End Sub

        Public Event CommTransactionsFinished_S()
        Public Event CommTransactionsFinishedWithError_S(ByVal a_args As ICommunicationItemEventArgs)


    End Class
End Namespace
