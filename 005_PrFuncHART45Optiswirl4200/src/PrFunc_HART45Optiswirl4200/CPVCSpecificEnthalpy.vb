' Shows specific enthalpy as one black trend curve in J/kg, built on the norm volume flow trend
' control. A record counts as valid only when its meter type is one of the three gross/net heat
' types, or when there is no record at all; otherwise the control is set not valid and nothing is
' appended. UpdateRecordingData appends only the latest record, while UpdateToSpecialData catches
' up on every storage index not yet plotted and then moves the position cursor. Both keep
' m_LoadedIndexCount, the next storage index to plot, and both use the m_TrendCtrl that
' MyInitialize creates.
Option Explicit On 

Imports CommonCtrls.CTrendCurve
Imports JALDETO.GUI

Namespace PrFunc_HART45Optiswirl4200
Partial Public Class CPVCSpecificEnthalpy
    Inherits Global.PrFunc_HART45Optiswirl4200.PrFunc_HART45Optiswirl4200.CPVCNormVolumeFlow

#Region " Component- Designer- generierter Code "

    ''' <summary>
    ''' Translation key used in SetLanguage for both the control name and the single trend name.
    ''' </summary>
    Private Const NAME_SPECIFIC_ENTHALPY As String = "Trend.SpecificEnthalpy"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' A missing record returns True, so the update methods still set the valid state and then skip
    ''' appending through their own null checks; any other meter type, for example plain volume,
    ''' returns False.
    ''' </summary>
    Protected Overrides Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean

        If a_TrendData Is Nothing Then
            Return True
        End If

        If a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHeat Or _
        a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHEat_DensByPres Or _
        a_TrendData.ConfigData.MeterType = CConfigData.eMeterType.GrossNetHEat_DensByPres_FAD Then
            Return True
        End If
        Return False
    End Function

    Protected Overrides Sub MyInitialize()

        ' initialize trendcontrol
        InitializeLabel()
        ' English default that SetLanguage later replaces with the translated text.
        m_ControlName = "Specific enthalpy"
        ' An upper bound of 0 gives exactly one curve, so every AddValues call passes a
        ' one-element array.
        Dim TrendInfoArray(0) As TrendInfo

        TrendInfoArray(0).Name = m_ControlName
        TrendInfoArray(0).Color = Color.Black
        TrendInfoArray(0).Unit = "J/kg"

        m_TrendCtrl = New CommonCtrls.CTrendCurve(TrendInfoArray)
        Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "J/kg"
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
        m_ControlName = a_Translator.GetEntry(NAME_SPECIFIC_ENTHALPY)

        ' Achsenbeschriftung übersetzen
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {a_Translator.GetEntry(NAME_SPECIFIC_ENTHALPY)})
    End Sub

    ''' <summary>
    ''' Live path: validity is judged on the latest record, the cursor is reset, that record is
    ''' appended and the view scrolls to the end.
    ''' </summary>
    Public Overrides Sub UpdateRecordingData()

        'alle TimedCurve- Kurven mengenabhängig aktualliseren
        'jetzt sind keine Flags zu checken, da alles übernommen werden ins Modell
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            SetValidState(True)
            m_TrendCtrl.ResetPositionCursor()

            If Not m_StorageManager.GetLatestData Is Nothing Then
                Dim t_TrendData As CTrendData
                t_TrendData = m_StorageManager.GetLatestData

                m_TrendCtrl.AddValues(t_TrendData.TimeStamp, New Double() {t_TrendData.MeasurementValues.SpecificEnthalpyValue})
                ' Example: latest index 7 sets the count to 8, so a later catch-up in
                ' UpdateToSpecialData starts at index 8 and does not add record 7 twice.
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
                ' The view is rescaled after each append, and the unit and axis texts are set
                ' again.
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = "J/kg"
                m_TrendCtrl.YAxisText = "[UNIT]"
            End If

            ' Runs even when there is no record, since it sits outside the null check.
            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            ' Nothing is appended and m_LoadedIndexCount stays unchanged while the value is
            ' invalid.
            SetValidState(False)
        End If
    End Sub


    ''' <summary>
    ''' Catch-up path: invalid records clear nothing, a current index of -1 empties the curve, and
    ''' otherwise missing indexes are appended before the cursor is placed.
    ''' </summary>
    Public Overrides Sub UpdateToSpecialData()

        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            SetValidState(True)
            ' -1 means there is no current position, so the curve is cleared and the count reset
            ' to 0; the next catch-up then reloads from index 0.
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

                    ' Appends from the first storage index not yet loaded up to the latest index.
                    ' Example: nothing loaded yet and latest index 2 add records 0, 1 and 2.
                    ' Missing records add no point.
                    For idx = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex
                        If Not m_StorageManager.GetDataByIndex(idx) Is Nothing Then
                            TrendData = m_StorageManager.GetDataByIndex(idx)
                            m_TrendCtrl.AddValues(TrendData.TimeStamp, New Double() {TrendData.MeasurementValues.SpecificEnthalpyValue})
                            m_TrendCtrl.AutoScale()
                            m_TrendCtrl.UnitText = "J/kg"
                            m_TrendCtrl.YAxisText = "[UNIT]"
                        End If
                    Next
                    ' Set past the latest index even when some records were missing, so missing
                    ' indexes are not tried again.
                    m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
                End If

                ' The cursor moves to the current storage index only after the catch-up has
                ' finished.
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
