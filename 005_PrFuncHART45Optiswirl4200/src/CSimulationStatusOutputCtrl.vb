Imports JALDETO.GUI

Partial Friend Class CSimulationStatusOutputCtrl
  Implements ISimulationCtrl

#Region "Constants"
  ''' <summary>
  ''' Value returned by FunctionCode for this panel.
  ''' </summary>
  Private Const FUNCTION_CODE_STATUS_OUTPUT As Integer = 23

  'Position der Simulation Parameter
  Private Const PARAM_OUTPUT_LEVEL As Integer = 0

  'Namen der Translations
  Private Const NAME_HIGH As String = "SimulationHigh"
  Private Const NAME_LOW As String = "SimulationLow"
  Private Const NAME_LEVEL As String = "SimulationLevel"
#End Region

#Region "private memebervariables"
  Private m_SimulationValues() As IKS.DTM.PrivateFunctions.IFunctionArgument
  Private m_SimulationEnabled As Boolean = False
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
    MyInitialize(a_SimulationValues)
  End Sub
#End Region

#Region "private Methods"

  '''<summary>
  '''Init other Membervariables
  '''</summary>
  '''<remarks>
  '''</remarks>
  Private Sub MyInitialize(ByVal a_SimulationValues() As IKS.DTM.PrivateFunctions.IFunctionArgument)
    m_SimulationValues = a_SimulationValues
    ' This raises SelectedIndexChanged during construction, before any outside handler can be
    ' attached.
    cbx_SimulationValue.SelectedIndex = 0
    CenterCtrl()
  End Sub

  '''<summary>
  '''Sets Panel in the Middle of the Controlfield
  '''</summary>
  '''<remarks>
  '''</remarks>
  Private Sub CenterCtrl()
    Dim l_PosLeft As Integer = CType((Me.Width / 2) - (Panel1.Width / 2), Integer)
    Dim l_PosTop As Integer = CType((Me.Height / 2) - (Panel1.Height / 2), Integer)
    Panel1.Location = New Point(l_PosLeft, l_PosTop)
  End Sub
#End Region

#Region "Eventhandler for Events on Controls"

  Private Sub CSimulationStatusOutputCtrl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
  End Sub

  ''' <summary>
  ''' Every selection change, including the restore in SetLanguage, raises SimulationValueChanged
  ''' regardless of SimulationEnabled.
  ''' </summary>
  Private Sub cbx_SimulationValue_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_SimulationValue.SelectedIndexChanged
    RaiseEvent SimulationValueChanged(Me, New EventArgs)
  End Sub
#End Region

#Region "Public Functions and Properties"
  '''<summary>
  '''Return the simulation values
  '''</summary>
  '''<returns>array of simulation values</returns>
  ''' <remarks>
  '''</remarks>
  Public Function GetSimulationValues() As IKS.DTM.PrivateFunctions.IFunctionArgument() Implements ISimulationCtrl.GetSimulationValues
    ' The selected index is the level: 0 = low, 1 = high, following the item order.
    m_SimulationValues(PARAM_OUTPUT_LEVEL).IntValue = cbx_SimulationValue.SelectedIndex
    Return m_SimulationValues
  End Function

  '''<summary>
  '''Sets the language of the labels
  '''</summary>
  '''<param name="a_Translator">Jaldeto translator object</param>
  '''<remarks>gets the language texts for the GUI elements from the DTM file.
  '''</remarks>
  Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ISimulationCtrl.SetLanguage
    ' Saved because Items.Clear drops the selection. Restoring it below raises
    ' SelectedIndexChanged and so SimulationValueChanged.
    Dim l_SelectedIndex As Integer = cbx_SimulationValue.SelectedIndex

    lbl_Value.Text = a_Translator.GetEntry(NAME_LEVEL)
    cbx_SimulationValue.Items.Clear()
    ' Low must be added before High to keep 0 = low and 1 = high.
    cbx_SimulationValue.Items.Add(a_Translator.GetEntry(NAME_LOW))
    cbx_SimulationValue.Items.Add(a_Translator.GetEntry(NAME_HIGH))
    cbx_SimulationValue.SelectedIndex = l_SelectedIndex
  End Sub

  '''<summary>
  '''Event that will be triggered if the value changed
  '''</summary>
  '''<remarks>
  '''</remarks>
  Public Event SimulationValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements ISimulationCtrl.SimulationValueChanged

  Public ReadOnly Property FunctionCode() As Integer Implements ISimulationCtrl.FunctionCode
    Get
      Return FUNCTION_CODE_STATUS_OUTPUT
    End Get
  End Property

  '''<summary>
  '''Event that will be triggered if the content is invalid
  '''</summary>
  Public Event ReportError(ByVal a_ErrorMsgCaption As String, ByVal a_ErrorMsg As String) Implements ISimulationCtrl.ReportError

  '''<summary>
  ''' gets or sets the Simulation-Enable (allow changing the simulated output)
  '''</summary>
  Public Property SimulationEnabled() As Boolean Implements ISimulationCtrl.SimulationEnabled
    Get
      Return m_SimulationEnabled
    End Get
    Set(ByVal value As Boolean)
      ' Only stored and returned. Nothing else in this class reads it.
      m_SimulationEnabled = value
    End Set
  End Property
#End Region

End Class
