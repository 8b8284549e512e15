' Plots normalized volume flow, with Nm3/h as the unit until a sample supplies its own, but only
' while the newest sample's configuration reports a gas fluid type. Otherwise a centred red label
' replaces the trend. CPVCFAD and CPVCPowerValues inherit the label, its centring, SetValidState
' and the gated next/previous navigation, and they override IsMeasuredValueValid with their own
' rules. Each update first judges validity, then toggles the trend and label through
' SetValidState, and only a valid state appends samples. m_LoadedIndexCount records how many
' storage indexes count as loaded; recording sets it to latest + 1, and a special update appends
' from it onward.
Option Explicit On 
Option Strict On

Namespace PrFunc_HART45Optiswirl4200

Public Class CPVCNormVolumeFlow
    Inherits CPVCVolumeFlowTrend

    Private Const NAME_NORM_VOLUME_FLOW As String = "Trend.NormVolumeFlow"
    ''' <summary>
    ''' Protected so that derived views can use the same translation key for their label text.
    ''' </summary>
    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"

    ''' <summary>
    ''' Created only by InitializeLabel. Any subclass that overrides MyInitialize must call
    ''' InitializeLabel before SetLanguage, SetValidState or a resize touch this field.
    ''' </summary>
    Protected lbl_ValueNotValid As Label

    ''' <summary>
    ''' Checks if current measured value is valid
    ''' </summary>
    ''' <param name="a_TrendData">trend data, which contains configuration data</param>
    ''' <returns>TRUE if measured value is valid</returns>
    Protected Overridable Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean
        ' The base rule accepts Gas, WetGas and GasMixture fluid types, and any other fluid type
        ' returns False.
        If a_TrendData Is Nothing Then
            'if value is null, don't check
            Return True
        End If

        If a_TrendData.ConfigData.FluidType = CConfigData.eFluidType.Gas Or _
           a_TrendData.ConfigData.FluidType = CConfigData.eFluidType.WetGas Or _
           a_TrendData.ConfigData.FluidType = CConfigData.eFluidType.GasMixture Then

            Return True
        End If
        Return False
    End Function

    Protected Sub InitializeLabel()
        ' The label keeps a fixed 150 x 40 size, with AutoSize off, so CenterLabel can compute its
        ' position from that size.
        lbl_ValueNotValid = New Label()
        lbl_ValueNotValid.ForeColor = Color.Red
        lbl_ValueNotValid.BackColor = Color.White
        lbl_ValueNotValid.AutoSize = False
        lbl_ValueNotValid.Size = New Size(150, 40)
        lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter

        ' Centring runs before the label is added and again on every Resize, since the label is
        ' not docked.
        CenterLabel()

        Me.Controls.Add(lbl_ValueNotValid)
    End Sub

    Protected Sub CenterLabel()
        ' Divisions are floating point and CType rounds to the nearest integer, with halves going
        ' to the even value. For example, Width 401 gives 200.5 - 75 = 125.5, which becomes 126,
        ' and Height 300 gives 150 - 20 = 130.
        lbl_ValueNotValid.Location = New Point(CType(Width / 2 - lbl_ValueNotValid.Width / 2, Integer), _
                                               CType(Height / 2 - lbl_ValueNotValid.Height / 2, Integer))
    End Sub

    Protected Sub SetValidState(ByVal a_Valid As Boolean)
        ' The trend and the label are always shown in opposite states, so exactly one of them is
        ' visible after any call.
        m_TrendCtrl.Visible = a_Valid
        lbl_ValueNotValid.Visible = Not a_Valid
    End Sub

    Protected Overrides Sub MyInitialize()
        ' The label is set up before the trend control, so lbl_ValueNotValid exists before any
        ' later member uses it.
        InitializeLabel()

        m_ControlName = "Normalized volume flow"
        Dim arrInfo(0) As CommonCtrls.CTrendCurve.TrendInfo

        arrInfo(0) = New CommonCtrls.CTrendCurve.TrendInfo
        arrInfo(0).Name = m_ControlName
        arrInfo(0).Color = Color.Black
        arrInfo(0).Unit = "Nm3/h"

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
        ' The label text and the curve name are both set here, which requires MyInitialize to have
        ' created both controls already.
        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)
        m_ControlName = a_Translator.GetEntry(NAME_NORM_VOLUME_FLOW)

        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    Public Overrides Sub UpdateRecordingData()
        ' Validity is judged from the newest sample's configuration. The overridable call picks
        ' the derived class's rule when one exists.
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)

            m_TrendCtrl.ResetPositionCursor()

            If m_StorageManager.GetLatestData() IsNot Nothing Then
                Dim data As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)

                m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.NormVolumeFlowValue})
                ' Every index up to the latest now counts as loaded, although only one sample was
                ' appended. For example, latest index 9 sets the count to 10.
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
                m_TrendCtrl.AutoScale()

                ' The displayed unit follows the unit code of the sample just appended.
                m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.NormVolumeFlowUnitCode)
                m_TrendCtrl.YAxisText = "[UNIT]"
            End If

            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            SetValidState(False)
        End If

    End Sub

    Public Overrides Sub UpdateToNextData()
        ' Navigation goes to the base implementation only while the newest sample is valid;
        ' otherwise only the label is shown.
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            MyBase.UpdateToNextData()
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides Sub UpdateToPreviousData()
        ' This uses the same gate as forward navigation, and it also checks the latest sample
        ' rather than the one the view moves to.
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            MyBase.UpdateToPreviousData()
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        ' Validity is again taken from the latest sample, not from the sample at the current
        ' index.
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)

            ' A current index of -1 empties the plot and resets the loaded count, so a later
            ' special update reloads from index 0.
            If m_StorageManager.GetCurrentIndex() = -1 Then
                m_TrendCtrl.Clear()
                m_LoadedIndexCount = 0
            Else
                ' Only the storage indexes not yet loaded are appended. For example, with 3 indexes
                ' loaded and latest index 4, indices 3 and 4 are added.
                If m_StorageManager.GetLatestDataIndex() + 1 > m_LoadedIndexCount Then
                    For i As Integer = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex()
                        ' Null slots are skipped, and the count set after the loop still moves
                        ' past them, so they are never retried.
                        If m_StorageManager.GetDataByIndex(i) IsNot Nothing Then
                            Dim data As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)

                            m_TrendCtrl.AddValues(data.TimeStamp, New Double() {data.MeasurementValues.NormVolumeFlowValue})
                            m_TrendCtrl.AutoScale()

                            m_TrendCtrl.UnitText = GetUnitText(data.MeasurementValues.NormVolumeFlowUnitCode)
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

    ''' <summary>
    ''' The label is not docked, so it would drift off centre when the control is resized unless it
    ''' is repositioned here.
    ''' </summary>
    Private Sub CPVCNormVolumeFlow_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        CenterLabel()
    End Sub

End Class
End Namespace
