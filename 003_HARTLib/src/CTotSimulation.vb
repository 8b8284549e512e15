' Hosts a CTotSimulationCtrl inside the simulation base GUI and connects the two. The control is
' created, docked and translated during construction, and from then on the base class's start,
' stop and state events drive it. On start, the control's current SimulationValue is sent. On each
' state change, the control is switched to match SimulationActive, and once the state is Ready the
' unit class and code are copied into it. Slider updates are forwarded only while a simulation is
' active.
Option Strict On
Option Explicit On

Imports JALDETO.GUI

''' <summary>
''' GUI part for total device simulation
''' </summary>
''' <remarks></remarks>
Partial Class CTotSimulation
    Inherits CSimulationBaseGUI

#Region "Construction"

    Public Sub New(ByVal a_args As IKS.DTM.privatefunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.privatefunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MyInitialize()
    End Sub

    ''' <summary>
    ''' only for DB Tool
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region "Properties"

    Private WithEvents m_SimCtrl As CTotSimulationCtrl

#End Region

#Region "Methods"

    Private Sub MyInitialize()

        'methods
        m_SimCtrl = New CTotSimulationCtrl(AppEnvironment)
        pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = DockStyle.Fill

        ' Called after m_SimCtrl exists, so the override also passes the translator to the
        ' control.
        SetLanguage(AppEnvironment.Language)
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        ' The parameterless constructor never creates m_SimCtrl, and any call arriving before
        ' MyInitialize finds it Nothing.
        If m_SimCtrl IsNot Nothing Then
            m_SimCtrl.SetLanguage(Translator)
        End If
    End Sub

#End Region

#Region "Event Handling"

    Private Sub CTempSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStart
        SetSimulationValue(m_SimCtrl.SimulationValue)
    End Sub

    Private Sub CTempSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStop
        StopSimulation()
    End Sub

    Private Sub CFlowSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles Me.StateChanged

        If Me.SimulationActive Then
            'disable the control
            m_SimCtrl.SimulationEnabled(True)
        Else
            'enable Control
            m_SimCtrl.SimulationEnabled(False)
        End If

        ' Units are copied only on Ready. Each assignment makes the control refresh its labels and
        ' value once.
        If a_NewState = CSimulationBaseComm.eState.Ready Then
            m_SimCtrl.UnitClass = UnitClass
            m_SimCtrl.UnitCode = UnitCode
        End If
    End Sub

#Region "CFlowSimulationCtrl"

    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        'value was updated
        If Me.SimulationActive Then
            ' Moves made while inactive are not sent, and the start handler picks up the latest
            ' value instead.
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub

#End Region

#End Region

End Class
