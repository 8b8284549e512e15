''' <summary>
''' Drives one trend read as a chain of three asynchronous group reads. The first reads the
''' configuration and the four status bytes. The second reads the extended status bytes those status
''' bytes flag. The third reads the measured values. Each stage starts from the read event handler
''' once all items of the previous stage have arrived, and only the last stage raises TrendDataRead.
''' The PARAM_ constants are positions in the argument list passed to the constructor, so that list
''' must hold at least 72 entries in this order.
''' </summary>
Public Class CCommunicator
    #Region "enum PARAMETER LIST"
    ' ****************************************************************************************************************************
    '   enum PARAMETER LIST
    ' ****************************************************************************************************************************

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_FLUID_TYPE As Integer = 0

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_MEDIUM_TYPE As Integer = 1

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_FLOW_TOT_MEAS As Integer = 2

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_ENERGY_TOT_MEAS As Integer = 3

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_METER_TYPE As Integer = 4

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_VOLUME_FLOW_VALUE As Integer = 5

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_VOLUME_FLOW_UNIT_CODE As Integer = 6

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_NORM_VOLUME_FLOW_VALUE As Integer = 7

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_NORM_VOLUME_FLOW_UNIT_CODE As Integer = 8

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_MASS_FLOW_VALUE As Integer = 9

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_MASS_FLOW_UNIT_CODE As Integer = 10

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_GROSS_POWER_VALUE As Integer = 11

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_GROSS_POWER_UNIT_CODE As Integer = 12

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_NET_POWER_VALUE As Integer = 13

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_NET_POWER_UNIT_CODE As Integer = 14

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_FAD_VALUE As Integer = 15

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_FAD_UNIT_CODE As Integer = 16

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DENSITY_VALUE As Integer = 17

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DENSITY_UNIT_CODE As Integer = 18

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_PRESSURE_VALUE As Integer = 19

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_PRESSURE_UNIT_CODE As Integer = 20

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_VORTEX_FREQUENCY_VALUE As Integer = 21

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_VORTEX_FREQUENCY_UNIT_CODE As Integer = 22

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_VELOCITY_VALUE As Integer = 23

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_VELOCITY_UNIT_CODE As Integer = 24

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_REYNOLDS_NO_VALUE As Integer = 25

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_REYNOLDS_NO_UNIT_CODE As Integer = 26

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_SPECIFIC_ENTHALPY_VALUE As Integer = 27

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_SPECIFIC_ENTHALPY_UNIT_CODE As Integer = 28

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_SPECIFIC_HEAT_CAPACITY_VALUE As Integer = 29

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_SPECIFIC_HEAT_CAPACITY_UNIT_CODE As Integer = 30

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_TEMP_1_VALUE As Integer = 31

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_TEMP_1_UNIT_CODE As Integer = 32

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_TEMP_2_VALUE As Integer = 33

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_TEMP_2_UNIT_CODE As Integer = 34

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_SPECIFIC_STATUS_BYTE_0 As Integer = 35

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_SPECIFIC_STATUS_BYTE_1 As Integer = 36

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_SPECIFIC_STATUS_BYTE_2 As Integer = 37

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_SPECIFIC_STATUS_BYTE_3 As Integer = 38

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_NE107_MAPPING As Integer = 39

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_0 As Integer = 40

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_1 As Integer = 41

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_2 As Integer = 42

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_3 As Integer = 43

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_4 As Integer = 44

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_5 As Integer = 45

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_6 As Integer = 46

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_7 As Integer = 47

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_8 As Integer = 48

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_9 As Integer = 49

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_10 As Integer = 50

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_11 As Integer = 51

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_12 As Integer = 52

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_13 As Integer = 53

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_14 As Integer = 54

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_15 As Integer = 55

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_16 As Integer = 56

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_17 As Integer = 57

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_18 As Integer = 58

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_19 As Integer = 59

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_20 As Integer = 60

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_21 As Integer = 61

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_22 As Integer = 62

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_23 As Integer = 63

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_24 As Integer = 64

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_25 As Integer = 65

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_26 As Integer = 66

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_27 As Integer = 67

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_28 As Integer = 68

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_29 As Integer = 69

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_30 As Integer = 70

    ''' <summary>
    ''' Index to Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_31 As Integer = 71

#End Region

    #Region "Variable Declaration"
    ''' <summary>
    ''' The DTM communication object
    ''' </summary>
    Private WithEvents m_Communication As IKS.DTM.PrivateFunctions.ICommunication

    ''' <summary>
    ''' The paramters of the function
    ''' </summary>
    ''' <remarks>The parameters are defined in InitParameterList()</remarks>
    Private m_args() As IKS.DTM.PrivateFunctions.IFunctionArgument

    ''' <summary>
    ''' Holds the config data of the device
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ConfigData As CConfigData = Nothing

    ''' <summary>
    ''' The current state the communicator is in
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CurrentState As CommState = CommState.WaitingForAction

    ''' <summary>
    ''' holds a list of all read requests and answers for config data
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TransactionManagerConfigData As New CTransactionManager

    ''' <summary>
    ''' holds a list of all read requests and answers for measurement data
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TransactionManagerMeasurementData As New CTransactionManager

    ''' <summary>
    ''' holds a list of all read requests and answers for NE107 specific data
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TransactionManagerNE107Information As New CTransactionManager

    ''' <summary>
    ''' True while the device connection is open
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CommConOpen As Boolean = False

    ''' <summary>
    ''' Set to True when a Communication error occured and blocks further
    ''' incoming error events
    ''' </summary>
    ''' <remarks></remarks>
    Private m_HasError As Boolean = False

    ''' <summary>
    ''' Holds the NE107 status data
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CMD_48_Bytes_0_to_3() As Byte

    ''' <summary>
    ''' Holds the error data.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ErrorData As CErrorData
#End Region

#Region "CommState Enum"
    ''' <summary>
    ''' The possible states the Communicator can have
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum CommState
        ''' <summary>
        ''' No communication in progress, communcator is ready
        ''' </summary>
        ''' <remarks></remarks>
        WaitingForAction

        ''' <summary>
        ''' Reading Config dats and device status
        ''' </summary>
        ''' <remarks></remarks>
        ReadConfigDataAndStatus

        ''' <summary>
        ''' Reading NE107 specific data
        ''' </summary>
        ''' <remarks></remarks>
        ReadExtendedDeviceStatus

        ''' <summary>
        ''' Reading measurement values
        ''' </summary>
        ''' <remarks></remarks>
        ReadMeasurementValues
    End Enum
#End Region

#Region "Events"
    ''' <summary>
    ''' Event is raised when scope data has been read as aresult
    ''' to a read from trend data.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="a_TrendData">The trend data read from the device</param>
    ''' <remarks></remarks>
    Public Event TrendDataRead(ByVal sender As Object, ByVal a_TrendData As CTrendData)

    ''' <summary>
    ''' Is raised when a Communication error has occured
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="a_ErrorMsg">Contains some text which helps to identify the cause
    ''' of the error</param>
    ''' <remarks></remarks>
    Public Event CommunicationError(ByVal sender As Object, ByVal a_ErrorMsg As String)
    #End Region

#Region "Constructor"
    ''' <summary>
    ''' Inits the Communicator object
    ''' </summary>
    ''' <param name="a_Communication">The Communication object to use for communication</param>
    ''' <param name="a_args">Parameterlist of the function that created this object</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_Communication As IKS.DTM.PrivateFunctions.ICommunication, ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        ' Assigning the WithEvents field hooks the ErrorAsyncEvent and ReadAsyncEvent handlers
        ' below to this object; no connection is opened here.
        Me.m_Communication = a_Communication
        ' The array is kept by reference, and read values are written back into its entries'
        ' Value, so the caller sees them after each stage.
        Me.m_args = a_args

    End Sub
#End Region

#Region "Read Trend Data"
    ''' <summary>
    ''' Call this function to read the trend data from the sensor.
    ''' </summary>
    ''' <returns>True if the reading of the data started successfully. False otherwise.
    ''' The function will return False while a previous transaction is in progress.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function ReadTrendData() As Boolean
        'check current state, serialize reading of data!
        If Not m_CurrentState = CommState.WaitingForAction Then
            'Only read one block at a time
            Return False
        Else
            ' The connection is opened only on the first call and then stays open between trend
            ' reads; only CancelCommunication closes it and clears the flag.
            If Not Me.m_CommConOpen Then
                Me.m_Communication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.Write)
                Me.m_CommConOpen = True
            End If
            ' Starts the first stage and returns at once; the result arrives later through
            ' TrendDataRead or CommunicationError.
            ReadConfigData()
            Return True
        End If
    End Function

    ''' <summary>
    ''' The configuration data: Fluid and medium type, Volume and Mass
    ''' flow measurement parameter, IO configuration
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadConfigData()
        ' Without a communication object nothing is requested and the state stays as it was.
        If Not m_Communication Is Nothing Then
            Me.m_TransactionManagerConfigData.Clear()

            ' Nine items: the five configuration parameters followed by status bytes 0 to 3, which
            ' decide which extended status bytes the next stage reads.
            Dim readTrendDataItemArr() As String = {m_args(PARAM_FLUID_TYPE).CommunicationItem, m_args(PARAM_MEDIUM_TYPE).CommunicationItem, m_args(PARAM_FLOW_TOT_MEAS).CommunicationItem, _
                m_args(PARAM_ENERGY_TOT_MEAS).CommunicationItem, m_args(PARAM_METER_TYPE).CommunicationItem, _
                m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_0).CommunicationItem, m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_1).CommunicationItem, m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_2).CommunicationItem, m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_3).CommunicationItem}
            ' The state is set before the request goes out so that replies arriving at once are
            ' handled as part of this stage.
            Me.m_CurrentState = CommState.ReadConfigDataAndStatus

            ' Registered before the request is sent, because the read handler only records values
            ' for items a manager already contains.
            Me.m_TransactionManagerConfigData.AddTransactions(readTrendDataItemArr, CTransactionManager.TransactionType.Read)
            Me.m_Communication.readAsyncGroup(readTrendDataItemArr)
        End If
    End Sub

    ''' <summary>
    ''' Reads the NE107 value dependent on the status byte with the status of the sensor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadExtendedDeviceStatus()
        If Not m_Communication Is Nothing Then
            Me.m_TransactionManagerNE107Information.Clear()

            ' The NE107 mapping item is always read, so this list is never empty even when no
            ' status bit is set.
            Dim readTrendDataItemArr() As String = {m_args(PARAM_NE107_MAPPING).CommunicationItem}

            ' BitArray numbers the bits from the least significant bit of byte 0 upward, giving 32
            ' bits for the four bytes. Bit i selects extended status byte i at argument index 40 +
            ' i. For example, bit 1 of status byte 1 is bit 9 and reads argument 49. This needs
            ' m_CMD_48_Bytes_0_to_3 to have been filled by the configuration stage.
            Dim bitArr As New BitArray(m_CMD_48_Bytes_0_to_3)

            ' PARAM_TEMP_1_VALUE is 31, so the loop covers bits 0 to 31, one per extended status
            ' byte; the reply handler unpacks with the same bound.
            For i As Integer = 0 To PARAM_TEMP_1_VALUE
                If bitArr.Get(i) Then
                    ' ReDim Preserve to the current Length grows the array by exactly one element,
                    ' which the next line fills.
                    ReDim Preserve readTrendDataItemArr(readTrendDataItemArr.Length)
                    readTrendDataItemArr(readTrendDataItemArr.Length - 1) = m_args(PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_0 + i).CommunicationItem
                End If
            Next

            Me.m_CurrentState = CommState.ReadExtendedDeviceStatus

            Me.m_TransactionManagerNE107Information.AddTransactions(readTrendDataItemArr, CTransactionManager.TransactionType.Read)
            Me.m_Communication.readAsyncGroup(readTrendDataItemArr)
        End If
    End Sub

    ''' <summary>
    ''' Reads the measurement values from the sensor 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadMeasurementValues()
        If Not m_Communication Is Nothing Then
            Me.m_TransactionManagerMeasurementData.Clear()

            Dim readTrendDataItemArr() As String = {}
            ' Indices 5 to 34 cover every value and unit code pair, 30 items in total; a measured
            ' value outside this range is never requested.
            For i As Integer = PARAM_VOLUME_FLOW_VALUE To PARAM_TEMP_2_UNIT_CODE
                ReDim Preserve readTrendDataItemArr(readTrendDataItemArr.Length)
                readTrendDataItemArr(readTrendDataItemArr.Length - 1) = m_args(i).CommunicationItem
            Next

            Me.m_CurrentState = CommState.ReadMeasurementValues

            Me.m_TransactionManagerMeasurementData.AddTransactions(readTrendDataItemArr, CTransactionManager.TransactionType.Read)
            Me.m_Communication.readAsyncGroup(readTrendDataItemArr)
        End If
    End Sub

    ''' <summary>
    ''' Cancels any current communication, should be called whner aborting the function
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelCommunication()
        ' The state goes back first, so a read event that still arrives during teardown matches no
        ' stage in the read handler and starts nothing.
        Me.m_CurrentState = CommState.WaitingForAction
        Me.m_Communication.abortAllAsync()
        Me.m_TransactionManagerConfigData.Clear()
        Me.m_TransactionManagerMeasurementData.Clear()
        Me.m_TransactionManagerNE107Information.Clear()
        ' Closing here makes the next ReadTrendData open the connection again, since m_CommConOpen
        ' is cleared with it.
        Me.m_Communication.closeConnection()
        Me.m_CommConOpen = False
        ' Clearing the flag lets the next failure be reported. The error handler calls this
        ' method, so there the flag is cleared again right after it was set.
        Me.m_HasError = False
    End Sub
#End Region

#Region "Comm Events"
    ''' <summary>
    ''' ErrorEvent handler. We set the m_HasError variable to prevent several events to be
    ''' consumed. At the time another Error event occurs, the variable already is set and 
    ''' event is ignored. 
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <remarks></remarks>
    Private Sub m_Communication_ErrorAsyncEvent(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles m_Communication.ErrorAsyncEvent
        ' Only the first error event is acted on; others arriving while it is handled, including
        ' during the 500 ms wait, are dropped.
        If Not m_HasError Then
            m_HasError = True
            ' Blocks the thread that delivered the event for half a second before the connection
            ' is aborted and closed.
            System.Threading.Thread.Sleep(500)
            ' Every read stage cancels the read and raises CommunicationError. In any other
            ' state the event only sets m_HasError, which stays True until CancelCommunication
            ' runs.
            Select Case Me.m_CurrentState
                Case CommState.ReadConfigDataAndStatus
                    CancelCommunication()
                    Me.m_CurrentState = CommState.WaitingForAction

                    ' The message text is the same for all stages, so a handler cannot tell from
                    ' it which stage failed.
                    RaiseEvent CommunicationError(Me, "ErrorAsyncEvent")
                Case CommState.ReadMeasurementValues, CommState.ReadExtendedDeviceStatus
                    CancelCommunication()
                    Me.m_CurrentState = CommState.WaitingForAction

                    RaiseEvent CommunicationError(Me, "ErrorAsyncEvent")
                Case Else
                    ' do nothing
            End Select
        End If
    End Sub

    ''' <summary>
    ''' ReadEvent handler for Comm.ReadAsync
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <remarks></remarks>
    Private Sub m_Communication_ReadAsyncEvent(ByVal a_args As IKS.DTM.PrivateFunctions.IReadItemEventArgs) Handles m_Communication.ReadAsyncEvent
        ' A reply is recorded in every manager that lists the item, not only in the one for the
        ' current stage; items listed nowhere are ignored.
        If Me.m_TransactionManagerConfigData.ContainsRead(a_args.Item) Then
            Me.m_TransactionManagerConfigData.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If
        If Me.m_TransactionManagerMeasurementData.ContainsRead(a_args.Item) Then
            Me.m_TransactionManagerMeasurementData.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If
        If Me.m_TransactionManagerNE107Information.ContainsRead(a_args.Item) Then
            Me.m_TransactionManagerNE107Information.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If

        ' Each stage checks only its own manager. The next stage starts on the event that delivers
        ' the last missing item, and it changes the state so this branch is not entered again.
        Select Case Me.m_CurrentState
            Case CommState.ReadConfigDataAndStatus
                If Me.m_TransactionManagerConfigData.AreReadItemsAllUpdated() Then
                    ' Copies the read values back into the matching arguments, so the conversions
                    ' below read them through Value and IntValue.
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If Me.m_TransactionManagerConfigData.ContainsRead(m_args(i).CommunicationItem) Then
                            Me.m_args(i).Value = Me.m_TransactionManagerConfigData.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    Dim FluidType As CConfigData.eFluidType
                    Dim MediumType As CConfigData.eMediumType
                    Dim FlowTotMeasurement As CConfigData.eFlowTotMeasurement
                    Dim EnergyTotMeasurement As CConfigData.eEnergyTotMeasurement
                    Dim MeterType As CConfigData.eMeterType

                    FluidType = CType(Me.m_args(PARAM_FLUID_TYPE).Value, CConfigData.eFluidType)
                    MediumType = CType(Me.m_args(PARAM_MEDIUM_TYPE).Value, CConfigData.eMediumType)
                    FlowTotMeasurement = CType(Me.m_args(PARAM_FLOW_TOT_MEAS).Value, CConfigData.eFlowTotMeasurement)
                    EnergyTotMeasurement = CType(Me.m_args(PARAM_ENERGY_TOT_MEAS).Value, CConfigData.eEnergyTotMeasurement)
                    MeterType = CType(Me.m_args(PARAM_METER_TYPE).Value, CConfigData.eMeterType)

                    Dim DeviceSpecificStatusByte0 As Integer = Me.m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_0).IntValue
                    Dim DeviceSpecificStatusByte1 As Integer = Me.m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_1).IntValue
                    Dim DeviceSpecificStatusByte2 As Integer = Me.m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_2).IntValue
                    Dim DeviceSpecificStatusByte3 As Integer = Me.m_args(PARAM_DEVICE_SPECIFIC_STATUS_BYTE_3).IntValue

                    ' CByte throws OverflowException for a value outside 0 to 255, which would
                    ' leave this handler before the next stage is started.
                    Me.m_CMD_48_Bytes_0_to_3 = New Byte() {CByte(DeviceSpecificStatusByte0), CByte(DeviceSpecificStatusByte1), CByte(DeviceSpecificStatusByte2), CByte(DeviceSpecificStatusByte3)}
                    ' Store the Config Data
                    m_ConfigData = New CConfigData(FluidType, MediumType, FlowTotMeasurement, EnergyTotMeasurement, MeterType)

                    ' The status bytes must be stored before this call, because stage two builds
                    ' its item list from them.
                    ReadExtendedDeviceStatus()
                End If
            Case CommState.ReadExtendedDeviceStatus
                If Me.m_TransactionManagerNE107Information.AreReadItemsAllUpdated() Then
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If Me.m_TransactionManagerNE107Information.ContainsRead(m_args(i).CommunicationItem) Then
                            Me.m_args(i).Value = Me.m_TransactionManagerNE107Information.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    ' A new CErrorData per cycle, so detailed status never carries over from an
                    ' earlier read.
                    Me.m_ErrorData = New CErrorData

                    Dim bitArr As New BitArray(m_CMD_48_Bytes_0_to_3)
                    ' Adds exactly 32 entries in bit order, with 0 for bytes that were not read,
                    ' so entry i always belongs to extended status byte i. For example, with only
                    ' bit 3 set, entries 0 to 2 and 4 to 31 are 0 and entry 3 holds argument 43.
                    For i As Integer = 0 To PARAM_TEMP_1_VALUE
                        If bitArr.Get(i) Then
                            Me.m_ErrorData.addDetailedStatus(Me.m_args(PARAM_DEVICE_EXTENDED_SPECIFIC_STATUS_BYTE_0 + i).IntValue)
                        Else
                            Me.m_ErrorData.addDetailedStatus(0)
                        End If
                    Next

                    ' m_ErrorData must be complete here, because the last stage hands it to
                    ' CTrendData as it is.
                    ReadMeasurementValues()

                End If
            Case CommState.ReadMeasurementValues
                If Me.m_TransactionManagerMeasurementData.AreReadItemsAllUpdated() Then
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If Me.m_TransactionManagerMeasurementData.ContainsRead(m_args(i).CommunicationItem) Then
                            Me.m_args(i).Value = Me.m_TransactionManagerMeasurementData.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    ' The assignments follow no index order. A new measured value needs its own
                    ' constant, an index inside 5 to 34 so that it gets read, and its own line
                    ' here.
                    Dim MeasurementValues As New CMeasurementValues
                    MeasurementValues.VolumeFlowValue = Me.m_args(PARAM_VOLUME_FLOW_VALUE).DoubleValue
                    MeasurementValues.VolumeFlowUnitCode = Me.m_args(PARAM_VOLUME_FLOW_UNIT_CODE).Value
                    MeasurementValues.NormVolumeFlowValue = Me.m_args(PARAM_NORM_VOLUME_FLOW_VALUE).DoubleValue
                    MeasurementValues.NormVolumeFlowUnitCode = Me.m_args(PARAM_NORM_VOLUME_FLOW_UNIT_CODE).Value
                    MeasurementValues.MassFlowValue = Me.m_args(PARAM_MASS_FLOW_VALUE).DoubleValue
                    MeasurementValues.MassFlowUnitCode = Me.m_args(PARAM_MASS_FLOW_UNIT_CODE).Value
                    MeasurementValues.GrossPowerValue = Me.m_args(PARAM_GROSS_POWER_VALUE).DoubleValue
                    MeasurementValues.GrossPowerUnitCode = Me.m_args(PARAM_GROSS_POWER_UNIT_CODE).Value
                    MeasurementValues.NetPowerValue = Me.m_args(PARAM_NET_POWER_VALUE).DoubleValue
                    MeasurementValues.NetPowerUnitCode = Me.m_args(PARAM_NET_POWER_UNIT_CODE).Value
                    MeasurementValues.FADValue = Me.m_args(PARAM_FAD_VALUE).DoubleValue
                    MeasurementValues.FADUnitCode = Me.m_args(PARAM_FAD_UNIT_CODE).Value
                    MeasurementValues.DensityValue = Me.m_args(PARAM_DENSITY_VALUE).DoubleValue
                    MeasurementValues.DensityUnitCode = Me.m_args(PARAM_DENSITY_UNIT_CODE).Value
                    MeasurementValues.Temp1Value = Me.m_args(PARAM_TEMP_1_VALUE).DoubleValue
                    MeasurementValues.Temp1UnitCode = Me.m_args(PARAM_TEMP_1_UNIT_CODE).Value
                    MeasurementValues.Temp2Value = Me.m_args(PARAM_TEMP_2_VALUE).DoubleValue
                    MeasurementValues.Temp2UnitCode = Me.m_args(PARAM_TEMP_2_UNIT_CODE).Value
                    MeasurementValues.PressureValue = Me.m_args(PARAM_PRESSURE_VALUE).DoubleValue
                    MeasurementValues.PressureUnitCode = Me.m_args(PARAM_PRESSURE_UNIT_CODE).Value
                    MeasurementValues.VortexFreqValue = Me.m_args(PARAM_VORTEX_FREQUENCY_VALUE).DoubleValue
                    MeasurementValues.VortexFreqUnitCode = Me.m_args(PARAM_VORTEX_FREQUENCY_UNIT_CODE).Value
                    MeasurementValues.VelocityValue = Me.m_args(PARAM_VELOCITY_VALUE).DoubleValue
                    MeasurementValues.VelocityUnitCode = Me.m_args(PARAM_VELOCITY_UNIT_CODE).Value
                    MeasurementValues.SpecificEnthalpyValue = Me.m_args(PARAM_SPECIFIC_ENTHALPY_VALUE).DoubleValue
                    MeasurementValues.SpecificEnthalpyUnitCode = Me.m_args(PARAM_SPECIFIC_ENTHALPY_UNIT_CODE).Value
                    MeasurementValues.SpecificHeatCapacityValue = Me.m_args(PARAM_SPECIFIC_HEAT_CAPACITY_VALUE).DoubleValue
                    MeasurementValues.SpecificHeatCapacityUnitCode = Me.m_args(PARAM_SPECIFIC_HEAT_CAPACITY_UNIT_CODE).Value
                    MeasurementValues.ReynoldsNoValue = Me.m_args(PARAM_REYNOLDS_NO_VALUE).DoubleValue
                    MeasurementValues.ReynoldsNoUnitCode = Me.m_args(PARAM_REYNOLDS_NO_UNIT_CODE).Value

                    ' Idle is restored before the event is raised, so a TrendDataRead handler may
                    ' call ReadTrendData again straight away.
                    Me.m_CurrentState = CommState.WaitingForAction

                    ' The timestamp is taken when the last measurement reply arrives, not when the
                    ' read started. The config and error data passed with it come from the same
                    ' cycle.
                    RaiseEvent TrendDataRead(Me, New CTrendData(m_ConfigData, MeasurementValues, m_ErrorData, DateTime.Now))
                End If

        End Select
    End Sub

#End Region
End Class
