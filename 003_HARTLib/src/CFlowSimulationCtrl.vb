' Hosts a flow simulation panel where the user picks a simulated value between a lower and an
' upper transducer limit, either with a slider or by typing in a text box. The slider and the text
' box are kept in step through the stored value m_SimulationValue. When the user releases the
' slider, uses a key or the wheel, or leaves the text box with a valid entry, the control updates
' a pipe animation and raises NewSimulationValueAvailable. The unit labels and limit texts are
' refreshed whenever a limit or unit property is set, with the limit texts read from the parent
' object.
Partial Friend Class CFlowSimulationCtrl
#Region "Constants"
    ''' <summary>
    ''' Keys looked up in the translator by SetLanguage.
    ''' </summary>
    Private Const NAME_MIN As String = "HARTLib.Min"
    Private Const NAME_MAX As String = "HARTLib.Max"
    Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"
#End Region

#Region "Variables"
    Private WithEvents m_Parent As CFlowSimulation
    Private m_env As IKS.DTM.PrivateFunctions.IAppEnvironment
    Private m_UpperTransducerLimit As Double = 0.1
    Private m_LowerTransducerLimit As Double = -0.1
    Private m_UnitCode As Integer = 0
    Private m_UnitClass As Integer = 0
    Private m_SimulationValue As Double = 0.0
    ''' <summary>
    ''' Shows up to three decimals, so 0.12345 appears as "0.123" and 0.05 as "0.05".
    ''' </summary>
    Private m_NumberFormat As String = "0.###"
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised only when a value is committed, not on every slider tick.
    ''' </summary>
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Designer constructor, which skips MyInitialize and leaves m_Parent and m_env unset.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie die Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Public Sub New(ByVal a_Parent As CFlowSimulation, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie die Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

        ' Initialize
        m_Parent = a_Parent
        m_env = a_env
        ' Must come after InitializeComponent, because centering reads the size of Panel1.
        MyInitialize()
    End Sub
#End Region
#Region "Procedures"
    Private Sub MyInitialize()
        ' Erscheinungsbild
        Me.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA
        ' Im Fenster zentrieren
        CenterControl()
        ' Werte zurücksetzen
        m_UpperTransducerLimit = 0.1
        m_LowerTransducerLimit = -0.1
        m_UnitCode = 0
        m_UnitClass = 0
        m_SimulationValue = 0.0
    End Sub
    Private Sub CenterControl()
        Dim l_NewX As Integer = 0
        Dim l_NewY As Integer = 0
        ' For a control 400 wide and a panel 300 wide, this gives 400/2 - 300/2 = 50.
        l_NewX = CInt(Me.Width / 2 - Panel1.Width / 2)
        l_NewY = CInt(Me.Height / 2 - Panel1.Height / 2)
        Panel1.Location = New Point(l_NewX, l_NewY)
    End Sub
    Private Sub UpdateCtrl()
        ' All three unit labels show the same text, built from the current unit class and unit
        ' code.
        lbl_Unit1.Text = HART7.CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit2.Text = HART7.CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit3.Text = HART7.CUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        ' The limit texts come from the parent object, not from this control's own limit fields.
        tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
        tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)
    End Sub
    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        PrepareStringForParsing = a_str
        ' Both comma and dot are turned into the current culture's decimal separator, so "1,5" and
        ' "1.5" parse the same way.
        PrepareStringForParsing = PrepareStringForParsing.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        PrepareStringForParsing = PrepareStringForParsing.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Function
    Private Function IsSimValueValid() As Boolean
        If IsNumeric(tbx_SimulationValue.Text) Then
            Dim l_Value As Double
            l_Value = Double.Parse(PrepareStringForParsing(tbx_SimulationValue.Text))
            ' Both bounds are inclusive, so a value equal to either limit is accepted.
            If l_Value >= m_LowerTransducerLimit And l_Value <= m_UpperTransducerLimit Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Private Sub SetTrackBarValue(ByVal a_Value As Double)
        Dim l_CurrentTBRValue As Integer
        ' Maps the stored value onto the slider's 0..Maximum range. With limits -0.1..0.1 and
        ' Maximum 100, a value of 0.05 gives (0.05 + 0.1) / (0.2 / 100) = 75.
        l_CurrentTBRValue = CInt((m_SimulationValue - m_LowerTransducerLimit) / ((m_UpperTransducerLimit - m_LowerTransducerLimit) / tbr_SimulationValue.Maximum))
        tbr_SimulationValue.Value = l_CurrentTBRValue
    End Sub
    Public Sub ResetSimValue()
        ' Zero is clamped into the limits, so with limits 2..10 the reset value becomes 2.
        m_SimulationValue = 0.0
        ' Eventuell Grenzen über- bzw. unterschritten
        If m_SimulationValue < m_LowerTransducerLimit Then
            m_SimulationValue = m_LowerTransducerLimit
        ElseIf m_SimulationValue > m_UpperTransducerLimit Then
            m_SimulationValue = m_UpperTransducerLimit
        End If

        SetTrackBarValue(m_SimulationValue)
        CSimPipe1.StopAnimation()

    End Sub
    Public Sub StopAnimation()
        CSimPipe1.StopAnimation()
    End Sub
    Public Sub StartAnimation()
        SetAnimation()
    End Sub
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ' GUI-Texte
        lbl_SimValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
    End Sub
    Private Sub SetAnimation()
        ' The speed is a percentage of the limit on the value's own side. A value of 0.05 with an
        ' upper limit of 0.1 gives 50, and -0.05 with a lower limit of -0.1 also gives a positive
        ' 50.
        If m_SimulationValue = 0.0 Then
            CSimPipe1.StopAnimation()
        ElseIf m_SimulationValue > 0.0 Then
            ' Positive values run right to left and negative values run left to right.
            CSimPipe1.AnimationDirection = CommonCtrls.CSimPipe.eAnimationDirection.RTL
            CSimPipe1.AnimationVelocity = m_SimulationValue * 100 / m_UpperTransducerLimit
            CSimPipe1.StartAnimation()
        Else
            CSimPipe1.AnimationDirection = CommonCtrls.CSimPipe.eAnimationDirection.LTR
            CSimPipe1.AnimationVelocity = m_SimulationValue * 100 / m_LowerTransducerLimit
            CSimPipe1.StartAnimation()
        End If
    End Sub
    Private Sub RaiseNewSimulationValueEvent()
        RaiseEvent NewSimulationValueAvailable(Me, New System.EventArgs)
    End Sub
    Public Sub CenterPipeCtrl()
        Dim l_X As Integer
        Dim l_Y As Integer
        ' Centers the pipe horizontally inside Panel1 and keeps its vertical position.
        l_X = CInt(Panel1.Width / 2 - CSimPipe1.Width / 2)
        l_Y = CSimPipe1.Location.Y
        CSimPipe1.Location = New Point(l_X, l_Y)
    End Sub
#End Region

#Region "Properties"
    <System.ComponentModel.Browsable(False)> _
    Public Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_UpperTransducerLimit = value
            ' Setting a limit does not re-clamp the current simulation value or move the slider.
            UpdateCtrl()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_LowerTransducerLimit = value
            UpdateCtrl()
        End Set
    End Property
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
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SimulationValue() As Double
        Get
            Return m_SimulationValue
        End Get
    End Property
#End Region

#Region "Event handlers"
    Private Sub CFlowSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        CenterControl()
    End Sub
    ''' <summary>
    ''' Dragging updates the text continuously, but the animation and the owner's notification
    ''' wait for the mouse release, a key release or the wheel.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.MouseUp, tbr_SimulationValue.KeyUp
        ' Animation aktivieren
        SetAnimation()
        ' Event feuern
        RaiseNewSimulationValueEvent()
    End Sub
    ' The slider raises MouseWheel before it moves, so the value is announced afterwards.
    Private Sub tbr_SimulationValue_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseWheel
        ' Reuses the release handler, so a wheel step follows the same animate-and-notify path.
        BeginInvoke(New MethodInvoker(Sub() tbr_SimulationValue_MouseUp(sender, e)))
    End Sub
    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        ' SimulationValue setzen
        m_SimulationValue = m_LowerTransducerLimit + tbr_SimulationValue.Value * (m_UpperTransducerLimit - m_LowerTransducerLimit) / tbr_SimulationValue.Maximum
        ' Textbox anpassen
        tbx_SimulationValue.Text = m_SimulationValue.ToString(m_NumberFormat)
    End Sub
    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_SimulationValue.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Moving focus to the slider fires the text box's LostFocus handler, which commits or
            ' reverts the typed value.
            tbr_SimulationValue.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Non-numeric or out-of-range text is replaced by the last accepted value, so the text box
    ''' never keeps input that was rejected.
    ''' </summary>
    Private Sub tbx_SimulationValue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbx_SimulationValue.LostFocus
        If IsSimValueValid() Then
            ' Neuen Eingabewert übernehmen
            m_SimulationValue = Double.Parse(PrepareStringForParsing(tbx_SimulationValue.Text))
            ' Trackbar anpassen
            SetTrackBarValue(m_SimulationValue)
            ' Animation aktivieren
            SetAnimation()
            ' Event feuern
            RaiseNewSimulationValueEvent()
        Else
            ' Alten Wert wiederherstellen
            tbx_SimulationValue.Text = m_SimulationValue.ToString()
        End If
    End Sub

    Private Sub Panel1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.Resize
        ' Keeps the pipe centered whenever the panel is resized.
        CenterPipeCtrl()
    End Sub
#End Region

End Class
