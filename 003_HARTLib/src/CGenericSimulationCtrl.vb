' Maps a slider position onto the span between the lower and upper transducer limits and shows the
' result as text. The computed value is kept in m_SimulationValue. Each limit or unit setter calls
' UpdateCtrl, which refreshes the unit labels, the limit boxes and the value. The value is only
' announced through NewSimulationValueAvailable on a mouse release, a key release or a wheel move,
' so the parent reads it once per gesture rather than on every tick.
Imports JALDETO.GUI
Imports IKS.DTM
Imports HARTLib.HART7

Partial Friend Class CGenericSimulationCtrl

	Public Sub New(ByVal a_parent As CGenericSimulation, ByVal a_env As PrivateFunctions.IAppEnvironment)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		m_Parent = a_parent
		m_env = a_env
		MyInitialize()
	End Sub

	Private WithEvents m_Parent As CGenericSimulation
	Private m_env As PrivateFunctions.IAppEnvironment

	Private Sub MyInitialize()
		Dim m_ActualSimulationValue As Double
		m_ActualSimulationValue = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100) * tbr_SimulationValue.Value

		Me.BackColor = CStyleGuideColors.COLOR_BACK_APP_AREA

		CenterControl()


		' These defaults replace the field initialisers of -0.1 and 0.1 until the parent pushes
		' real limits.
		m_UpperTransducerLimit = 100
		m_LowerTransducerLimit = 0
		m_UnitCode = 0
		m_UnitClass = 0
		m_SimulationValue = 0
		' The slider position is treated as a percentage of the span. With limits 4 and 20 and the
		' slider at 25, the value is 4 + 0.16 * 25 = 8.
		m_ActualSimulationValue = m_LowerTransducerLimit + ((m_UpperTransducerLimit - m_LowerTransducerLimit) / 100) * tbr_SimulationValue.Value
		tbx_SimulationValue.Text = m_ActualSimulationValue.ToString(m_NumberFormat)
	End Sub

	Private Sub UpdateCtrl()
		Dim m_ActualSimulationValue As Double
		m_ActualSimulationValue = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100) * tbr_SimulationValue.Value


		' All three unit labels show the same text, built from the current unit class and code.
		lbl_Unit1.Text = CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
		lbl_Unit2.Text = CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
		lbl_Unit3.Text = CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
		tbx_SimulationValue.Text = m_ActualSimulationValue.ToString(m_NumberFormat)
		' The limit boxes show the parent's limits, while the value above uses this control's own
		' properties.
		tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
		tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)
		' Keeps SimulationValue in step with the new limits even when the slider has not moved.
		m_SimulationValue = m_ActualSimulationValue
	End Sub

	Private Sub CenterControl()
		Dim m_X As Integer
		Dim m_Y As Integer

		' Places Panel1 in the middle of the control. Because it is called again on SizeChanged,
		' the panel stays centred when the control is resized.
		m_X = CInt(Me.Width / 2 - Panel1.Width / 2)
		m_Y = CInt(Me.Height / 2 - Panel1.Height / 2)

		Panel1.Location = New Point(m_X, m_Y)
	End Sub

	Private Function PrepareStringForParsing(ByVal a_str As String) As String
		Dim m_SirngToParse As String

		m_SirngToParse = a_str
		' Both comma and dot become the current culture's decimal separator, so "1,5" and "1.5"
		' read alike. A string containing grouping separators would also have those replaced.
		m_SirngToParse = m_SirngToParse.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
		m_SirngToParse = m_SirngToParse.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

		Return m_SirngToParse
	End Function

	Private m_UpperTransducerLimit As Double = 0.1
	Private m_LowerTransducerLimit As Double = -0.1
	Private m_UnitCode As Integer = 0
	Private m_UnitClass As Integer = 0
	Private m_SimulationValue As Double = 0
	''' <summary>
	''' Shows at most three decimals and drops trailing zeros, so 8 displays as "8" and 0.05 as
	''' "0.05".
	''' </summary>
	Private m_NumberFormat As String = "0.###"

	Private Const NAME_MIN As String = "HARTLib.Min"
	Private Const NAME_MAX As String = "HARTLib.Max"
	Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"

	''' <summary>
	''' The translator keys below select the label texts.
	''' </summary>
	Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
		lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
		lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
		lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
	End Sub

	''' <summary>
	''' Each setter stores its value and then calls UpdateCtrl, so setting the four properties one
	''' after another recomputes the display four times.
	''' </summary>
	<System.ComponentModel.Browsable(False)> Public Property UpperTransducerLimit() As Double
		Get
			Return m_UpperTransducerLimit
		End Get
		Set(ByVal Value As Double)
			m_UpperTransducerLimit = Value
			UpdateCtrl()
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> Public Property LowerTransducerLimit() As Double
		Get
			Return m_LowerTransducerLimit
		End Get
		Set(ByVal Value As Double)
			m_LowerTransducerLimit = Value
			UpdateCtrl()
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> Public Property UnitCode() As Integer
		Get
			Return m_UnitCode
		End Get
		Set(ByVal Value As Integer)
			m_UnitCode = Value
			UpdateCtrl()
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> Public Property UnitClass() As Integer
		Get
			Return m_UnitClass
		End Get
		Set(ByVal Value As Integer)
			m_UnitClass = Value
			UpdateCtrl()
		End Set
	End Property

	''' <summary>
	''' Holds the value last computed from the slider or by UpdateCtrl, and is only read by the
	''' parent.
	''' </summary>
	<System.ComponentModel.Browsable(False)> Public ReadOnly Property SimulationValue() As Double
		Get
			Return m_SimulationValue
		End Get
	End Property

	Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)

	Private Sub CFlowSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
		CenterControl()
	End Sub

	''' <summary>
	''' A mouse release announces a value, so a drag writes once. Keyboard and wheel moves
	''' announce it too.
	''' </summary>
	Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.MouseUp, tbr_SimulationValue.KeyUp
		RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
	End Sub

	' The slider raises MouseWheel before it moves, so the value is announced afterwards.
	Private Sub tbr_SimulationValue_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseWheel
		' Posting the delegate queues it behind the slider's own wheel handling, so ValueChanged
		' has already updated m_SimulationValue before listeners read it.
		BeginInvoke(New MethodInvoker(Sub() RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)))
	End Sub

	Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
		Dim m_ActualSimulationValue As Double
		' Uses the same percentage mapping as UpdateCtrl, but this path does not raise an event.
		' Announcing the value is left to the mouse, key and wheel handlers.
		m_ActualSimulationValue = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100) * tbr_SimulationValue.Value

		tbx_SimulationValue.Text = m_ActualSimulationValue.ToString(m_NumberFormat)
		m_SimulationValue = m_ActualSimulationValue
	End Sub
End Class
