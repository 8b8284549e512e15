' Hosts a frequency-output simulation panel where the user enters a frequency and sends it when it
' passes validation. The caller supplies the argument array, sets the display texts through
' SetLanguage and switches sending on through SimulationEnabled. The Set button or the Enter key
' runs the range check, then raises SimulationValueChanged on success or ReportError with a
' translated caption and message on failure. The caller then reads the parsed frequency back
' through GetSimulationValues.
Imports IKS.DTM.PrivateFunctions

Friend Class CSimulationFrequencyOutputCtrl

	Implements ISimulationCtrl

	Private Const FUNCTION_CODE_FREQUENCY_OUTPUT As Integer = 22

	Private Const PARAM_FREQUENCY_VALUE As Integer = 0

	Private Const NAME_SIMULATION_FREQUENCY As String = "SimulationFrequency"
	Private Const NAME_SIMULATION_PULSE_SHAPE As String = "SimulationPulseShape"
	Private Const NAME_SIMULATION_PULSE_WIDTH As String = "SimulationPulseWidth"
	Private Const NAME_SIMULATION_SET_VALUE As String = "SimulationSetValue"
	Private Const NAME_SIMULATION_SYMMETRIC As String = "SimulationSymmetric"
	Private Const NAME_SIMULATION_AUTOMATIC As String = "SimulationAutomatic"

	Private Const NAME_CAP_INVALID_FREQUENCY_VALUE As String = "SimulationCapInvalidFrequencyValue"
	Private Const NAME_MSG_FREQ_VAL_NOT_NUMERIC As String = "SimulationMsgFreqValueIsNotNumeric"
	Private Const NAME_MSG_FREQ_VAL_OUT_OF_RANGE As String = "SimulationMsgFreqValOutOfRange"
	Private Const NAME_CAP_INVALID_PULSE_WIDTH_VALUE As String = "SimulationCapInvalidPulseWidthValue"
	Private Const NAME_MSG_PULSE_WIDTH_VALUE_NOT_NUMERIC As String = "SimulationMsgPulseWidthValueNotNumeric"
	Private Const NAME_MSG_PULSE_WIDTH_VALUE_OUT_OF_RANGE As String = "SimulationMsgPulseWidthValueOutOfRange"

	Private Const TAG_MIN As String = "[MIN]"
	Private Const TAG_MAX As String = "[MAX]"

	Private Const FREQ_RANGE_MIN As Double = 0.01R		' Parameter limit for the value range of the frequency. Defined by the HART-Commands.
	Private Const FREQ_RANGE_MAX As Double = 1000.0R	' Parameter limit for the value range of the frequency. Defined by the HART-Commands.

	Private Const PULSE_WIDTH_RANGE_MIN As Double = 0.05R	' Parameter limit for the value range of the pulse width. Defined by the HART-Commands.
	Private Const PULSE_WIDTH_RANGE_MAX As Double = 2000.0R	' Parameter limit for the value range of the pulse width. Defined by the HART-Commands.

	''' <summary>
	''' Array supplied by the caller; GetSimulationValues writes into slot PARAM_FREQUENCY_VALUE and
	''' returns this same array, so the caller's array is the one changed.
	''' </summary>
	Private m_SimulationValues As IFunctionArgument()

	''' <summary>
	''' Caption and message texts stay Nothing until SetLanguage runs, so SetLanguage must be called
	''' before any validation can raise ReportError with real text.
	''' </summary>
	Private m_CapInvalidFrequencyValue As String
	Private m_MsgFreqValNotNumeric As String
	Private m_MsgFreqValOutOfRange As String

	Private m_CapInvalidPulseWidthValue As String
	Private m_MsgPulseWidthValueNotNumeric As String
	Private m_MsgPulseWidthValueOutOfRange As String

	Public Sub New(ByVal a_SimulationValues As IFunctionArgument())
		InitializeComponent()
		MyInitialize(a_SimulationValues)
	End Sub

	Private Sub MyInitialize(ByVal a_SimulationValues As IFunctionArgument())
		m_SimulationValues = a_SimulationValues
		' Sending starts disabled; neither the button nor the Enter key does anything until
		' SimulationEnabled is set True.
		btn_SetValue.Enabled = False
		CenterCtrl()
	End Sub

	''' <summary>
	''' Centres Panel1 once, at construction, from the current sizes; for example, a width of 400
	''' with a panel width of 200 puts the panel at x = 100.
	''' </summary>
	Private Sub CenterCtrl()
		Dim l_XCoordinate As Integer = CInt(Me.Width / 2 - Panel1.Width / 2)
		Dim l_YCoordinate As Integer = CInt(Me.Height / 2 - Panel1.Height / 2)
		Panel1.Location = New Point(l_XCoordinate, l_YCoordinate)
	End Sub

	''' <summary>
	''' Validates only the frequency text. Non-numeric input reports the not-numeric message;
	''' numeric input outside the range reports the out-of-range message; either case returns False.
	''' </summary>
	Private Function SimulationValuesValid() As Boolean
		Dim l_FrequencyValue As Double
		Dim l_FrequencyValueAsString As String = tbx_ValueFrequency.Text
		Dim l_FrequencyInputIsValid As Boolean = True

		If IsNumeric(l_FrequencyValueAsString) Then
			l_FrequencyValue = Double.Parse(PrepareStringForParsing(l_FrequencyValueAsString))
			' Both bounds are inclusive: 0.01 and 1000 pass, while 0.005 or 1000.5 report out of
			' range.
			If (l_FrequencyValue < FREQ_RANGE_MIN) Or (l_FrequencyValue > FREQ_RANGE_MAX) Then
				RaiseEvent ReportError(m_CapInvalidFrequencyValue, m_MsgFreqValOutOfRange)
				l_FrequencyInputIsValid = False
			End If
		Else
			RaiseEvent ReportError(m_CapInvalidFrequencyValue, m_MsgFreqValNotNumeric)
			l_FrequencyInputIsValid = False
		End If

		SimulationValuesValid = l_FrequencyInputIsValid

	End Function

	Public ReadOnly Property FunctionCode() As Integer Implements ISimulationCtrl.FunctionCode
		Get
			FunctionCode = FUNCTION_CODE_FREQUENCY_OUTPUT
		End Get
	End Property

	Public Function GetSimulationValues() As IFunctionArgument() Implements ISimulationCtrl.GetSimulationValues
		' Double.Parse throws on text it cannot read, so this should run only after a successful
		' SimulationValuesValid, as happens when SimulationValueChanged has been raised.
		m_SimulationValues(PARAM_FREQUENCY_VALUE).DoubleValue = Double.Parse(PrepareStringForParsing(tbx_ValueFrequency.Text))
		GetSimulationValues = m_SimulationValues
	End Function

	Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ISimulationCtrl.SetLanguage
		lbl_Frequency.Text = a_Translator.GetEntry(NAME_SIMULATION_FREQUENCY)


		'Buttons
		btn_SetValue.Text = a_Translator.GetEntry(NAME_SIMULATION_SET_VALUE)


		'Messages
		m_CapInvalidFrequencyValue = a_Translator.GetEntry(NAME_CAP_INVALID_FREQUENCY_VALUE)
		m_MsgFreqValNotNumeric = a_Translator.GetEntry(NAME_MSG_FREQ_VAL_NOT_NUMERIC)
		' The [MIN] and [MAX] tags in the translated text are replaced by the limits as formatted
		' with the current culture, so the message always matches the enforced range.
		m_MsgFreqValOutOfRange = a_Translator.GetEntry(NAME_MSG_FREQ_VAL_OUT_OF_RANGE).Replace(TAG_MIN, FREQ_RANGE_MIN.ToString).Replace(TAG_MAX, FREQ_RANGE_MAX.ToString)

		m_CapInvalidPulseWidthValue = a_Translator.GetEntry(NAME_CAP_INVALID_PULSE_WIDTH_VALUE)
		m_MsgPulseWidthValueNotNumeric = a_Translator.GetEntry(NAME_MSG_PULSE_WIDTH_VALUE_NOT_NUMERIC)
		m_MsgPulseWidthValueOutOfRange = a_Translator.GetEntry(NAME_MSG_PULSE_WIDTH_VALUE_OUT_OF_RANGE).Replace(TAG_MIN, PULSE_WIDTH_RANGE_MIN.ToString).Replace(TAG_MAX, PULSE_WIDTH_RANGE_MAX.ToString)
	End Sub

	Public Event SimulationValueChanged As ISimulationCtrl.SimulationValueChangedEventHandler Implements ISimulationCtrl.SimulationValueChanged

	Public Event ReportError As ISimulationCtrl.ReportErrorEventHandler Implements ISimulationCtrl.ReportError

	''' <summary>
	''' Reads and writes the Set button's Enabled state directly; the Enter key handler checks the
	''' same flag.
	''' </summary>
	Public Property SimulationEnabled() As Boolean Implements ISimulationCtrl.SimulationEnabled
		Get
			SimulationEnabled = btn_SetValue.Enabled
		End Get
		Set(ByVal a_Enabled As Boolean)
			btn_SetValue.Enabled = a_Enabled
		End Set
	End Property

	Private Sub CSimulationFrequencyOutputCtrl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
	End Sub

	Private Sub btn_SetValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SetValue.Click
		' SimulationValueChanged is raised only for valid input; invalid input has already raised
		' ReportError inside the check.
		If (SimulationValuesValid()) Then
			RaiseEvent SimulationValueChanged(Me, New System.EventArgs)
		End If
	End Sub

	Private Sub tbx_ValueFrequency_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_ValueFrequency.KeyDown
		' Enter takes the same path as a button click, but only while sending is enabled, so the
		' keyboard cannot get around a disabled simulation.
		If (e.KeyCode = Keys.Enter) AndAlso btn_SetValue.Enabled Then
			btn_SetValue_Click(Nothing, Nothing)
		End If
	End Sub



End Class
