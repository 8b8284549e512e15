''' <summary>
''' HART Flow Simulation, based on Delta V simulation
''' </summary>
''' <remarks></remarks>
Friend Partial Class CFlowSimulation
  Inherits CSimulationBaseGUI

  ''' <summary>
  ''' Child control that supplies the simulated value; it is created only by MyInitialize, so it
  ''' stays Nothing after the parameterless constructor.
  ''' </summary>
  Private WithEvents m_FlowSimulationCtrl As CFlowSimulationCtrl
  ''' <summary>
  ''' Set on the first Ready state so the transducer limits and units are copied into the control
  ''' only once.
  ''' </summary>
  Private m_Initialized As Boolean = False

#Region " Initialisation "

  ''' <summary>
  ''' Initializes a new instance of the CFlowSimulation class.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    Me.InitializeComponent()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the CFlowSimulation class.
  ''' </summary>
  ''' <param name="a_args"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                 ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
    MyBase.New(a_args, a_env)
    Me.InitializeComponent()
    Me.MyInitialize()
  End Sub

  ''' <summary>
  ''' Initializes components
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub MyInitialize()
    Me.m_FlowSimulationCtrl = New CFlowSimulationCtrl(Me, AppEnvironment)
    Me.pnl_SimCtrlArea.Controls.Add(Me.m_FlowSimulationCtrl)
    Me.m_FlowSimulationCtrl.Dock = DockStyle.Fill

    ' Runs after the control exists, so the SetLanguage override below also passes the translator
    ' on to it.
    Me.SetLanguage(Me.AppEnvironment.Language)
  End Sub

  Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
    MyBase.SetLanguage(a_strLanguage)

    ' Guards calls made before MyInitialize has assigned the control.
    If Not Me.m_FlowSimulationCtrl Is Nothing Then
      Me.m_FlowSimulationCtrl.SetLanguage(Me.Translator)
    End If
  End Sub

#End Region

#Region " Event Handlers "

  Private Sub CFlowSimulation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.m_FlowSimulationCtrl.CenterPipeCtrl()
  End Sub

  Private Sub CFlowSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStart
    ' On start, the value already set in the control is sent at once rather than waiting for its
    ' next change event.
    Me.SetSimulationValue(Me.m_FlowSimulationCtrl.SimulationValue)
  End Sub

  Private Sub CFlowSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStop
    Me.StopSimulation()
  End Sub

  Private Sub CFlowSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles Me.StateChanged
    If a_NewState = CSimulationBaseComm.eState.Ready Then
      If Not Me.m_Initialized Then
        ' Later Ready states skip this block, so the control keeps the limits and units it
        ' received on the first one.
        Me.m_FlowSimulationCtrl.UpperTransducerLimit = Me.UpperTransducerLimit
        Me.m_FlowSimulationCtrl.LowerTransducerLimit = Me.LowerTransducerLimit
        Me.m_FlowSimulationCtrl.UnitClass = Me.UnitClass
        Me.m_FlowSimulationCtrl.UnitCode = Me.UnitCode
        Me.m_FlowSimulationCtrl.ResetSimValue()

        Me.m_Initialized = True
      End If

      ' Every Ready state either animates the control while simulation runs or puts it back to its
      ' reset value.
      If Me.SimulationActive Then
        Me.m_FlowSimulationCtrl.StartAnimation()
      Else
        Me.m_FlowSimulationCtrl.ResetSimValue()
      End If
    End If
  End Sub

#Region "m_FlowSimulationCtrl Event Handlers"

  ''' <summary>
  ''' If a new simulation value is available, set it.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub m_FlowSimulationCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_FlowSimulationCtrl.NewSimulationValueAvailable
    ' Values changed in the control while no simulation is active are ignored; they are sent only
    ' on the next SimulationStart.
    If Me.SimulationActive Then
      Me.SetSimulationValue(Me.m_FlowSimulationCtrl.SimulationValue)
    End If
  End Sub

#End Region

#End Region

End Class
