' Turns the simulation state machine into the visible panel. Each StateChanged refreshes the
' enabled state, the start/stop caption and the status label, and on InitializationFailed or
' CommunicationError fetches the stored failure once through GetLastError and shows it with the
' message tags filled in. The button only raises SimulationStart or SimulationStop, and the
' headline is copied from argument 10 after each data update.
Option Explicit On
Option Strict On

Imports JALDETO.GUI
Imports IKS.DTM.PrivateFunctions

Friend Class CSimulationBaseGUI
    Inherits CSimulationBaseComm

#Region "DECLARATIONS"
    Private Const PARAM_HEADLINE_TEXT As Integer = 10

    Private Const NAME_START As String = "HARTLib.Start"
    Private Const NAME_STOP As String = "HARTLib.Stop"

    Private Const NAME_CAP_SIM_COMM_ERROR As String = "HARTLib.CAP_SimulationCommError"
    Private Const NAME_MSG_SIM_COMM_ERROR As String = "HARTLib.Msg_SimulationCommError"

    Private Const NAME_SIM_ACTIVE As String = "HARTLib.SIM_Active"
    Private Const NAME_SIM_INACTIVE As String = "HARTLib.SIM_Inactive"

    Private Const NAME_CAP_SIM_INIT_FAILED As String = "HARTLib.CapSimulationInitializationFailed"
    Private Const NAME_MSG_SIM_INIT_FAILED As String = "HARTLib.Msg_SimulationInitializationFailed"

    ''' <summary>
    ''' Placeholders in the translated error messages, replaced by the communication item, response
    ''' code and response text.
    ''' </summary>
    Private Const TAG_ITEM As String = "[COMM_ITEM]"
    Private Const TAG_RESP_CODE As String = "[RESP_CODE]"
    Private Const TAG_RESP_CODE_TEXT As String = "[RESP_CODE_TEXT]"

#End Region

#Region "CONSTRUCTORS"
    Public Sub New()
        MyBase.New()

        ' Das ist für den Windows Form Designer erforderlich.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env)

        ' this call is required by the Windows Form Designer
        InitializeComponent()

        MyInitialize()
    End Sub
#End Region

#Region "INITIALIZATION"
    ''' <summary>
    ''' The dictionary is loaded before SetLanguage, because SetLanguage ends in UpdateGui, which
    ''' looks up the start, stop and status texts.
    ''' </summary>
    Private Sub MyInitialize()
        ' translation entries for windows caption will be handled within CJaldetoAuxPublicGUI
        Translator.AddDictionaryFile("HARTLibDictionary")
        SetLanguage(AppEnvironment.Language)

        ' set color according Style-Guide
        lbl_Headline.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        'this is the transparent saw tooth area
        pnl_ControlArea.BackColor = ManufacturerInfo.IdentificationAreaBackColor
    End Sub
#End Region

    ''' <summary>
    ''' The panel is enabled only in Ready and CommunicationError, the states in which
    ''' SetSimulationValue and StopSimulation accept a request, so no second transaction can be
    ''' started while one is pending. Caption and status label follow SimulationActive rather than
    ''' the state: an active simulation shows the stop text and a green label.
    ''' </summary>
    Private Sub UpdateGui()

        Select Case SimulationState
            Case eState.Initialization
                Me.Enabled = False
            Case eState.InitializationFailed
                Me.Enabled = False
            Case eState.WaitingForConnection
                Me.Enabled = False
            Case eState.ReadDeviceVariableInfo
                Me.Enabled = False
            Case eState.Ready
                Me.Enabled = True
            Case eState.SetSimulationValue
                Me.Enabled = False
            Case eState.StopSimulation
                Me.Enabled = False
            Case eState.CommunicationError
                Me.Enabled = True
        End Select

        If Me.SimulationActive Then
            Me.CSimulationButton1.Text = Me.Translator.GetEntry(NAME_STOP)
        Else
            Me.CSimulationButton1.Text = Me.Translator.GetEntry(NAME_START)
        End If


        If Me.SimulationActive Then
            Me.lbl_SimStatus.Text = Me.Translator.GetEntry(NAME_SIM_ACTIVE)
            Me.lbl_SimStatus.BackColor = Color.LightGreen
        Else
            Me.lbl_SimStatus.Text = Me.Translator.GetEntry(NAME_SIM_INACTIVE)
            Me.lbl_SimStatus.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        End If


    End Sub

    ''' <summary>
    ''' Refreshes the translated button and status texts after the language changes.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        UpdateGui()
    End Sub

#Region "EVENT declarations"
    Protected Event SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs)
    Protected Event SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

    ''' <summary>
    ''' UpdateGui runs first so the panel shows the new state before any modal message. A message
    ''' appears only when GetLastError returns True; a response code of 5, for example, turns
    ''' "[RESP_CODE]" into "5". Because GetLastError clears the error, a later state change does not
    ''' show it again.
    ''' </summary>
    Private Sub CSimulationBaseGUI_StateChanged(ByVal a_sender As Object, ByVal a_NewState As eState) Handles Me.StateChanged

        Dim CommItem As String = ""
        Dim CommState As eState
        Dim Caption As String
        Dim Msg As String
        Dim ResponseCode As Int32 = -1
        Dim ResponseCodeText As String = ""
        Caption = Translator.GetEntry(NAME_CAP_SIM_COMM_ERROR)

        UpdateGui()

        Select Case a_NewState
            Case eState.InitializationFailed
                If Me.GetLastError(CommState, CommItem, ResponseCode, ResponseCodeText) Then
                    Caption = Translator.GetEntry(NAME_CAP_SIM_INIT_FAILED)
                    Msg = Translator.GetEntry(NAME_MSG_SIM_INIT_FAILED).Replace(TAG_ITEM, CommItem).Replace(TAG_RESP_CODE, ResponseCode.ToString).Replace(TAG_RESP_CODE_TEXT, ResponseCodeText)
                    AppEnvironment.ShowMessage(Msg, Caption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If

            Case eState.CommunicationError
                If Me.GetLastError(CommState, CommItem, ResponseCode, ResponseCodeText) Then
                    Caption = Translator.GetEntry(NAME_CAP_SIM_COMM_ERROR)
                    Msg = Translator.GetEntry(NAME_MSG_SIM_COMM_ERROR).Replace(TAG_ITEM, CommItem).Replace(TAG_RESP_CODE, ResponseCode.ToString).Replace(TAG_RESP_CODE_TEXT, ResponseCodeText)
                    AppEnvironment.ShowMessage(Msg, Caption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' The choice follows SimulationActive at the moment of the click; the actual start or stop is
    ''' left to handlers of these events.
    ''' </summary>
    Private Sub CSimulationButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CSimulationButton1.Click
        If Me.SimulationActive Then
            RaiseEvent SimulationStop(Me, New System.EventArgs)
        Else
            RaiseEvent SimulationStart(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' The headline is refreshed from argument 10 every time the host data has been passed on.
    ''' </summary>
    Private Sub CSimulationBaseGUI_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        Me.lbl_Headline.Text = Me.FunctionArguments(PARAM_HEADLINE_TEXT).Value
    End Sub

End Class
