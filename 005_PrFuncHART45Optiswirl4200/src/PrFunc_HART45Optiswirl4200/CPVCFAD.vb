' Draws one trend curve of the FAD measurement value, with m3/h as the unit until a sample
' supplies its own. The curve is shown only while the configuration reports air as the medium and
' the FAD heat meter type; otherwise the red label from CPVCNormVolumeFlow takes its place. The
' label, SetValidState and the next/previous navigation come from that base class. The base
' navigation calls IsMeasuredValueValid, so this class's stricter check also gates those moves.
' Both update paths read samples from m_StorageManager and share m_LoadedIndexCount, so a special
' update starts after the indexes that recording already marked as loaded.
Option Explicit On 
Option Strict On

Namespace PrFunc_HART45Optiswirl4200
Public Class CPVCFAD
    Inherits CPVCNormVolumeFlow

    Private Const NAME_FAD As String = "Trend.FAD"


    ''' <summary>
    ''' A missing sample passes, so an empty storage shows the empty trend rather than the label.
    ''' Medium Air with any other meter type, or the FAD meter type with any other medium, returns
    ''' False.
    ''' </summary>
    Protected Overrides Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean
        If a_TrendData Is Nothing Then
            Return True
        End If

        ' VB And evaluates both sides, so ConfigData is read twice and must be set whenever a
        ' sample exists.
        If a_TrendData.ConfigData.MediumType = CConfigData.eMediumType.Air And a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHEat_DensByPres_FAD Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' InitializeLabel comes first because this override replaces the base MyInitialize, and
    ''' SetLanguage and SetValidState later dereference lbl_ValueNotValid.
    ''' </summary>
    Protected Overrides Sub MyInitialize()
        InitializeLabel()

        m_ControlName = "FAD"

        Dim arrInfo(0) As CommonCtrls.CTrendCurve.TrendInfo

        arrInfo(0) = New CommonCtrls.CTrendCurve.TrendInfo
        arrInfo(0).Name = m_ControlName
        arrInfo(0).Color = Color.Black
        arrInfo(0).Unit = "m3/h"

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
        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)

        ' m_ControlName receives the translation, and the curve name below reads the same key
        ' again, so both always agree.
        m_ControlName = a_Translator.GetEntry(NAME_FAD)

        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {a_Translator.GetEntry(NAME_FAD)})
    End Sub

    Public Overrides Sub UpdateRecordingData()
        ' Validity depends on the newest sample's configuration. Only that newest sample is
        ' appended, even if several arrived since the last call.
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)

            m_TrendCtrl.ResetPositionCursor()

            If m_StorageManager.GetLatestData() IsNot Nothing Then
                Dim data As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)

                m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.FADValue})
                ' Every index up to the latest now counts as loaded, although only one sample was
                ' added. For example, latest index 9 sets the count to 10, so a following
                ' UpdateToSpecialData with latest index 9 appends nothing.
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
                m_TrendCtrl.AutoScale()

                ' The displayed unit follows the unit code of the sample just added, so a device
                ' unit change shows up on the next update.
                m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.FADUnitCode)
                m_TrendCtrl.YAxisText = "[UNIT]"
            End If

            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        ' Validity is again taken from the latest sample, not from the sample at the current index
        ' that the cursor is moved to.
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)

            ' A current index of -1 empties the plot and resets the loaded count together, so the
            ' next special update reloads from index 0.
            If m_StorageManager.GetCurrentIndex() = -1 Then
                m_TrendCtrl.Clear()
                m_LoadedIndexCount = 0
            Else
                ' Only the storage indexes not yet loaded are appended. For example, with 5 indexes
                ' loaded and latest index 7, indices 5, 6 and 7 are added.
                If m_StorageManager.GetLatestDataIndex() + 1 > m_LoadedIndexCount Then
                    For i As Integer = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex()
                        ' Null slots are skipped, but the count below still moves past them, so
                        ' they are not retried later.
                        If m_StorageManager.GetDataByIndex(i) IsNot Nothing Then
                            Dim data As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)

                            m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.FADValue})
                            m_TrendCtrl.AutoScale()

                            m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.FADUnitCode)
                            m_TrendCtrl.YAxisText = "[UNIT]"
                        End If
                    Next i
                    m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
                End If

                ' The cursor is moved on every valid special update, even when nothing new was
                ' appended.
                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
            End If
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
