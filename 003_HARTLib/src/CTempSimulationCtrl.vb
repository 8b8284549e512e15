' Provides a slider panel for choosing a simulation value inside a range of transducer limits. The
' slider position is divided by 100 and mapped linearly between the lower and upper limits. The
' result is shown in a text box, stored as SimulationValue and mirrored on CTempCtrl1. Setting a
' limit or unit property stores it and calls UpdateCtrl, which refreshes the unit labels, the
' limit boxes and the stored value. Listeners learn of a settled value through
' NewSimulationValueAvailable, which is raised on mouse or key release and after wheel moves.
Imports JALDETO.GUI

Partial Friend Class CTempSimulationCtrl
    Inherits UserControl

    Private Const NAME_MIN As String = "HARTLib.Min"
    Private Const NAME_MAX As String = "HARTLib.Max"
    Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"

    Public Sub New(ByVal a_parent As CTempSimulation, ByVal a_env As IKS.DTM.privatefunctions.IAppEnvironment)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_Parent = a_parent
        m_env = a_env
        MyInitialize()
    End Sub

    Private Sub MyInitialize()
        ' Defaults are written to the fields directly, not through the properties, so UpdateCtrl
        ' does not run during construction. The field initializers of 0.1 and -0.1 are replaced
        ' here by 100 and 0.
        Dim value As Double

        Me.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA

        'center the control
        CenterControl()

        'set default values
        m_UpperTransducerLimit = 100
        m_LowerTransducerLimit = 0
        m_UnitCode = 0
        m_UnitClass = 0
        m_SimulationValue = 0

        ' Uses the default limits assigned above.
        value = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value


        ' The format "0.###" shows at most three decimals, so 12.34567 appears as "12.346" and 25
        ' appears as "25".
        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)
        CTempCtrl1.Value = tbr_SimulationValue.Value
    End Sub

    Private Sub CenterControl()
        Dim XCoor As Integer
        Dim YCoor As Integer
        ' Centering example: a control 400 wide holding a panel 200 wide gives XCoor = 200 - 100 =
        ' 100. The same is done for the height.
        XCoor = CInt((Me.Width / 2) - (Panel1.Width / 2))
        YCoor = CInt((Me.Height / 2) - (Panel1.Height / 2))
        Panel1.Location = New System.Drawing.Point(XCoor, YCoor)
    End Sub

    Private Sub UpdateCtrl()
        Dim value As Double
        ' Worked example: with limits -50 and 150 and the slider at 25, value = -50 + 200 / 100 *
        ' 25 = 0.
        value = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value

        'update Units
        lbl_Unit1.Text = HART7.CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit2.Text = HART7.CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit3.Text = HART7.CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)

        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)
        ' The limit boxes show the parent's limits, while the computed value uses this control's
        ' own limit fields.
        tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
        tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)

        ' Stored unformatted, so SimulationValue returns full precision even though the text box
        ' is rounded.
        m_SimulationValue = value
    End Sub

    ''' <summary>
    ''' Turns both "," and "." into the current culture's decimal separator, so "1,5" and "1.5"
    ''' become the same string before parsing.
    ''' </summary>
    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        Dim strResult As String

        'copy the value
        strResult = a_str

        strResult = strResult.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        strResult = strResult.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

        Return strResult
    End Function

#Region "Properties"

    Private WithEvents m_Parent As CTempSimulation
    Private m_env As IKS.DTM.privatefunctions.IAppEnvironment
    Private m_UpperTransducerLimit As Double = 0.1
    Private m_LowerTransducerLimit As Double = -0.1
    Private m_UnitCode As Integer = 0
    Private m_UnitClass As Integer = 0
    Private m_SimulationValue As Double = 0.0
    Private m_NumberFormat As String = "0.###"

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
    End Sub

    <ComponentModel.Browsable(False)> _
    Public Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal Value As Double)
            ' Each setter refreshes immediately. Setting both limits in a row causes two
            ' refreshes, and the first one mixes one old limit with one new limit.
            m_UpperTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal Value As Double)
            m_LowerTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
        Set(ByVal Value As Integer)
            m_UnitCode = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
        Set(ByVal Value As Integer)
            m_UnitClass = Value
            UpdateCtrl()
        End Set
    End Property

    ''' <summary>
    ''' Changed only by the slider's ValueChanged handler and by UpdateCtrl. No setter exists.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property SimulationValue() As Double
        Get
            Return m_SimulationValue
        End Get
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Not raised from ValueChanged, so a drag yields one notification on release rather than one
    ''' per slider step.
    ''' </summary>
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)

#Region "event handling routines"

    Private Sub CFlowSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        CenterControl()
    End Sub

    ''' <summary>
    ''' Raised when the mouse is released, so a drag produces one notification. Wheel and
    ''' key changes to the slider raise it too.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.MouseUp, tbr_SimulationValue.KeyUp
        RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
    End Sub

    ' The slider raises MouseWheel before it moves, so the value is announced afterwards.
    Private Sub tbr_SimulationValue_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseWheel
        ' BeginInvoke posts the delegate to the control's message queue, so it runs only after the
        ' current wheel message has been processed.
        BeginInvoke(New MethodInvoker(Sub() RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)))
    End Sub

    ''' <summary>
    ''' Keeps the display, CTempCtrl1 and the stored value in step on every slider change, but
    ''' raises no event.
    ''' </summary>
    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        Dim value As Double
        value = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value

        CTempCtrl1.Value = tbr_SimulationValue.Value
        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)
        m_SimulationValue = value
    End Sub

#End Region

#End Region

End Class
