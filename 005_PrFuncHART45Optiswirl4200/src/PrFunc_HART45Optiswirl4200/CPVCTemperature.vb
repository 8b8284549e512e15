' Plots two temperature curves, Temperature 1 in black and Temperature 2 in blue, on one axis
' whose unit text follows the first temperature's unit code. Unlike the heat controls, no validity
' check is made, so every record found is appended. The second curve is shown only when the
' record's meter type is one of the three gross/net heat types, and this is decided again for each
' appended record. UpdateRecordingData appends the latest record, UpdateToSpecialData catches up
' from m_LoadedIndexCount to the latest storage index, and both keep that count.
Option Explicit On 

Imports CommonCtrls.CTrendCurve
Imports JALDETO.GUI

Namespace PrFunc_HART45Optiswirl4200
Partial Public Class CPVCTemperature
    Inherits Global.PrFunc_HART45Optiswirl4200.PrFunc_HART45Optiswirl4200.CPVCVolumeFlowTrend

#Region " Component- Designer- generierter Code "

    ''' <summary>
    ''' SetLanguage appends " 1" and " 2" to this key's translation to name the two curves.
    ''' </summary>
    Private Const NAME_TEMPERATURE As String = "Trend.Temperature"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Same three meter types that the heat controls treat as valid; a_TrendData must not be
    ''' Nothing, and both callers check this first.
    ''' </summary>
    Private Function IsTemp2Available(ByVal a_TrendData As CTrendData) As Boolean
        Return (a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHeat Or _
               a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHEat_DensByPres Or _
               a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHEat_DensByPres_FAD)
    End Function

    Protected Overrides Sub MyInitialize()

        ' initialize trendcontrol
        m_ControlName = "Temperature"
        ' An upper bound of 1 gives two curves: index 0 takes Temp1Value and index 1 takes
        ' Temp2Value, and every AddValues array must keep this order.
        Dim TrendInfoArray(1) As TrendInfo

        TrendInfoArray(0).Name = "Temperature 1"
        TrendInfoArray(0).Color = Color.Black
        TrendInfoArray(0).Unit = "K"

        TrendInfoArray(1).Name = "Temperature 2"
        TrendInfoArray(1).Color = Color.Blue
        TrendInfoArray(1).Unit = "K"

        m_TrendCtrl = New CommonCtrls.CTrendCurve(TrendInfoArray)
        Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        ' Placeholder until the first appended record sets the unit from Temp1UnitCode.
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub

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
    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ' No label text is set here, since this control never calls SetValidState.
        m_ControlName = a_Translator.GetEntry(NAME_TEMPERATURE)

        ' Achsenbeschriftung übersetzen
        m_TrendCtrl.YAxisText = "[UNIT]"
        ' Example: a translation "Temperatur" yields the names "Temperatur 1" and "Temperatur 2".
        m_TrendCtrl.SetTrendNames(New String() {a_Translator.GetEntry(NAME_TEMPERATURE) & " 1", _
                                                a_Translator.GetEntry(NAME_TEMPERATURE) & " 2"})
    End Sub

    ''' <summary>
    ''' Live path without a validity check: the cursor is reset, the latest record is appended and
    ''' the view scrolls to the end.
    ''' </summary>
    Public Overrides Sub UpdateRecordingData()
        'alle TimedCurve- Kurven mengenabhängig aktualliseren
        'jetzt sind keine Flags zu checken, da alles übernommen werden ins Modell
        m_TrendCtrl.ResetPositionCursor()

        If Not m_StorageManager.GetLatestData Is Nothing Then
            Dim t_TrendData As CTrendData
            t_TrendData = m_StorageManager.GetLatestData

            m_TrendCtrl.AddValues(t_TrendData.TimeStamp, New Double() {t_TrendData.MeasurementValues.Temp1Value, _
                              t_TrendData.MeasurementValues.Temp2Value})
            ' Example: latest index 4 sets the count to 5, so a catch-up does not append record 4
            ' again.
            m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1

            m_TrendCtrl.AutoScale()
            ' Only Temp1UnitCode sets the axis unit; the second curve shares this text.
            m_TrendCtrl.UnitText = GetUnitText(t_TrendData.MeasurementValues.Temp1UnitCode)
            m_TrendCtrl.YAxisText = "[UNIT]"

            ' Temp2Value is appended in every case; this only hides or shows curve 1.
            If IsTemp2Available(t_TrendData) Then
                m_TrendCtrl.SingleTrendVisible(1) = True
            Else
                m_TrendCtrl.SingleTrendVisible(1) = False
            End If
        End If

        ' Runs even when there is no record, since it sits outside the null check.
        m_TrendCtrl.SetScrollbarToLastValue()

    End Sub

    Public Overrides Sub UpdateToSpecialData()

        ' -1 means there is no current position: the curve is cleared and the count reset, so the
        ' next catch-up reloads from index 0.
        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendCtrl.Clear()
            m_LoadedIndexCount = 0
        Else
            ' check if we need to add some values
            If m_StorageManager.GetLatestDataIndex + 1 > m_LoadedIndexCount Then
                'we need to add some data
                ' idx = index of data in storage
                Dim TrendData As CTrendData
                Dim idx As Integer

                ' Appends storage records from index m_LoadedIndexCount up to the latest. Example:
                ' 3 indexes loaded and latest index 4 add records 3 and 4.
                For idx = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex
                    ' A missing record adds no point and leaves the visibility of the second curve
                    ' as it was.
                    If Not m_StorageManager.GetDataByIndex(idx) Is Nothing Then
                        TrendData = m_StorageManager.GetDataByIndex(idx)

                        m_TrendCtrl.AddValues(TrendData.TimeStamp, New Double() {TrendData.MeasurementValues.Temp1Value, _
                                          TrendData.MeasurementValues.Temp2Value})
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = GetUnitText(TrendData.MeasurementValues.Temp1UnitCode)
                        m_TrendCtrl.YAxisText = "[UNIT]"

                        ' Within one catch-up, the last non-missing record decides whether the
                        ' second curve stays visible.
                        If IsTemp2Available(TrendData) Then
                            m_TrendCtrl.SingleTrendVisible(1) = True
                        Else
                            m_TrendCtrl.SingleTrendVisible(1) = False
                        End If
                    End If
                Next
                ' Set past the latest index even when records were skipped, so missing indexes are
                ' not tried again.
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1

            End If

            ' The cursor moves to the current storage index only after all pending records are
            ' appended.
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
