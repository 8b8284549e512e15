' Plots process pressure as one black curve, with bar as the unit until a sample supplies its own.
' The samples come from m_StorageManager, and no validity check or warning label is used, since
' the class derives directly from CPVCVolumeFlowTrend. UpdateRecordingData appends only the newest
' sample, then records latest index + 1 in m_LoadedIndexCount. UpdateToSpecialData appends
' whatever lies between that count and the latest index and then places the cursor. MyInitialize
' must run before any other member, because it creates m_TrendCtrl.
Option Explicit On 
Option Strict On

Namespace PrFunc_HART45Optiswirl4200
Public Class CPVCPressure
    Inherits CPVCVolumeFlowTrend

    Private Const NAME_PRESSURE As String = "Trend.Pressure"

    Protected Overrides Sub MyInitialize()
        m_ControlName = "Pressure"
        Dim arrInfo(0) As CommonCtrls.CTrendCurve.TrendInfo

        arrInfo(0) = New CommonCtrls.CTrendCurve.TrendInfo
        arrInfo(0).Name = m_ControlName
        arrInfo(0).Color = Color.Black
        ' This unit is only the curve's initial unit; UnitText is replaced from the sample's unit
        ' code on each update.
        arrInfo(0).Unit = "bar"

        m_TrendCtrl = New CommonCtrls.CTrendCurve(arrInfo)
        Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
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
        ' The translated name drives the single curve name; the array length matches the one curve
        ' built in MyInitialize.
        m_ControlName = a_Translator.GetEntry(NAME_PRESSURE)

        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    Public Overrides Sub UpdateRecordingData()
        ' Recording mode clears the position cursor before a new sample is appended.
        m_TrendCtrl.ResetPositionCursor()

        If m_StorageManager.GetLatestData() IsNot Nothing Then
            Dim data As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)

            m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.PressureValue})
            ' Latest index 6 gives a count of 7, which is where UpdateToSpecialData would begin
            ' appending.
            m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
            m_TrendCtrl.AutoScale()

            m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.PressureUnitCode)
            m_TrendCtrl.YAxisText = "[UNIT]"
        End If

        ' Runs even when storage is empty, keeping the view at the newest end.
        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        ' -1 means no current position; the plot and the loaded count are reset so a later call
        ' reloads from index 0.
        If m_StorageManager.GetCurrentIndex() = -1 Then
            m_TrendCtrl.Clear()
            m_LoadedIndexCount = 0
        Else
            ' Only indices from m_LoadedIndexCount (indexes already loaded) up to the
            ' latest index are appended. Empty storage entries are skipped.
            If m_StorageManager.GetLatestDataIndex() + 1 > m_LoadedIndexCount Then
                For i As Integer = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex()
                    If m_StorageManager.GetDataByIndex(i) IsNot Nothing Then
                        Dim data As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)

                        m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.PressureValue})
                        ' The axis is rescaled after each appended sample, so a large backlog
                        ' rescales once per sample.
                        m_TrendCtrl.AutoScale()

                        m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.PressureUnitCode)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                Next i
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
            End If

            ' The cursor is set by storage index after any catch-up, also when nothing was
            ' appended.
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
        End If
    End Sub


    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
