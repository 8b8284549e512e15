' Hosts a CTempSimulationCtrl in a panel and ties it to the base class's simulation lifecycle.
' Only the two-argument constructor creates the control and applies the environment's language;
' the parameterless one leaves m_SimCtrl as Nothing. When the base reports the Ready state, the
' transducer limits and unit class and code are copied into the control. On SimulationStart the
' control's current value is sent. Later values from the control are forwarded only while a
' simulation is active, and SimulationStop ends the simulation.
Imports IKS.DTM.PrivateFunctions

Friend Class CTempSimulation
    Inherits CSimulationBaseGUI

    Private WithEvents m_SimCtrl As CTempSimulationCtrl

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyInitialize()

    End Sub

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub MyInitialize()

        m_SimCtrl = New CTempSimulationCtrl(Me, Me.AppEnvironment)
        pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = System.Windows.Forms.DockStyle.Fill

        Me.SetLanguage(Me.AppEnvironment.Language)
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' m_SimCtrl is Nothing when the form was built with the parameterless constructor.
        If Not m_SimCtrl Is Nothing Then
            m_SimCtrl.SetLanguage(Translator)
        End If
    End Sub

    Private Sub CTempSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStart
        Me.SetSimulationValue(m_SimCtrl.SimulationValue)
    End Sub

    Private Sub CTempSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStop
        Me.StopSimulation()
    End Sub

    Private Sub CFlowSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles MyBase.StateChanged
        If a_NewState = CSimulationBaseComm.eState.Ready Then
            m_SimCtrl.UpperTransducerLimit = Me.UpperTransducerLimit
            m_SimCtrl.LowerTransducerLimit = Me.LowerTransducerLimit
            m_SimCtrl.UnitClass = Me.UnitClass
            m_SimCtrl.UnitCode = Me.UnitCode
        End If
    End Sub

    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        If Me.SimulationActive = True Then
            Me.SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub
End Class
