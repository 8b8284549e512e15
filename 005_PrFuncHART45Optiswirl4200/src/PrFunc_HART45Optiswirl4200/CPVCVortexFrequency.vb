' Shows vortex frequency instead of volume flow, reusing the base class's storage binding, shared
' settings wiring and unit lookup. The overrides swap the value and unit code read from each
' CTrendData and start the curve with unit "Hz". They also report no settings control or name and
' keep the control hidden at start. Loading and cursor movement follow the base logic step for
' step.
Namespace PrFunc_HART45Optiswirl4200
Partial Public Class CPVCVortexFrequency
    Inherits CPVCVolumeFlowTrend

    Private Const NAME_VORTEX_FREQUENCY = "Trend.VortexFrequency"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The base constructor calls MyInitialize, so through virtual dispatch this override builds
    ''' the curve before this class's constructor body runs. It overwrites m_ControlName, which the
    ''' base field initializer set to "Volume flow".
    ''' </summary>
    Protected Overrides Sub MyInitialize()
        Dim trendNames() As CommonCtrls.CTrendCurve.TrendInfo

        m_ControlName = "Vortex frequency"
        ReDim trendNames(0)
        trendNames(0).Name = m_ControlName
        trendNames(0).Color = Drawing.Color.Black
        trendNames(0).Unit = "Hz"

        m_TrendCtrl = New CommonCtrls.CTrendCurve(trendNames)
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub

    ''' <summary>
    ''' Returns Nothing, so no settings panel is offered. SetStorageManager still takes or creates a
    ''' shared settings control and applies its settings to the curve.
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Translates only the series name. The group and configuration names keep their untranslated
    ''' start values, and the settings control's captions are left as they are.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        m_ControlName = a_Translator.GetEntry(NAME_VORTEX_FREQUENCY)

        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    Public Overrides Sub UpdateRecordingData()
        m_TrendCtrl.ResetPositionCursor()

        If Not m_StorageManager.GetLatestData Is Nothing Then
            Dim theData As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)
            m_TrendCtrl.AddValues(theData.TimeStamp, New Double() {theData.MeasurementValues.VortexFreqValue})
            m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = GetUnitText(theData.MeasurementValues.VortexFreqUnitCode)
            m_TrendCtrl.YAxisText = "[UNIT]"
        End If

        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    ''' <summary>
    ''' Same incremental loading as the base: a current index of -1 clears the curve, otherwise
    ''' indexes from the loaded count up to the latest are appended, with vortex frequency values
    ''' and their unit codes.
    ''' </summary>
    Public Overrides Sub UpdateToSpecialData()
        If m_StorageManager.GetCurrentIndex() = -1 Then
            m_TrendCtrl.Clear()
            m_LoadedIndexCount = 0
        Else
            If m_StorageManager.GetLatestDataIndex + 1 > m_LoadedIndexCount Then
                For i As Int32 = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex
                    If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                        Dim theData As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                        m_TrendCtrl.AddValues(theData.TimeStamp, New Double() {theData.MeasurementValues.VortexFreqValue})
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = GetUnitText(theData.MeasurementValues.VortexFreqUnitCode)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                Next
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
            End If

            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        End If
    End Sub

    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
End Namespace
