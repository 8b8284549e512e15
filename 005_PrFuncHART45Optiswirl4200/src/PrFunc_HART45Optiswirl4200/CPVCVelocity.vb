Option Explicit On 

Imports CommonCtrls.CTrendCurve
Imports JALDETO.GUI

Namespace PrFunc_HART45Optiswirl4200
Partial Public Class CPVCVelocity
    Inherits Global.PrFunc_HART45Optiswirl4200.PrFunc_HART45Optiswirl4200.CPVCVolumeFlowTrend


#Region " Component- Designer- generierter Code "

    ''' <summary>
    ''' Translation key used in SetLanguage. The English name set in MyInitialize is shown only
    ''' until a translator is applied.
    ''' </summary>
    Private Const NAME_VELOCITY As String = "Trend.Velocity"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region

    Protected Overrides Sub MyInitialize()

        ' initialize trendcontrol
        m_ControlName = "Velocity"
        ' This trend has one curve, so every AddValues call passes a one-element array and
        ' SetTrendNames gets one name.
        Dim TrendInfoArray(0) As TrendInfo

        TrendInfoArray(0).Name = m_ControlName
        TrendInfoArray(0).Color = Color.Black
        TrendInfoArray(0).Unit = "m/s"

        m_TrendCtrl = New CommonCtrls.CTrendCurve(TrendInfoArray)
        Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        ' Shows "none" until the first record supplies a unit code.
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
        m_ControlName = a_Translator.GetEntry(NAME_VELOCITY)

        ' Achsenbeschriftung übersetzen
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    Public Overrides Sub UpdateRecordingData()

        'alle TimedCurve- Kurven mengenabhängig aktualliseren
        'jetzt sind keine Flags zu checken, da alles übernommen werden ins Modell
        m_TrendCtrl.ResetPositionCursor()

        ' Only the newest record is appended per call. With empty storage only the cursor reset
        ' and the scroll take effect.
        If Not m_StorageManager.GetLatestData Is Nothing Then
            Dim t_TrendData As CTrendData
            t_TrendData = m_StorageManager.GetLatestData

            m_TrendCtrl.AddValues(t_TrendData.TimeStamp, New Double() {t_TrendData.MeasurementValues.VelocityValue})
            m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
            m_TrendCtrl.AutoScale()
            ' The unit follows each record's unit code, so a unit change relabels the axis for
            ' earlier points too, without converting them.
            m_TrendCtrl.UnitText = GetUnitText(t_TrendData.MeasurementValues.VelocityUnitCode)
            m_TrendCtrl.YAxisText = "[UNIT]"
        End If

        m_TrendCtrl.SetScrollbarToLastValue()

    End Sub

    Public Overrides Sub UpdateToSpecialData()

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

                ' m_LoadedIndexCount is the storage index of the next record to add. Example: 5
                ' indexes loaded and latest index 8 append records 5 to 8, which is four points. A
                ' missing record is skipped without adding a point.
                For idx = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex
                    If Not m_StorageManager.GetDataByIndex(idx) Is Nothing Then
                        TrendData = m_StorageManager.GetDataByIndex(idx)
                        m_TrendCtrl.AddValues(TrendData.TimeStamp, New Double() {TrendData.MeasurementValues.VelocityValue})
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = GetUnitText(TrendData.MeasurementValues.VelocityUnitCode)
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
