' A user control for entering a simulation value. When the set button is pressed and the text box
' holds a parseable double, it raises NewSimulationValueAvailable, and listeners then read
' SimulationValue themselves. Otherwise it shows a localized warning through the application
' environment. Setting UnitCode or UnitClass refreshes the unit label. SetLanguage should run
' before the first click, because until then the warning text and caption keep their initial
' values.
Imports IKS.DTM.PrivateFunctions

Public Class CTotSimulationCtrl

#Region "Langauge Id's"
    Private Const NAME_SET_VALUE As String = "HARTLib.ButtonSetCurrentValue"
    Private Const NAME_SIMULATION As String = "HARTLib.CAP_Simulation"
    Private Const NAME_INVALID_VALUE As String = "HARTLib.CaptionInvalidValue"
#End Region


#Region "Members Variables"
    Private m_env As IAppEnvironment
    Private m_UnitCode As Integer = 0
    Private m_UnitClass As Integer = 0

    Private m_CapInvalidValue As String = ""
    Private m_MsgInvalidValue As String = ""

#End Region

    Public Sub New(ByVal a_env As IAppEnvironment)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyInitialize(a_env)
    End Sub

    Private Sub MyInitialize(ByVal a_env As IAppEnvironment)
        m_env = a_env


    End Sub


    Private Sub UpdateCtrl()
        ' The label is built from both class and code, so setting one property alone combines it
        ' with the other's current value, which starts at 0.
        Me.lbl_Unit.Text = HARTLib.HART7.CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)


    End Sub

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)

        Me.btn_SetValue.Text = a_Translator.GetEntry(NAME_SET_VALUE)
        ' The warning dialog's caption uses the simulation caption entry, while only its body uses
        ' the invalid-value entry.
        m_CapInvalidValue = a_Translator.GetEntry(NAME_SIMULATION)
        m_MsgInvalidValue = a_Translator.GetEntry(NAME_INVALID_VALUE)


    End Sub

    Public Sub SimulationEnabled(ByVal a_Enabled As Boolean)
        btn_SetValue.Enabled = a_Enabled
    End Sub

    ''' <summary>
    ''' The event carries no value, so listeners read this property in their handler to get the
    ''' number.
    ''' </summary>
    Public ReadOnly Property SimulationValue() As Double
        Get
            Return Me.tbx_SimulationValue.getDoubleValue

        End Get
    End Property

#Region "Properties"
    <System.ComponentModel.Browsable(False)> _
    Public Property UnitCode() As Integer
        Get
            Return m_UnitCode

        End Get
        Set(ByVal value As Integer)
            m_UnitCode = value
            UpdateCtrl()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property UnitClass() As Integer
        Get
            Return m_UnitClass

        End Get
        Set(ByVal value As Integer)
            m_UnitClass = value
            UpdateCtrl()
        End Set
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' Shadows hides any base-class event with the same name, so handlers must be attached through
    ''' this class's type.
    ''' </summary>
    Public Shadows Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)

#End Region

    Private Sub btn_SetValue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_SetValue.Click

        ' Listeners are notified only when the text parses, so they never receive a value that
        ' failed to parse.
        If Me.tbx_SimulationValue.IsDoubleValueValid Then
            RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)

        Else
            m_env.ShowMessage(m_MsgInvalidValue, m_CapInvalidValue, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

        End If

    End Sub
End Class
