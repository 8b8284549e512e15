Imports JALDETO.GUI

Partial Friend Class CSimulationPulseOutputCtrl
  Implements ISimulationCtrl

#Region "Constants"

  ''' <summary>
  ''' Value returned by FunctionCode for this panel.
  ''' </summary>
  Private Const FUNCTION_CODE_PULSE_OUTPUT As Integer = 21

  'Offset´s of SimulationParameters
  Private Const PARAM_AMOUNT_PULSES As Integer = 0
  ''' <summary>
  ''' Indices into the array given to the constructor, so that array needs at least two elements or
  ''' GetSimulationValues throws IndexOutOfRangeException.
  ''' </summary>
  Private Const PARAM_TIME_PULSE_TEST As Integer = 1

  'Translation´s Label
  Private Const NAME_NO_OF_PULSES As String = "SimulationNoOfPulses"
  Private Const NAME_SIMULATION_PULSE_WIDTH As String = "SimulationPulseWidth"
  Private Const NAME_PULSE_TEST_TIME As String = "SimulationPulseTestTime"
  Private Const NAME_SIMULATION_SET_VALUE As String = "SimulationSetValue"

  'Translations for ErrorReport
  Private Const NAME_CAP_INVALID_PULSE_WIDTH_VALUE As String = "SimulationCapInvalidPulseWidthValue"
  Private Const NAME_MSG_PULSE_WIDTH_VALUE_NOT_NUMERIC As String = "SimulationMsgPulseWidthValueNotNumeric"
  Private Const NAME_MSG_PULSE_WIDTH_VALUE_OUT_OF_RANGE As String = "SimulationMsgPulseWidthValueOutOfRange"

  Private Const NAME_CAP_INVALID_PULSE_TEST_TIME_VALUE As String = "SimulationCapInvalidPulseTestTimeValue"
  Private Const NAME_PULSE_TEST_TIME_VALUE_NOT_NUMERIC As String = "SimulationMsgPulseTestTimeValueNotNumeric"
  Private Const NAME_PULSE_TEST_TIME_VALUE_OUT_OF_RANGE As String = "SimulationMsgPulseTestTimeOutOfRange"

  'tags
  Private Const TAG_MIN As String = "[MIN]"
  Private Const TAG_MAX As String = "[MAX]"

  'ranges
  Private Const PULSE_WIDTH_RANGE_MIN As Double = 0.5
  Private Const PULSE_WIDTH_RANGE_MAX As Double = 2000
  Private Const PULSE_TEST_TIME_RANGE_MIN As Double = 0.001
  ''' <summary>
  ''' Test time bounds in seconds, matching the "s" unit label. Both ends pass the check: 0.001 and
  ''' 2 are accepted, 2.0001 is rejected.
  ''' </summary>
  Private Const PULSE_TEST_TIME_RANGE_MAX As Double = 2
#End Region

#Region "private Membervariables"
  ''' <summary>
  ''' Holds the caller's array itself, not a copy, so GetSimulationValues writes into the caller's
  ''' elements and returns the same array.
  ''' </summary>
  Private m_SimulationValues() As IKS.DTM.PrivateFunctions.IFunctionArgument

  Private m_CapInvalidPulseWidthValue As String
  Private m_MsgPulseWidthValueNotNumeric As String
  Private m_MsgPulseWidthValueOutOfRange As String
  Private m_CapInvalidPulseTestTimeValue As String
  Private m_MsgPulseTestTimeValueNotNumeric As String
  Private m_MsgPulseTestTimeValueOutOfRange As String
#End Region

#Region "public Constructor"
  '''<summary>
  '''constructor
  '''</summary>
  '''<param name="a_SimulationValues">Simulation values to visualize</param>
  '''<remarks>
  '''</remarks>
  Public Sub New(ByVal a_SimulationValues() As IKS.DTM.PrivateFunctions.IFunctionArgument)
    MyBase.New()
    InitializeComponent()
    ' Must run after InitializeComponent because it uses btn_SetValue and Panel1, which exist only
    ' afterwards.
    MyInitialize(a_SimulationValues)
  End Sub
#End Region

#Region "private Methods"

  '''<summary>
  '''Init other Membervariables
  '''</summary>
  '''<remarks>
  ''' - disables the set button until the simulation is enabled
  '''</remarks>
  Private Sub MyInitialize(ByVal a_SimulationValues() As IKS.DTM.PrivateFunctions.IFunctionArgument)
    m_SimulationValues = a_SimulationValues
    ' The set button stays disabled until SimulationEnabled is set to True.
    btn_SetValue.Enabled = False
    CenterCtrl()
  End Sub

  '''<summary>
  '''Sets Panel in the Middle of the Controlfield
  '''</summary>
  '''<remarks>
  '''</remarks>
  Private Sub CenterCtrl()
    ' With the designer sizes 589x402 and 439x234, left = 294.5 - 219.5 = 75 and top = 201 - 117 =
    ' 84. This runs only at construction, so a later resize leaves the panel where it is.
    Dim l_PosLeft As Integer = CType((Me.Width / 2) - (Panel1.Width / 2), Integer)
    Dim l_PosTop As Integer = CType((Me.Height / 2) - (Panel1.Height / 2), Integer)
    Panel1.Location = New Point(l_PosLeft, l_PosTop)
  End Sub

  '''<summary>
  '''Checks the validity of all Inputs
  '''</summary>
  '''<remarks>
  '''</remarks>
  Private Function SimulationValuesValid() As Boolean
    Dim l_SimulationPulseTestTime As Double
    Dim l_TempInput As String

    ' Only the test time is checked here. The NumericUpDown limits keep the pulse count within
    ' 1..65536.
    l_TempInput = PrepareStringForParsing(tbx_ValuePulseTestTime.Text)
    ' Text that is not numeric is reported through ReportError instead of reaching Double.Parse.
    If IsNumeric(l_TempInput) Then
      l_SimulationPulseTestTime = Double.Parse(l_TempInput)
      If ((l_SimulationPulseTestTime < PULSE_TEST_TIME_RANGE_MIN) Or (l_SimulationPulseTestTime > PULSE_TEST_TIME_RANGE_MAX)) Then
        RaiseEvent ReportError(m_CapInvalidPulseTestTimeValue, m_MsgPulseTestTimeValueOutOfRange)
        Return False
      End If
    Else
      RaiseEvent ReportError(m_CapInvalidPulseTestTimeValue, m_MsgPulseTestTimeValueNotNumeric)
      Return False
    End If

    ' Reached only when no ReportError was raised.
    Return True
  End Function

#End Region

#Region "public Properties"
  ''' <summary>
  ''' Get the Function Code of the Simulation Ctrl
  ''' </summary>
  ''' <value>Functioncode</value>
  ''' <returns>Functioncode</returns>
  Public ReadOnly Property FunctionCode() As Integer Implements ISimulationCtrl.FunctionCode
    Get
      Return FUNCTION_CODE_PULSE_OUTPUT
    End Get
  End Property

  '''<summary>
  '''Return the simulation values
  '''</summary>
  '''<returns>array of simulation values</returns>
  ''' <remarks>
  '''</remarks>
  Public Function GetSimulationValues() As IKS.DTM.PrivateFunctions.IFunctionArgument() Implements ISimulationCtrl.GetSimulationValues
    ' The NumericUpDown limits keep this within 1..65536, so CInt cannot overflow.
    m_SimulationValues(PARAM_AMOUNT_PULSES).IntValue = CInt(nud_ValueNoOfPulses.Value)
    ' The text is parsed again rather than taken from the validation. If it never passed
    ' SimulationValuesValid, Double.Parse can throw here.
    m_SimulationValues(PARAM_TIME_PULSE_TEST).DoubleValue = Double.Parse(PrepareStringForParsing(tbx_ValuePulseTestTime.Text))
    Return m_SimulationValues
  End Function

  '''<summary>
  '''Sets the language of the labels
  '''</summary>
  '''<param name="a_Translator">Jaldeto translator object</param>
  '''<remarks>gets the language texts for the GUI elements from the DTM file.
  '''</remarks>
  Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ISimulationCtrl.SetLanguage
    lbl_NoOfPulses.Text = a_Translator.GetEntry(NAME_NO_OF_PULSES)
    lbl_PulseTestTime.Text = a_Translator.GetEntry(NAME_PULSE_TEST_TIME)
    btn_SetValue.Text = a_Translator.GetEntry(NAME_SIMULATION_SET_VALUE)

    m_CapInvalidPulseWidthValue = a_Translator.GetEntry(NAME_CAP_INVALID_PULSE_WIDTH_VALUE)
    m_MsgPulseWidthValueNotNumeric = a_Translator.GetEntry(NAME_MSG_PULSE_WIDTH_VALUE_NOT_NUMERIC)
    ' ToString uses the current culture, so 0.5 may appear as "0,5" in the message.
    m_MsgPulseWidthValueOutOfRange = a_Translator.GetEntry(NAME_MSG_PULSE_WIDTH_VALUE_OUT_OF_RANGE).Replace(TAG_MIN, PULSE_WIDTH_RANGE_MIN.ToString()).Replace(TAG_MAX, PULSE_WIDTH_RANGE_MAX.ToString())

    m_CapInvalidPulseTestTimeValue = a_Translator.GetEntry(NAME_CAP_INVALID_PULSE_TEST_TIME_VALUE)
    m_MsgPulseTestTimeValueNotNumeric = a_Translator.GetEntry(NAME_PULSE_TEST_TIME_VALUE_NOT_NUMERIC)
    m_MsgPulseTestTimeValueOutOfRange = a_Translator.GetEntry(NAME_PULSE_TEST_TIME_VALUE_OUT_OF_RANGE).Replace(TAG_MIN, PULSE_TEST_TIME_RANGE_MIN.ToString()).Replace(TAG_MAX, PULSE_TEST_TIME_RANGE_MAX.ToString())
  End Sub

  '''<summary>
  '''Event that will be triggered if the value changed
  '''</summary>
  '''<remarks>
  '''</remarks>
  Public Event SimulationValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISimulationCtrl.SimulationValueChanged

  '''<summary>
  '''Event that will be triggered if the content is invalid
  '''</summary>
  Public Event ReportError(ByVal a_ErrorMsgCaption As String, ByVal a_ErrorMsg As String) Implements ISimulationCtrl.ReportError

  '''<summary>
  ''' gets or sets the Simulation-Enable (allow changing the simulated output)
  '''</summary>
  Public Property SimulationEnabled() As Boolean Implements ISimulationCtrl.SimulationEnabled
    Get
      Return btn_SetValue.Enabled
    End Get
    Set(ByVal value As Boolean)
      ' The button's Enabled state is the only storage for this flag.
      btn_SetValue.Enabled = value
    End Set
  End Property
#End Region

#Region "public Eventhandler for Events on Controls"
  ''' <summary>
  ''' Eventhandler if control is resized
  ''' </summary>
  ''' <param name="sender"> </param>
  ''' <param name="e"> </param>
  Private Sub CSimulationFrequencyOutputCtrl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
  End Sub

  Private Sub btn_SetValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SetValue.Click
    ' SimulationValueChanged is raised only for valid input. Otherwise ReportError has already
    ' been raised and nothing else happens.
    If (SimulationValuesValid()) Then
      RaiseEvent SimulationValueChanged(Me, New EventArgs)
    End If
  End Sub
#End Region

End Class
