' Runs a device function channel as a state machine of asynchronous reads and writes over the
' shared FunctionArguments slots. Each step starts ReadFromDevice or WriteToDevice, and the base
' class's CommTransactionsFinished or CommTransactionsFinishedWithError event is then routed by
' m_State to the matching _End handler. That handler checks the read-back slots and advances
' through ChangeState. ChangeState accepts only the listed transitions and raises StateChanged for
' each accepted one, which derived forms use to continue. InitializeFunctionChannel must reach
' ReadyToSetSimulationValue before SetSimulationValue or ResetPort is accepted, and ResetPort ends
' at OnlineNotInitialized with the connection closed.
Imports IKS.DTM.PrivateFunctions

Partial Friend Class CSimBaseComm
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region "Private Constants"
    ''' <summary>
    ''' Indices into the argument array handed to the constructor. The caller's array must carry its
    ''' arguments in exactly this slot order.
    ''' </summary>
    Protected Const PARAM_SUPPRESS_FRAME_MESSAGES As Integer = 0
    Protected Const PARAM_TRANSACTION_NUMBER As Integer = 1
    Protected Const PARAM_FUNCTION_SCOPE As Integer = 2
    Protected Const PARAM_FUNCTION_CHANNEL As Integer = 3
    Protected Const PARAM_FUNCTION_CODE As Integer = 4
    Protected Const PARAM_FUNCTION_STEP As Integer = 5
    Protected Const PARAM_FUNCTION_STATE As Integer = 6
    Protected Const PARAM_REMAINING_TIME As Integer = 7

    ''' <summary>
    ''' Written to slot 0: the constructor sets it active, and Close sets it inactive before raising
    ''' the data update.
    ''' </summary>
    Protected Const SUPPRESS_FRAME_MESSAGES_ACTIVE As Integer = 1
    Protected Const SUPPRESS_FRAME_MESSAGES_INACTIVE As Integer = 0
    ''' <summary>
    ''' Scope, code and step set to NONE with channel NOT_USED form the reset pattern. The
    ''' initialization read expects exactly this pattern back, together with IDLE_FINISHED and a
    ''' remaining time of 0.0.
    ''' </summary>
    Protected Const NONE As Integer = 251
    Protected Const NOT_USED As Integer = 250

    ''' <summary>
    ''' Function-state values compared after reads: AWAITIG_DATA_TRANSFER is expected once the
    ''' requested function has been written, and IDLE_FINISHED when the device is idle or the
    ''' function is done.
    ''' </summary>
    Protected Const IDLE_FINISHED As Integer = 0
    Protected Const AWAITIG_DATA_TRANSFER As Integer = 5

    ''' <summary>
    ''' Keys looked up through Translator.GetEntry to get the caption and message text shown to the
    ''' user.
    ''' </summary>
    Protected Const NAME_CAP_ANOTHER_METHOD_ACTIVE As String = "SimulationCapAnotherMethodActive"
    Protected Const NAME_MSG_ANOTHER_METHOD_ACTIVE As String = "SimulationMsgAnotherMethodActive"
    Protected Const NAME_CAP_SIMULATION_ERROR As String = "SimulationCapSimulationError"
    Protected Const NAME_MSG_UNABLE_TO_INITIATE_SIMULATION As String = "SimulationMsgSimulationError"
    Protected Const NAME_CAP_SIMULATION_STILL_RUNNING As String = "SimulationCapSimulationStillRunning"
    Protected Const NAME_MSG_SIMULATION_STILL_RUNNING As String = "SimulationMsgSimulationStillRunning"

#End Region

#Region "Types"
    ''' <summary>
    ''' Initialization runs OnlineNotInitialized, InitializeReadDeviceFunctionState, then
    ''' ReadyToSetSimulationValue, with an optional InitializeResetPort loop back to the read. A
    ''' write runs ReadyToSetSimulationValue, SetSimulationResetPort,
    ''' SetSimulationWriteControlDeviceFunction, SetSimulationValidateDeviceFunction,
    ''' SetSimulationWriteSimulationValues, SetSimulationValidateFunctionResult, then back to
    ''' ReadyToSetSimulationValue.
    ''' </summary>
    Protected Enum eState As Integer
        Instanced = 0
        Offline = 1
        OnlineNotInitialized = 2
        InitializeReadDeviceFunctionState = 3
        InitializeResetPort = 4
        ReadyToSetSimulationValue = 5
        SetSimulationResetPort = 6
        SetSimulationWriteControlDeviceFunction = 7
        SetSimulationValidateDeviceFunction = 8
        SetSimulationWriteSimulationValues = 9
        SetSimulationValidateFunctionResult = 10
        ResetPort = 11
        ''' <summary>
        ''' ChangeState lists no way out of this state except Offline.
        ''' </summary>
        FunctionExecutionStopped = 12
    End Enum
#End Region

#Region "Privates"
    ''' <summary>
    ''' Changed only inside ChangeState, and read by the _End handlers and event routers to decide
    ''' what a finished transaction meant.
    ''' </summary>
    Private m_State As eState = eState.Instanced

    ''' <summary>
    ''' Stored by SetSimulationValue because the requested function is written only after the reset
    ''' write completes, and it is compared again in both validation reads.
    ''' </summary>
    Private m_RequestedFunctionScope As Integer
    Private m_RequestedFunctionChannel As Integer
    Private m_RequestedFunctionCode As Integer
    Private m_RequestedFunctionStep As Integer
    Private m_SimulationValues() As IFunctionArgument
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised synchronously inside ChangeState after m_State is updated. A handler can therefore
    ''' start the next step, such as SetSimulationValue, from within it.
    ''' </summary>
    Protected Event StateChanged(ByVal a_NewState As eState)
#End Region

#Region "Public Interface"
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add ant initialization after the InitializeComponent() call
        a_args(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = SUPPRESS_FRAME_MESSAGES_ACTIVE
        ShowErrorDlg = False

        ' The initial state depends on whether a communication object is present.
        MyInitialize()

    End Sub

    ''' <summary>
    ''' This constructor leaves m_State at Instanced.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add ant initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Private Methods"

    Private Sub MyInitialize()
        ' Offline is accepted from any state, so this call cannot be refused.
        If Me.ICommunication Is Nothing Then
            ChangeState(eState.Offline)
        Else
            ChangeState(eState.OnlineNotInitialized)
        End If
    End Sub

    Protected Function InitializeFunctionChannel() As Boolean
        ' The connection is opened only after the transition is accepted, which happens only from
        ' OnlineNotInitialized. Otherwise the function returns False without any I/O.
        If ChangeState(eState.InitializeReadDeviceFunctionState) Then
            Me.ICommunication.openConnection(0)
            ReadDeviceFunctionState_Begin()
            Return True
        Else
            Return False
        End If
    End Function

    Protected Function SetSimulationValue(ByVal a_SimulationValues() As IFunctionArgument, ByVal a_FunctionScope As Integer, ByVal a_FunctionChannel As Integer, ByVal a_FunctionCode As Integer, ByVal a_FunctionStep As Integer) As Boolean
        ' Accepted only from ReadyToSetSimulationValue. The request is stored and the reset
        ' pattern is written first. The requested function itself follows in
        ' WriteControlDeviceFunction_End.
        If ChangeState(eState.SetSimulationResetPort) Then
            m_SimulationValues = a_SimulationValues
            m_RequestedFunctionScope = a_FunctionScope
            m_RequestedFunctionChannel = a_FunctionChannel
            m_RequestedFunctionCode = a_FunctionCode
            m_RequestedFunctionStep = a_FunctionStep
            WriteControlDeviceFunction_Begin(NONE, NOT_USED, NONE, NONE)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Accepted only from ReadyToSetSimulationValue. It writes the reset pattern, and
    ''' WriteControlDeviceFunction_End then closes the connection and returns to
    ''' OnlineNotInitialized.
    ''' </summary>
    Protected Function ResetPort() As Boolean
        If ChangeState(eState.ResetPort) Then
            WriteControlDeviceFunction_Begin(NONE, NOT_USED, NONE, NONE)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Offline is forced before the Select: m_State is set at once, and since no branch for Offline
    ''' changes bSuccess, it stays True. For example, Offline requested during
    ''' SetSimulationWriteSimulationValues is accepted and raises StateChanged. Any other target not
    ''' listed under the current state returns False, leaves m_State unchanged and raises nothing.
    ''' </summary>
    Private Function ChangeState(ByVal a_State As eState) As Boolean
        Dim bSuccess As Boolean = False
        If a_State = eState.Offline Then
            m_State = a_State
            bSuccess = True
        End If

        Select Case m_State
            Case eState.Instanced
                Select Case a_State
                    Case eState.OnlineNotInitialized
                        bSuccess = True
                End Select
            Case eState.Offline
                Select Case a_State
                    Case eState.OnlineNotInitialized
                        bSuccess = True
                End Select
            Case eState.OnlineNotInitialized
                Select Case a_State
                    Case eState.InitializeReadDeviceFunctionState
                        bSuccess = True
                End Select
            Case eState.InitializeReadDeviceFunctionState
                Select Case a_State
                    Case eState.ReadyToSetSimulationValue
                        bSuccess = True
                    Case eState.InitializeResetPort
                        bSuccess = True
                    Case eState.FunctionExecutionStopped
                        bSuccess = True
                    ' Targets listed without a body leave bSuccess False, so they are refused like
                    ' any unlisted target.
                    Case eState.SetSimulationResetPort, eState.SetSimulationWriteControlDeviceFunction, eState.SetSimulationValidateDeviceFunction, eState.SetSimulationWriteSimulationValues, eState.SetSimulationValidateFunctionResult, eState.ResetPort
                End Select
            Case eState.InitializeResetPort
                Select Case a_State
                    Case eState.InitializeReadDeviceFunctionState
                        bSuccess = True
                End Select
            Case eState.ReadyToSetSimulationValue
                Select Case a_State
                    Case eState.SetSimulationResetPort
                        bSuccess = True
                    Case eState.ResetPort
                        bSuccess = True
                    Case eState.SetSimulationWriteControlDeviceFunction, eState.SetSimulationValidateDeviceFunction, eState.SetSimulationWriteSimulationValues, eState.SetSimulationValidateFunctionResult
                End Select
            Case eState.SetSimulationResetPort
                Select Case a_State
                    Case eState.SetSimulationWriteControlDeviceFunction
                        bSuccess = True
                End Select
            Case eState.SetSimulationWriteControlDeviceFunction
                Select Case a_State
                    Case eState.SetSimulationValidateDeviceFunction
                        bSuccess = True
                End Select
            Case eState.SetSimulationValidateDeviceFunction
                Select Case a_State
                    Case eState.SetSimulationWriteSimulationValues
                        bSuccess = True
                End Select
            Case eState.SetSimulationWriteSimulationValues
                Select Case a_State
                    Case eState.SetSimulationValidateFunctionResult
                        bSuccess = True
                End Select
            Case eState.SetSimulationValidateFunctionResult
                Select Case a_State
                    Case eState.ReadyToSetSimulationValue
                        bSuccess = True
                End Select
            Case eState.ResetPort
                Select Case a_State
                    Case eState.OnlineNotInitialized
                        bSuccess = True
                End Select
        End Select
        ' Only accepted transitions update the state and notify listeners.
        If bSuccess Then
            m_State = a_State
            RaiseEvent StateChanged(a_State)
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Reads six slots back into the shared FunctionArguments. The matching _End handler then
    ''' inspects those same slots, so writes between the read and its completion would change what
    ''' it sees.
    ''' </summary>
    Private Sub ReadDeviceFunctionState_Begin()
        Dim args(5) As IFunctionArgument
        args(0) = FunctionArguments(PARAM_FUNCTION_SCOPE)
        args(1) = FunctionArguments(PARAM_FUNCTION_CHANNEL)
        args(2) = FunctionArguments(PARAM_FUNCTION_CODE)
        args(3) = FunctionArguments(PARAM_FUNCTION_STEP)
        args(4) = FunctionArguments(PARAM_FUNCTION_STATE)
        args(5) = FunctionArguments(PARAM_REMAINING_TIME)
        ReadFromDevice(args)
    End Sub

    ''' <summary>
    ''' The same read serves three states, and m_State decides which check applies. A failed read
    ''' shows an error and leaves the state unchanged.
    ''' </summary>
    Private Sub ReadDeviceFunctionState_End(ByVal a_Success As Boolean)
        Dim titleID, messageID As String

        If a_Success Then
            Select Case m_State
                Case eState.InitializeReadDeviceFunctionState
                    ' And is used rather than AndAlso, so all six comparisons are evaluated. Only
                    ' an exact reset pattern with an idle state and zero remaining time counts as
                    ' free.
                    If FunctionArguments(PARAM_FUNCTION_CODE).IntValue = NONE _
                    And FunctionArguments(PARAM_FUNCTION_SCOPE).IntValue = NONE _
                    And FunctionArguments(PARAM_FUNCTION_STEP).IntValue = NONE _
                    And FunctionArguments(PARAM_FUNCTION_CHANNEL).IntValue = NOT_USED _
                    And FunctionArguments(PARAM_FUNCTION_STATE).IntValue = IDLE_FINISHED _
                    And FunctionArguments(PARAM_REMAINING_TIME).DoubleValue = 0.0 Then
                        ChangeState(eState.ReadyToSetSimulationValue)
                    Else
                        'another method in progress
                        messageID = Translator.GetEntry(NAME_MSG_ANOTHER_METHOD_ACTIVE)
                        titleID = Translator.GetEntry(NAME_CAP_ANOTHER_METHOD_ACTIVE)
                        ' Yes resets the other function and then reads again through the
                        ' InitializeResetPort loop. No parks the machine in
                        ' FunctionExecutionStopped.
                        If AppEnvironment.ShowMessage(messageID, titleID, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button1) = MsgBoxResult.Yes Then
                            'reset other method
                            If ChangeState(eState.InitializeResetPort) Then
                                WriteControlDeviceFunction_Begin(NONE, NOT_USED, NONE, NONE)
                            End If
                        Else
                            ChangeState(eState.FunctionExecutionStopped)
                        End If
                    End If
                ' After the requested function is written, the device must echo all four values
                ' and report AWAITIG_DATA_TRANSFER before the simulation values are sent.
                Case eState.SetSimulationValidateDeviceFunction
                    If FunctionArguments(PARAM_FUNCTION_CODE).IntValue = m_RequestedFunctionCode _
                       And FunctionArguments(PARAM_FUNCTION_SCOPE).IntValue = m_RequestedFunctionScope _
                       And FunctionArguments(PARAM_FUNCTION_STEP).IntValue = m_RequestedFunctionStep _
                       And FunctionArguments(PARAM_FUNCTION_CHANNEL).IntValue = m_RequestedFunctionChannel _
                       And FunctionArguments(PARAM_FUNCTION_STATE).IntValue = AWAITIG_DATA_TRANSFER Then
                        If ChangeState(eState.SetSimulationWriteSimulationValues) Then
                            WriteSimulationValues_Begin(m_SimulationValues)
                        End If
                    Else
                        messageID = Translator.GetEntry(NAME_MSG_UNABLE_TO_INITIATE_SIMULATION)
                        titleID = Translator.GetEntry(NAME_CAP_SIMULATION_ERROR)
                        AppEnvironment.ShowMessage(messageID, titleID, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    End If
                ' Unlike the previous check, the step is not compared here. The function state
                ' must be IDLE_FINISHED.
                Case eState.SetSimulationValidateFunctionResult
                    If FunctionArguments(PARAM_FUNCTION_CODE).IntValue = m_RequestedFunctionCode _
                    And FunctionArguments(PARAM_FUNCTION_SCOPE).IntValue = m_RequestedFunctionScope _
                    And FunctionArguments(PARAM_FUNCTION_CHANNEL).IntValue = m_RequestedFunctionChannel _
                    And FunctionArguments(PARAM_FUNCTION_STATE).IntValue = IDLE_FINISHED Then
                        'function state done

                        ChangeState(eState.ReadyToSetSimulationValue)
                    Else
                        'command could not be validated - show error message
                        messageID = Translator.GetEntry(NAME_MSG_UNABLE_TO_INITIATE_SIMULATION)
                        titleID = Translator.GetEntry(NAME_CAP_SIMULATION_ERROR)
                        AppEnvironment.ShowMessage(messageID, titleID, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    End If
            End Select
        Else
            'communication failed - show error message
            messageID = Translator.GetEntry(NAME_MSG_UNABLE_TO_INITIATE_SIMULATION)
            titleID = Translator.GetEntry(NAME_CAP_SIMULATION_ERROR)
            AppEnvironment.ShowMessage(messageID, titleID, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    ''' <summary>
    ''' Writes into the shared FunctionArguments slots, with the transaction number reset to 0. The
    ''' follow-up read reports back through those same slots.
    ''' </summary>
    Private Sub WriteControlDeviceFunction_Begin(ByVal a_FunctionScope As Integer, ByVal a_FunctionChannel As Integer, ByVal a_FunctionCode As Integer, ByVal a_FunctionStep As Integer)
        Dim args(4) As IFunctionArgument
        FunctionArguments(PARAM_TRANSACTION_NUMBER).IntValue = 0
        FunctionArguments(PARAM_FUNCTION_SCOPE).IntValue = a_FunctionScope
        FunctionArguments(PARAM_FUNCTION_CHANNEL).IntValue = a_FunctionChannel
        FunctionArguments(PARAM_FUNCTION_CODE).IntValue = a_FunctionCode
        FunctionArguments(PARAM_FUNCTION_STEP).IntValue = a_FunctionStep
        args(0) = FunctionArguments(PARAM_TRANSACTION_NUMBER)
        args(1) = FunctionArguments(PARAM_FUNCTION_SCOPE)
        args(2) = FunctionArguments(PARAM_FUNCTION_CHANNEL)
        args(3) = FunctionArguments(PARAM_FUNCTION_CODE)
        args(4) = FunctionArguments(PARAM_FUNCTION_STEP)
        WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Success advances the sequence according to the state in which the write began.
    ''' </summary>
    Private Sub WriteControlDeviceFunction_End(ByVal a_Success As Boolean)
        If a_Success Then
            Select Case m_State
                Case eState.InitializeResetPort
                    If ChangeState(eState.InitializeReadDeviceFunctionState) Then
                        ReadDeviceFunctionState_Begin()
                    End If
                Case eState.SetSimulationResetPort
                    If ChangeState(eState.SetSimulationWriteControlDeviceFunction) Then
                        ' The second write of the set sequence carries the stored requested
                        ' function in place of the reset pattern.
                        WriteControlDeviceFunction_Begin(m_RequestedFunctionScope, m_RequestedFunctionChannel, m_RequestedFunctionCode, m_RequestedFunctionStep)
                    End If
                Case eState.SetSimulationWriteControlDeviceFunction
                    If ChangeState(eState.SetSimulationValidateDeviceFunction) Then
                        ReadDeviceFunctionState_Begin()
                    End If
                Case eState.ResetPort
                    ' The connection is closed before returning to OnlineNotInitialized, so a
                    ' later InitializeFunctionChannel reopens it.
                    ICommunication.closeConnection()
                    ChangeState(eState.OnlineNotInitialized)
            End Select
        Else
            ' A failed write is reported only in the two states listed. In the other states it
            ' leaves no message, and in every case the state is unchanged.
            Select Case m_State
                Case eState.InitializeResetPort
                    Dim messageID As String = Translator.GetEntry(NAME_MSG_UNABLE_TO_INITIATE_SIMULATION)
                    Dim titleID As String = Translator.GetEntry(NAME_CAP_SIMULATION_ERROR)
                    AppEnvironment.ShowMessage(messageID, titleID, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                Case eState.SetSimulationWriteControlDeviceFunction
                    Dim messageID As String = Translator.GetEntry(NAME_MSG_UNABLE_TO_INITIATE_SIMULATION)
                    Dim titleID As String = Translator.GetEntry(NAME_CAP_SIMULATION_ERROR)
                    AppEnvironment.ShowMessage(messageID, titleID, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writes the caller's arguments as given, in the caller's order.
    ''' </summary>
    Private Sub WriteSimulationValues_Begin(ByVal a_SimulationValues() As IFunctionArgument)
        WriteToDevice(a_SimulationValues)
    End Sub

    Private Sub WriteSimulationValues_End(ByVal a_Success As Boolean)
        If a_Success Then
            Select Case m_State
                Case eState.SetSimulationWriteSimulationValues
                    If ChangeState(eState.SetSimulationValidateFunctionResult) Then
                        ReadDeviceFunctionState_Begin()
                    End If
            End Select
        Else
            Dim messageID As String = Translator.GetEntry(NAME_MSG_UNABLE_TO_INITIATE_SIMULATION)
            Dim titleID As String = Translator.GetEntry(NAME_CAP_SIMULATION_ERROR)
            AppEnvironment.ShowMessage(messageID, titleID, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    ''' <summary>
    ''' Returning False keeps the form open when the user declines. Outside Offline and
    ''' OnlineNotInitialized, the user is asked first.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        If m_State = eState.Offline _
            Or m_State = eState.OnlineNotInitialized Then
            'not yet initialized, no need to reset
            FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = SUPPRESS_FRAME_MESSAGES_INACTIVE
            RaiseUpdateDataEvent()
            MyBase.Close()
            Return True
        Else
            'simulation is still running.
            Dim messageID As String = Translator.GetEntry(NAME_MSG_SIMULATION_STILL_RUNNING)
            Dim titleID As String = Translator.GetEntry(NAME_CAP_SIMULATION_STILL_RUNNING)
            If AppEnvironment.ShowMessage(messageID, titleID, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = MsgBoxResult.Yes Then
                ' ResetPort starts an asynchronous reset only from ReadyToSetSimulationValue. From
                ' other states except Instanced and ResetPort it is refused, and the connection is
                ' closed directly. For example, during SetSimulationWriteSimulationValues,
                ' ResetPort returns False and closeConnection runs.
                If Not ResetPort() AndAlso m_State <> eState.Instanced AndAlso m_State <> eState.ResetPort Then
                    ICommunication.closeConnection()
                End If
                FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = SUPPRESS_FRAME_MESSAGES_INACTIVE
                RaiseUpdateDataEvent()
                MyBase.Close()
                Return True
            Else
                Return False
            End If
        End If
    End Function

#End Region

#Region "Base class events"

    ''' <summary>
    ''' Routes completion by the state set when the transaction started: read states go to the read
    ''' handler, reset and control-write states to the control-write handler, and the value write to
    ''' its own handler.
    ''' </summary>
    Private Sub CSimBaseComm_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        Select Case m_State
            Case eState.InitializeReadDeviceFunctionState, eState.SetSimulationValidateDeviceFunction, eState.SetSimulationValidateFunctionResult
                ReadDeviceFunctionState_End(True)
            Case eState.InitializeResetPort, eState.SetSimulationResetPort, eState.SetSimulationWriteControlDeviceFunction, eState.ResetPort
                WriteControlDeviceFunction_End(True)
            Case eState.SetSimulationWriteSimulationValues
                WriteSimulationValues_End(True)
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same routing as the success handler, with the failure flag passed on.
    ''' </summary>
    Private Sub CSimBaseComm_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        Select Case m_State
            Case eState.InitializeReadDeviceFunctionState, eState.SetSimulationValidateDeviceFunction, eState.SetSimulationValidateFunctionResult
                ReadDeviceFunctionState_End(False)
            Case eState.InitializeResetPort, eState.SetSimulationResetPort, eState.SetSimulationWriteControlDeviceFunction, eState.ResetPort
                WriteControlDeviceFunction_End(False)
            Case eState.SetSimulationWriteSimulationValues
                WriteSimulationValues_End(False)
        End Select
    End Sub

    ''' <summary>
    ''' After a data update, a missing communication object forces Offline from any state. A
    ''' restored one moves Offline to OnlineNotInitialized, and other states are left unchanged.
    ''' </summary>
    Private Sub CSimBaseComm_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        If Me.ICommunication Is Nothing Then
            ChangeState(eState.Offline)
        ElseIf m_State = eState.Offline Then
            ChangeState(eState.OnlineNotInitialized)
        End If
    End Sub

#End Region

End Class
