' Hosts a simulation control that fills the form's panel and relays values between it and the base
' simulation. When the base reports Ready, the transducer limits and unit are copied into the
' control. When simulation starts, or the control announces a new value while simulation is
' active, the control's current value is sent through SetSimulationValue.
Imports IKS.DTM

Partial Friend Class CGenericSimulation

	Sub New(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment)
		MyBase.New(a_args, a_env)
		InitializeComponent()
		MyInitialize()
	End Sub

	''' <summary>
	''' This constructor never runs MyInitialize, so m_SimCtrl stays Nothing.
	''' </summary>
	Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Private WithEvents m_SimCtrl As CGenericSimulationCtrl

	Private Sub MyInitialize()
		m_SimCtrl = New CGenericSimulationCtrl(Me, AppEnvironment)
		pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
		m_SimCtrl.Dock = System.Windows.Forms.DockStyle.Fill

		' Runs after the control exists so that its labels receive translated text as well.
		Me.SetLanguage(AppEnvironment.Language)
	End Sub

	Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
		MyBase.SetLanguage(a_strLanguage)
		' m_SimCtrl is Nothing until MyInitialize creates it, and it is never created when the
		' parameterless constructor is used.
		If Not (m_SimCtrl Is Nothing) Then
			m_SimCtrl.SetLanguage(Translator)
		End If
	End Sub

	Private Sub CTempSimulation_SimulationStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SimulationStart
		SetSimulationValue(m_SimCtrl.SimulationValue)
	End Sub

	Private Sub CTempSimulation_SimulationStop(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SimulationStop
		StopSimulation()
	End Sub

	Private Sub CFlowSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles Me.StateChanged
		If a_NewState = CSimulationBaseComm.eState.Ready Then
			m_SimCtrl.UpperTransducerLimit = UpperTransducerLimit
			m_SimCtrl.LowerTransducerLimit = LowerTransducerLimit
			m_SimCtrl.UnitClass = UnitClass
			m_SimCtrl.UnitCode = UnitCode
		End If
	End Sub

	Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
		' Slider moves made while simulation is inactive are not sent. The start handler picks up
		' the current value instead.
		If SimulationActive Then
			SetSimulationValue(m_SimCtrl.SimulationValue)
		End If
	End Sub

End Class
