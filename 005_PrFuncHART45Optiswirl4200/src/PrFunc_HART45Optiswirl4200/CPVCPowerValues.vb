Option Explicit On 
Option Strict On

Namespace PrFunc_HART45Optiswirl4200
''' <summary>
''' Gross and net power trend panel, drawn as two curves on one chart.
''' </summary>
Public Class CPVCPowerValues
    Inherits CPVCNormVolumeFlow

    Private Const NAME_POWER_VALUES As String = "Trend.PowerValues"
    Private Const NAME_GROSS_POWER As String = "Trend.GrossPower"
    Private Const NAME_NET_POWER As String = "Trend.NetPower"

    ''' <summary>
    ''' In VB, And binds tighter than Or, so the parentheses are required. The value is valid only
    ''' when the meter type is one of the three gross/net heat types and the fluid is Steam or the
    ''' medium is Water. A missing sample counts as valid.
    ''' </summary>
    Protected Overrides Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean
        If a_TrendData Is Nothing Then
            Return True
        End If

        If (a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHeat Or _
            a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHEat_DensByPres Or _
            a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHEat_DensByPres_FAD) And _
           (a_TrendData.ConfigData.FluidType = CConfigData.eFluidType.Steam Or _
            a_TrendData.ConfigData.MediumType = CConfigData.eMediumType.Water) Then

            Return True
        End If
        Return False
    End Function

    Protected Overrides Sub MyInitialize()
        InitializeLabel()

        m_ControlName = "PowerValues"
        ' The upper bound is 1, which gives two curves: index 0 is gross power and index 1 is net
        ' power.
        Dim arrInfo(1) As CommonCtrls.CTrendCurve.TrendInfo

        arrInfo(0) = New CommonCtrls.CTrendCurve.TrendInfo
        arrInfo(0).Name = "Gross power"
        arrInfo(0).Color = Color.Black
        arrInfo(0).Unit = "W"
        arrInfo(1) = New CommonCtrls.CTrendCurve.TrendInfo
        arrInfo(1).Name = "Net power"
        arrInfo(1).Color = Color.Blue
        arrInfo(1).Unit = "W"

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
        m_ControlName = a_Translator.GetEntry(NAME_POWER_VALUES)

        m_TrendCtrl.YAxisText = "[UNIT]"
        ' The name order has to match the TrendInfo order and the value order in AddValues: gross
        ' first, net second.
        m_TrendCtrl.SetTrendNames(New String() {a_Translator.GetEntry(NAME_GROSS_POWER), a_Translator.GetEntry(NAME_NET_POWER)})
    End Sub

    Public Overrides Sub UpdateRecordingData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            m_TrendCtrl.ResetPositionCursor()

            If m_StorageManager.GetLatestData() IsNot Nothing Then
                Dim data As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)

                ' The value order is gross, net, matching arrInfo.
                m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.GrossPowerValue, data.MeasurementValues.NetPowerValue})
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
                m_TrendCtrl.AutoScale()

                ' The unit text comes only from the gross power unit code. Both curves share this
                ' one axis label.
                m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.GrossPowerUnitCode)
                m_TrendCtrl.YAxisText = "[UNIT]"
            End If

            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)

            ' A current index of -1 means nothing is selected, so the chart is cleared.
            If m_StorageManager.GetCurrentIndex() = -1 Then
                m_TrendCtrl.Clear()
                m_LoadedIndexCount = 0
            Else
                ' Only indices from m_LoadedIndexCount (indexes already loaded) up to the
                ' latest index are appended, each as a gross/net pair.
                If m_StorageManager.GetLatestDataIndex() + 1 > m_LoadedIndexCount Then
                    For i As Integer = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex()
                        If m_StorageManager.GetDataByIndex(i) IsNot Nothing Then
                            Dim data As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)

                            m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.GrossPowerValue, data.MeasurementValues.NetPowerValue})
                            m_TrendCtrl.AutoScale()

                            m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.GrossPowerUnitCode)
                            m_TrendCtrl.YAxisText = "[UNIT]"
                        End If
                    Next i
                    m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
                End If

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
