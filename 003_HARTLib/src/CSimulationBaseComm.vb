' Drives a device-variable simulation over the host's communication as a small state machine. On
' construction it either waits for a connection or starts reading unit code, transducer limits,
' classification and properties. Each read or write is started by a _Begin method that sets the
' state and then queues the transaction. The base class's completion events call the matching _End
' method, chosen by the current state. Derived classes start or stop the simulation through
' SetSimulationValue and StopSimulation, follow progress through StateChanged, and fetch the last
' failure once through GetLastError, while Close refuses or asks first while a read is pending or
' a simulation runs.
Option Explicit On
Option Strict On

Imports JALDETO.GUI
Imports IKS.DTM.PrivateFunctions

Friend Class CSimulationBaseComm
    Inherits CJaldetoAuxPrivateGUIComm

#Region "DECLARATIONS"
    ' define the function argument numbers
    Private Const PARAM_SUPPRESS_FRAME_MESSAGES As Integer = 0
    ''' <summary>
    ''' Indices 1 to 9 select entries of FunctionArguments; the same entries are read targets in
    ''' ReadDeviceVariableInfo_Begin and write sources in GetSimulationParams, so changing a number
    ''' changes which host argument is read or written.
    ''' </summary>
    Private Const PARAM_DEVICE_VARIABLE As Integer = 1
    Private Const PARAM_UNIT_CODE As Integer = 2
    Private Const PARAM_UPPER_TRANSDUCER_LIMIT As Integer = 3
    Private Const PARAM_LOWER_TRANSDUCER_LIMIT As Integer = 4
    Private Const PARAM_DEVICE_VARIABLE_CLASSIFICATION As Integer = 5
    Private Const PARAM_DEVICE_VARIABLE_PROPERTIES As Integer = 6
    Private Const PARAM_DEVICE_VARIABLE_CMD_CODE As Integer = 7
    Private Const PARAM_DEVICE_VARIABLE_VALUE As Integer = 8
    Private Const PARAM_DEVICE_VARIABLE_STATUS As Integer = 9

    Private Const NAME_MESSAGE_SIMULATION_STILL_RUNNING As String = "HARTLib.MSG_SimulationStillRunning"
    Private Const NAME_CAPTION_SIMULATION As String = "HARTLib.CAP_Simulation"
#End Region

#Region "Communication codes"
    ''' <summary>
    ''' Resting states are none, InitializationFailed, WaitingForConnection, Ready and
    ''' CommunicationError; ReadDeviceVariableInfo, SetSimulationValue and StopSimulation mark an
    ''' outstanding device transaction whose completion handlers act on them, and Initialization is
    ''' held until MyInitialize changes it.
    ''' </summary>
    Public Enum eState
        ' define the different communication states
        none
        Initialization
        InitializationFailed
        WaitingForConnection
        ReadDeviceVariableInfo
        Ready
        SetSimulationValue
        StopSimulation
        CommunicationError
    End Enum
#End Region

#Region "CLASS VARIABLES"
    ' declaration of class variables
    Private m_State As eState = eState.Initialization
    ''' <summary>
    ''' -1 and 0.0 mark values not yet read; ReadDeviceVariableInfo_End restores these markers after
    ''' a failed read.
    ''' </summary>
    Private m_UnitCode As Integer = -1
    Private m_UnitClass As Integer = -1
    Private m_UpperTransducerLimit As Double = 0.0#
    Private m_LowerTransducerLimit As Double = 0.0#
    Private m_SimulationActive As Boolean = False ' Flag for active simulation
    Private m_Communication As IKS.DTM.PrivateFunctions.ICommunication = Nothing
    ''' <summary>
    ''' True only after openConnection returned True in SetSimulation_Begin; cleared after a
    ''' successful stop so the next start reopens it, and Close uses it to decide whether to give
    ''' the connection back.
    ''' </summary>
    Dim m_ConnectionState As Boolean = False

    ''' <summary>
    ''' Last failure stored by the error handler and consumed by GetLastError; -1 and empty strings
    ''' mean nothing is pending.
    ''' </summary>
    Private m_CommState As eState = eState.none
    Private m_CommItem As String = String.Empty
    Private m_ResponseCode As Int32 = -1
    Private m_ResponseCodeText As String = String.Empty
#End Region

    Public Sub New()
        MyBase.New()

        ' Das ist für den Windows Form Designer erforderlich.
        InitializeComponent()
    End Sub

#Region "constructor"
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env)

        ' this call is required by the Windows Form Designer
        InitializeComponent()

        ' start the DTM always active. This means no close of the user interface
        a_args(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 1
        MyInitialize()
    End Sub
#End Region

#Region "GUI INITIALIZATION"
    Private Sub MyInitialize()
        ' do private initialization
        ShowErrorDlg = False

        ' Is communication available
        If (AppEnvironment.Communication Is Nothing) Then
            ' Without a host communication interface nothing can be read; the update handler
            ' starts the read once one appears.
            m_Communication = Nothing
            ChangeState(eState.WaitingForConnection)

            ' Else: communication is available
        Else
            ' Hold ICommunication interface within the DTM
            m_Communication = AppEnvironment.Communication

            ' Start reading cg code and unit code
            ReadDeviceVariableInfo_Begin()
        End If
    End Sub
#End Region

#Region "INITIALIZATION: read device variable info"
    ''' <summary>
    ''' Reads the device variable selected by argument 1 and asks for unit code, both limits,
    ''' classification and properties into arguments 2 to 6; the result arrives through the
    ''' completion handlers, which call ReadDeviceVariableInfo_End while the state is still
    ''' ReadDeviceVariableInfo.
    ''' </summary>
    Private Sub ReadDeviceVariableInfo_Begin()
        Dim FctArgs(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim ValueArgs(4) As IKS.DTM.PrivateFunctions.IFunctionArgument

        FctArgs(0) = FunctionArguments(PARAM_DEVICE_VARIABLE)

        ValueArgs(0) = Me.FunctionArguments(PARAM_UNIT_CODE)
        ValueArgs(1) = Me.FunctionArguments(3)
        ValueArgs(2) = Me.FunctionArguments(4)
        ValueArgs(3) = Me.FunctionArguments(5)
        ValueArgs(4) = Me.FunctionArguments(6)

        ' The state must be set before the read is queued, because the completion handlers pick
        ' the end routine from m_State.
        ChangeState(eState.ReadDeviceVariableInfo)

        ReadFromDevice(FctArgs, ValueArgs)
    End Sub

    ''' <summary>
    ''' Fields take the read values only on success; on failure the not-read markers are restored so
    ''' no value from an earlier read survives.
    ''' </summary>
    Private Sub ReadDeviceVariableInfo_End(ByVal a_Success As Boolean)
        If (a_Success) Then
            ' Save successful values
            m_UnitCode = FunctionArguments(PARAM_UNIT_CODE).IntValue
            m_UnitClass = FunctionArguments(PARAM_DEVICE_VARIABLE_CLASSIFICATION).IntValue
            m_UpperTransducerLimit = FunctionArguments(PARAM_UPPER_TRANSDUCER_LIMIT).DoubleValue
            m_LowerTransducerLimit = FunctionArguments(PARAM_LOWER_TRANSDUCER_LIMIT).DoubleValue

            ' Bit 0x80 of the properties flags an active simulation: properties 0x81 gives 0x81
            ' And 0x80 = 0x80, so active; 0x01 gives 0, so inactive.
            If (FunctionArguments(PARAM_DEVICE_VARIABLE_PROPERTIES).IntValue And &H80) = &H80 Then
                m_SimulationActive = True
            Else
                m_SimulationActive = False
            End If

            ChangeState(eState.Ready)

        Else
            ' cancel reading of cg code and unit code
            m_UnitCode = -1
            m_UnitClass = -1
            m_UpperTransducerLimit = 0.0#
            m_LowerTransducerLimit = 0.0#

            m_SimulationActive = False
            ChangeState(eState.InitializationFailed)
        End If
    End Sub
#End Region

#Region "STATE change"
    ''' <summary>
    ''' Every state change passes through here so listeners such as the GUI refresh on each step;
    ''' the event fires even when the new state equals the old one.
    ''' </summary>
    Private Sub ChangeState(ByVal a_NewState As eState)
        m_State = a_NewState
        RaiseEvent StateChanged(Me, m_State)
    End Sub
#End Region

    ''' <summary>
    ''' Builds the five-argument simulation write: argument 7 becomes 1 to enable or 0 to disable,
    ''' the unit code from the last successful read is sent back, and the status is fixed at 0x80; a
    ''' stop therefore sends value 0.0 with code 0 but still status 0x80.
    ''' </summary>
    Private Function GetSimulationParams(ByVal a_SimulationValue As Double, _
                                         ByVal a_SimulationEnabled As Boolean) As IKS.DTM.PrivateFunctions.IFunctionArgument()

        Dim FctArgs(4) As IKS.DTM.PrivateFunctions.IFunctionArgument

        FctArgs(0) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE)
        FctArgs(1) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_CMD_CODE)
        FctArgs(2) = Me.FunctionArguments(PARAM_UNIT_CODE)
        FctArgs(3) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_VALUE)
        FctArgs(4) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_STATUS)

        ' Prepare the function arguments for empty input or output fields
        If (a_SimulationEnabled = True) Then
            FctArgs(1).IntValue = 1
        Else
            FctArgs(1).IntValue = 0
        End If

        FctArgs(2).IntValue = m_UnitCode
        FctArgs(3).DoubleValue = a_SimulationValue
        ' Set status 0x80 which indicates simulated operations
        FctArgs(4).IntValue = &H80

        Return FctArgs
    End Function

    Private Sub SetSimulation_Begin(ByVal a_Value As Double)

        Dim FctArgs() As IKS.DTM.PrivateFunctions.IFunctionArgument

        ' Prepare the function arguments 
        FctArgs = GetSimulationParams(a_Value, True)

        ' The connection is opened once per simulation run; later value changes reuse it while
        ' m_ConnectionState stays True.
        If m_ConnectionState = False Then
            ' Open the communication connection with RetryDialog 
            m_ConnectionState = ICommunication.openConnection(0)
        End If


        ChangeState(eState.SetSimulationValue)
        ' Write the simulation command to the device
        WriteToDevice(FctArgs)
    End Sub

    ''' <summary>
    ''' Failure leaves m_SimulationActive as it was, so a simulation that was already running is
    ''' still reported as running.
    ''' </summary>
    Private Sub SetSimulation_End(ByVal a_Success As Boolean)
        If (a_Success) Then
            m_SimulationActive = True
            ChangeState(eState.Ready)
        Else
            ChangeState(eState.CommunicationError)
        End If
    End Sub

    ''' <summary>
    ''' A stop opens no connection itself and sends through whatever connection is current.
    ''' </summary>
    Private Sub StopSimulation_Begin()

        Dim FctArgs() As IKS.DTM.PrivateFunctions.IFunctionArgument

        ' Prepare the function arguments 
        FctArgs = GetSimulationParams(0.0#, False)

        ChangeState(eState.StopSimulation)
        ' Write the simulation command to the device
        WriteToDevice(FctArgs)
    End Sub

    ''' <summary>
    ''' Only a successful stop gives the connection back and clears m_ConnectionState; after a
    ''' failed stop the connection stays open and the simulation still counts as active.
    ''' </summary>
    Private Sub StopSimulation_End(ByVal a_Success As Boolean)
        If (a_Success) Then
            m_SimulationActive = False
            ICommunication.closeConnection()
            m_ConnectionState = False
            ChangeState(eState.Ready)
        Else
            ChangeState(eState.CommunicationError)
        End If
    End Sub

#Region "IHART"
    ''' <summary>
    ''' Returns False when no item, response code or text is stored; m_CommState alone is not
    ''' checked. Otherwise it hands out the values and clears them, so each failure is reported once
    ''' and an immediate second call returns False.
    ''' </summary>
    Protected Function GetLastError(ByRef a_CommState As eState, ByRef a_CommItem As String, _
                            ByRef a_ResponseCode As Int32, ByRef a_ResponseCodeText As String) As Boolean
        ' no error was reported yet
        If m_CommItem = String.Empty And m_ResponseCode = -1 And m_ResponseCodeText = String.Empty Then
            Return False
        End If

        ' return the error
        a_CommState = m_CommState
        a_CommItem = m_CommItem
        a_ResponseCode = m_ResponseCode
        a_ResponseCodeText = m_ResponseCodeText

        ' cleanup for the next error
        m_CommState = eState.none
        m_CommItem = String.Empty
        m_ResponseCode = -1
        m_ResponseCodeText = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Accepted only from Ready or CommunicationError, so no second transaction starts while one is
    ''' pending; True means the write was queued, not that it succeeded, which StateChanged reports
    ''' later.
    ''' </summary>
    Protected Function SetSimulationValue(ByVal a_Value As Double) As Boolean
        If m_State = eState.Ready Or m_State = eState.CommunicationError Then
            SetSimulation_Begin(a_Value)
            Return True
        End If
        Return False
    End Function

    Protected Function StopSimulation() As Boolean
        If m_State = eState.Ready Or m_State = eState.CommunicationError Then
            StopSimulation_Begin()
            Return True
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Returning False keeps the panel open. Without an active simulation it refuses while the
    ''' initial read may still be pending; otherwise it gives back an open connection, clears the
    ''' suppress flag set in the constructor, pushes the data and closes. With an active simulation
    ''' the user must confirm, and No is the default button.
    ''' </summary>
    Public Overrides Function Close() As Boolean

        If (m_SimulationActive = False) Then
            If m_State = eState.Initialization Or m_State = eState.ReadDeviceVariableInfo Then
                Return False
            End If

            If m_ConnectionState Then
                ICommunication.closeConnection()
            End If

            FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0
            RaiseUpdateDataEvent()

            ' call parent class
            Return MyBase.Close()
        Else
            If AppEnvironment.ShowMessage(Translator.GetEntry(NAME_MESSAGE_SIMULATION_STILL_RUNNING), Translator.GetEntry(NAME_CAPTION_SIMULATION), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                ' cancel any active simulation; a started stop gives back the connection once it
                ' has finished. A pending value write refuses the stop, so the panel stays open.
                If Not StopSimulation() Then
                    If m_State = eState.SetSimulationValue Then
                        Return False
                    End If
                    ' give MIDETRA communicate back the connection!
                    If m_ConnectionState And m_State <> eState.StopSimulation Then
                        ICommunication.closeConnection()
                    End If
                End If
                FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0

                RaiseUpdateDataEvent()

                ' call parent class
                Return MyBase.Close()
            Else
                Return False
            End If
        End If
    End Function

#Region "EVENT section"
    ' declare the events
    Protected Event StateChanged(ByVal a_sender As Object, ByVal a_NewState As eState)
#End Region

#Region "INTERNAL properties"
    ''' <summary>
    ''' These return the values from the last successful read, or -1 and 0.0 before one or after a
    ''' failed read.
    ''' </summary>
    Friend ReadOnly Property UnitCode() As Integer
        Get
            Return Me.m_UnitCode
        End Get
    End Property

    Friend ReadOnly Property UnitClass() As Integer
        Get
            Return Me.m_UnitClass
        End Get
    End Property

    Friend ReadOnly Property UpperTransducerLimit() As Double
        Get
            Return Me.m_UpperTransducerLimit
        End Get
    End Property

    Friend ReadOnly Property LowerTransducerLimit() As Double
        Get
            Return Me.m_LowerTransducerLimit
        End Get
    End Property

    Friend ReadOnly Property SimulationActive() As Boolean
        Get
            Return Me.m_SimulationActive
        End Get
    End Property

    Friend ReadOnly Property SimulationState() As eState
        Get
            Return Me.m_State
        End Get
    End Property
#End Region

#Region "HANDLE the parent events"
    ''' <summary>
    ''' Starts the device read only when a communication interface first becomes available; whenever
    ''' the host has none it drops to WaitingForConnection and clears m_Communication, so the read
    ''' repeats when one returns.
    ''' </summary>
    Private Sub CSimulationBase_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        ' Is communication available
        If (AppEnvironment.Communication Is Nothing) Then
            m_Communication = Nothing
            ChangeState(eState.WaitingForConnection)

            ' Else: communication is available
        Else
            If m_Communication Is Nothing Then
                ' Hold ICommunication interface within the DTM
                m_Communication = AppEnvironment.Communication

                ' Start reading cg code and unit code
                ReadDeviceVariableInfo_Begin()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completion is routed by the state set in the _Begin methods; in any other state the event is
    ''' ignored.
    ''' </summary>
    Private Sub CSimulationBase_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        ' communication to the devoce ends successful
        ' select the end routine of the current state

        Select Case m_State
            Case eState.ReadDeviceVariableInfo
                ReadDeviceVariableInfo_End(True)
            Case eState.SetSimulationValue
                SetSimulation_End(True)
            Case eState.StopSimulation
                StopSimulation_End(True)
        End Select
    End Sub

    ''' <summary>
    ''' The error is stored before the end routine runs, so the StateChanged raised there can
    ''' already fetch it through GetLastError.
    ''' </summary>
    Private Sub CSimulationBase_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        ' communication to the device fails
        ' save the error information

        m_CommState = m_State
        m_CommItem = a_args.Item
        ' Only the first response code is kept; with an empty array the stored code stays as it
        ' was.
        If a_args.ResponseCode.Length > 0 Then
            m_ResponseCode = a_args.ResponseCode(0)
        End If
        m_ResponseCodeText = a_args.ResponseCodeText

        ' select the end routine of the current state
        Select Case m_State
            Case eState.ReadDeviceVariableInfo
                ReadDeviceVariableInfo_End(False)
            Case eState.SetSimulationValue
                SetSimulation_End(False)
            Case eState.StopSimulation
                StopSimulation_End(False)
        End Select
    End Sub
#End Region

End Class
