' Hosts a simulation user control on a form and drives the inherited device-function sequence from
' it. Pressing Start calls InitializeFunctionChannel and raises m_StartSim. The first time the
' base class then reports ReadyToSetSimulationValue, the control's values are written once. After
' that, every SimulationValueChanged from the control writes the values again. Pressing Stop
' clears the flag and resets the port. Language changes go first to the base class and then to the
' control.
Imports IKS.DTM.PrivateFunctions

Partial Friend Class CIOSimulation
    Inherits CSimBaseGUI

    ''' <summary>
    ''' These three are passed to SetSimulationValue as scope, channel and step, in that order, so
    ''' IO_CHANNEL (3) fills the scope slot and PULSE_STATUS_FREQ (1) fills the channel slot.
    ''' </summary>
    Private Const IO_CHANNEL As Integer = 3
    Private Const PULSE_STATUS_FREQ As Integer = 1
    Private Const FUNC_STEP As Integer = 1

#Region "Private members"
    Private WithEvents m_SimCtrl As ISimulationCtrl
    ''' <summary>
    ''' Holds the first write until initialization has finished, because InitializeFunctionChannel
    ''' only starts an asynchronous read.
    ''' </summary>
    Private m_StartSim As Boolean = False
#End Region

#Region "Public interface"
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment, ByVal a_SimCtrl As ISimulationCtrl)
        MyBase.New(a_args, a_env)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyInitialize(a_SimCtrl)

    End Sub
#End Region

#Region "Private methods - DTM specific"
    Private Sub MyInitialize(ByVal a_SimCtrl As ISimulationCtrl)
        m_SimCtrl = a_SimCtrl
        pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        Dim ctrl As UserControl = m_SimCtrl
        ctrl.Dock = DockStyle.Fill

        SetLanguage(Me.AppEnvironment.Language)
    End Sub

    Private Sub SetSimulation()
        SetSimulationValue(m_SimCtrl.GetSimulationValues, IO_CHANNEL, PULSE_STATUS_FREQ, m_SimCtrl.FunctionCode, FUNC_STEP)
    End Sub
#End Region

#Region "Protected methods - DTM spezific - overridden"
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        If m_SimCtrl IsNot Nothing Then
            m_SimCtrl.SetLanguage(Translator)
        End If
    End Sub
#End Region

#Region "Events from base class"
    Private Sub CSimulationStatusOutput_StartStopButtonPressed(ByVal sender As Object, ByVal a_args As System.EventArgs) Handles Me.StartStopButtonPressed
        If ButtonState = eButtonState.bsStart Then
            InitializeFunctionChannel()
            m_StartSim = True
            ButtonState = eButtonState.bsStop
            m_SimCtrl.SimulationEnabled = True
        Else
            m_StartSim = False
            ResetPort()
            ButtonState = eButtonState.bsStart
            m_SimCtrl.SimulationEnabled = False
        End If
    End Sub

    Private Sub CSimulationStatusOutput_StateChanged(ByVal a_NewState As eState) Handles Me.StateChanged
        Select Case a_NewState
            Case eState.ReadyToSetSimulationValue
                ' Clearing the flag first matters because every completed write also returns the
                ' base to ReadyToSetSimulationValue; without it, each write would trigger another
                ' one.
                If m_StartSim Then
                    m_StartSim = False
                    SetSimulation()
                End If
        End Select
    End Sub
#End Region

#Region "Events m_SimCtrl"
    Private Sub m_SimCtrl_ReportError(ByVal a_caption As String, ByVal a_message As String) Handles m_SimCtrl.ReportError
        Me.AppEnvironment.ShowMessage(a_message, a_caption, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1)
    End Sub

    Private Sub m_SimCtrl_SimulationValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.SimulationValueChanged
        ' The whole value set is sent again. The base class refuses the request unless it is in
        ' ReadyToSetSimulationValue, for example while a previous write is still running.
        SetSimulation()
    End Sub

#End Region

End Class
