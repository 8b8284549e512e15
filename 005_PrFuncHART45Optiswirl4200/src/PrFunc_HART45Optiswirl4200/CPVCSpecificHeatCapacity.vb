Option Explicit On 

Imports CommonCtrls.CTrendCurve
Imports JALDETO.GUI

Namespace PrFunc_HART45Optiswirl4200
Partial Public Class CPVCSpecificHeatCapacity
    Inherits Global.PrFunc_HART45Optiswirl4200.PrFunc_HART45Optiswirl4200.CPVCSpecificEnthalpy

#Region " Component- Designer- generierter Code "

    Private Const NAME_SPECIFIC_HEAT_CAPACITY As String = "Trend.SpecificHeatCapacity"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region

    Protected Overrides Sub MyInitialize()

        ' initialize trendcontrol
        InitializeLabel()
        m_ControlName = "Specific heat capacity"
        Dim TrendInfoArray(0) As TrendInfo

        TrendInfoArray(0).Name = m_ControlName
        TrendInfoArray(0).Color = Color.Black
        TrendInfoArray(0).Unit = "J/(kg*K)"

        m_TrendCtrl = New CommonCtrls.CTrendCurve(TrendInfoArray)
        Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        ' The unit is fixed and the record's unit code is never read.
        m_TrendCtrl.UnitText = "J/(kg*K)"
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
        m_ControlName = a_Translator.GetEntry(NAME_SPECIFIC_HEAT_CAPACITY)

        ' Achsenbeschriftung übersetzen
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {a_Translator.GetEntry(NAME_SPECIFIC_HEAT_CAPACITY)})
    End Sub

    ''' <summary>
    ''' Validity comes from CPVCSpecificEnthalpy, so this trend is unavailable for the same meter
    ''' types. Only the newest record is checked, and empty storage counts as valid.
    ''' </summary>
    Public Overrides Sub UpdateRecordingData()

        'alle TimedCurve- Kurven mengenabhängig aktualliseren
        'jetzt sind keine Flags zu checken, da alles übernommen werden ins Modell
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            ' The cursor is reset only while the value is valid. Otherwise the chart is left
            ' unchanged.
            m_TrendCtrl.ResetPositionCursor()

            If Not m_StorageManager.GetLatestData() Is Nothing Then
                Dim t_TrendData As CTrendData
                t_TrendData = m_StorageManager.GetLatestData

                m_TrendCtrl.AddValues(t_TrendData.TimeStamp, New Double() {t_TrendData.MeasurementValues.SpecificHeatCapacityValue})
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = "J/(kg*K)"
                m_TrendCtrl.YAxisText = "[UNIT]"
            End If

            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            ' Nothing is appended while invalid. Records skipped meanwhile can be added later by
            ' UpdateToSpecialData, which starts at the first index not yet loaded.
            SetValidState(False)
        End If
    End Sub

    Public Overrides Sub UpdateToSpecialData()

        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            ' -1 means there is no current record, so the curve is emptied.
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

                    ' m_LoadedIndexCount is the storage index of the next record. Example: 10
                    ' indexes loaded and latest index 12 append three points.
                    For idx = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex
                        If Not m_StorageManager.GetDataByIndex(idx) Is Nothing Then
                            TrendData = m_StorageManager.GetDataByIndex(idx)
                            m_TrendCtrl.AddValues(TrendData.TimeStamp, New Double() {TrendData.MeasurementValues.SpecificHeatCapacityValue})
                            m_TrendCtrl.AutoScale()
                            m_TrendCtrl.UnitText = "J/(kg*K)"
                            m_TrendCtrl.YAxisText = "[UNIT]"
                        End If
                    Next
                    m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
                End If

                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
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
