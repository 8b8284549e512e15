' Plots the Reynolds number as one black curve with no unit. UnitText and YAxisText are kept
' empty, where the other views use unit codes and "[UNIT]". The class derives directly from
' CPVCVolumeFlowTrend and does no validity check, so the trend stays visible. Samples come from
' m_StorageManager. UpdateRecordingData appends the newest one, and UpdateToSpecialData catches up
' from m_LoadedIndexCount to the latest index before placing the cursor.
Option Explicit On 
Option Strict On

Namespace PrFunc_HART45Optiswirl4200
Public Class CPVCReynoldNo
    Inherits CPVCVolumeFlowTrend

    Private Const NAME_REYNOLDS_NO As String = "Trend.ReynoldsNumber"

    Protected Overrides Sub MyInitialize()
        m_ControlName = "Reynolds number"

        Dim arrInfo(0) As CommonCtrls.CTrendCurve.TrendInfo

        arrInfo(0) = New CommonCtrls.CTrendCurve.TrendInfo
        arrInfo(0).Name = m_ControlName
        arrInfo(0).Color = Color.Black
        arrInfo(0).Unit = "none"

        m_TrendCtrl = New CommonCtrls.CTrendCurve(arrInfo)
        Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        ' Both texts start empty because the value is dimensionless, so no unit code is looked up
        ' anywhere in this class.
        m_TrendCtrl.UnitText = ""
        m_TrendCtrl.YAxisText = ""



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
        m_ControlName = a_Translator.GetEntry(NAME_REYNOLDS_NO)

        ' This sets the axis text to "[UNIT]". The next recording or special update that appends a
        ' sample resets it to empty.
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    Public Overrides Sub UpdateRecordingData()
        m_TrendCtrl.ResetPositionCursor()

        If m_StorageManager.GetLatestData() IsNot Nothing Then
            Dim data As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)

            ' Only the newest sample is appended. If storage is empty, the plot is left unchanged
            ' and the scrollbar is still moved.
            m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.ReynoldsNoValue})
            ' Stores latest index + 1. For example, latest index 2 gives 3, so the catch-up loop
            ' would start at index 3.
            m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
            m_TrendCtrl.AutoScale()

            m_TrendCtrl.UnitText = ""
            m_TrendCtrl.YAxisText = ""
        End If

        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        ' A current index of -1 clears the plot and zeroes the loaded count, so the next catch-up
        ' begins at index 0.
        If m_StorageManager.GetCurrentIndex() = -1 Then
            m_TrendCtrl.Clear()
            m_LoadedIndexCount = 0
        Else
            ' Only indices from m_LoadedIndexCount (indexes already loaded) up to the
            ' latest index are appended. Empty storage entries are skipped.
            If m_StorageManager.GetLatestDataIndex() + 1 > m_LoadedIndexCount Then
                For i As Integer = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex()
                    ' Null entries add no point, yet the loaded count is advanced past them once
                    ' the loop ends.
                    If m_StorageManager.GetDataByIndex(i) IsNot Nothing Then
                        Dim data As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)

                        m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.ReynoldsNoValue})
                        m_TrendCtrl.AutoScale()

                        m_TrendCtrl.UnitText = ""
                        m_TrendCtrl.YAxisText = ""
                    End If
                Next i
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
            End If

            ' Placed after appending, so the cursor index refers to the fully loaded plot.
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
