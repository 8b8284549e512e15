Namespace PrFunc_HART45Optiswirl4200

''' <summary>
''' Density trend view. It reuses the volume-flow trend base and overrides setup, live update and
''' replay so that one curve plots DensityValue in the unit named by DensityUnitCode.
''' </summary>
Public Class CPVCDensity
    Inherits CPVCVolumeFlowTrend


#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#End Region

    'Language-depending Strings
    Private Const NAME_DENSITY As String = "Trend.Density"

    Protected Overrides Sub MyInitialize()
        ' This name is used as the curve name until SetLanguage replaces it with the translated
        ' entry.
        m_ControlName = "Density"

        'CommonCtrls.CTrendCurve is a graphics-Element for viewing a Graphic Trend
        'It contains some properties like line colors for up to 4 Trends
        'with names, a unit and a y-axis text. Also some functions are implemented,
        'like automatic scaling of Y-Axis and storing Values with or without Timestamp
        'depending on the usage of the storage Module
        'Therefore the properties should be initialized to the desired values.
        Dim initData(0) As CommonCtrls.CTrendCurve.TrendInfo
        ' Exactly one trend is defined, so every value array passed to AddValues and SetTrendNames
        ' must have one element.
        initData(0) = New CommonCtrls.CTrendCurve.TrendInfo
        initData(0).Name = m_ControlName
        initData(0).Color = Color.Black
        ' This is only the initial unit label; the first data point replaces the shown unit with
        ' the text for its DensityUnitCode.
        initData(0).Unit = "kg/L"

        'Now we have to initialize the class CTrendCurve.
        m_TrendCtrl = New CommonCtrls.CTrendCurve(initData)
        ' The control is added before docking, so Fill sizes it to this container.
        Controls.Add(m_TrendCtrl)
        'With the Dock-Property we can auto maximize the control within the container
        m_TrendCtrl.Dock = System.Windows.Forms.DockStyle.Fill

        ' Shows "none" until the first sample supplies a unit code.
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub

    ''' <summary>
    ''' This view has no configuration control, so callers receive Nothing here and from
    ''' ConfigControlName.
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

	Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ' Only the curve name is translated; YAxisText keeps the literal "[UNIT]" placeholder.
        m_ControlName = a_Translator.GetEntry(NAME_DENSITY)

        'THE FOLLOWING IS VERY IMPORTANT FOR IDENTIFICATION IN THE SCREENCONFIG DIALOG
        'AND FOR SETUP IN THE XML FILE - THIS DOES NOT BE TRANSLATED!!!
        'DO NOT CHANGE ANY NAME HERE!!!
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
	End Sub

    ''' <summary>
    ''' Live mode: appends at most one new sample per call and then scrolls to the newest value,
    ''' even when nothing new arrived.
    ''' </summary>
    Public Overrides Sub UpdateRecordingData()
        m_TrendCtrl.ResetPositionCursor()
        'This function accesses the external module and tries to get the last
        'trend data which were added to the storage module since the last call
        'to this function.

        If Not m_StorageManager.GetLatestData Is Nothing Then
            ' DirectCast throws if the storage module holds anything other than CTrendData.
            Dim trendData As CTrendData
            'This function tries to get the latest Data which were stored 
            'to StorageModule since the last call.
            trendData = DirectCast(m_StorageManager.GetLatestData, CTrendData)

            'This adds Values(1 Value for each trend at one time)
            'to CTrendCurve
            m_TrendCtrl.AddValues(trendData.TimeStamp, New Double() {trendData.MeasurementValues.DensityValue})
            m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
            'Set the AutoScale(Y-Axis) of the trend graph automatically.
            'If we add any value the Y-Axis will be checked if the new values
            'are inside the scaled Y-axis and if not, then the axis will be scaled
            'to show the new values.
            m_TrendCtrl.AutoScale()
            ' Values are plotted as delivered, with no unit conversion here. A unit change shows
            ' on the label but does not rescale earlier points.
            m_TrendCtrl.UnitText = GetUnitText(trendData.MeasurementValues.DensityUnitCode)
            'THE FOLLOWING IS VERY IMPORTANT FOR IDENTIFICATION IN THE SCREENCONFIG DIALOG
            'AND FOR SETUP IN THE XML FILE - THIS DOES NOT BE TRANSLATED!!!
            m_TrendCtrl.YAxisText = "[UNIT]"
        End If

        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    ''' <summary>
    ''' Replay mode: an index of -1 means no time stamp is selected, so the curve is cleared.
    ''' </summary>
    Public Overrides Sub UpdateToSpecialData()

        'this will be called when a new data/time stamp has been chosen by the main window
        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendCtrl.Clear()
            m_LoadedIndexCount = 0
        Else
            'First update the trend curve with new points
            If m_StorageManager.GetLatestDataIndex + 1 > m_LoadedIndexCount Then
                Dim tmpData As CTrendData
                ' Adds only the stored records the curve does not yet hold. For example, with 10
                ' indexes loaded and a latest index of 14, indices 10 to 14 are added, which is
                ' five points.
                For i As Int32 = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex
                    ' Empty slots are skipped and add no point.
                    If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                        tmpData = DirectCast(m_StorageManager.GetDataByIndex(i), CTrendData)
                        m_TrendCtrl.AddValues(tmpData.TimeStamp, New Double() {tmpData.MeasurementValues.DensityValue})
                        'Set the AutoScale(Y-Axis) of the trend graph automatically.
                        'If we add any value the Y-Axis will be checked if the new values
                        'are inside the scaled Y-axis and if not, then the axis will be scaled
                        'to show the new values.
                        m_TrendCtrl.AutoScale()
                        ' After the loop, the label shows the unit of the last record added.
                        m_TrendCtrl.UnitText = GetUnitText(tmpData.MeasurementValues.DensityUnitCode)
                        'THE FOLLOWING IS VERY IMPORTANT FOR IDENTIFICATION IN THE SCREENCONFIG DIALOG
                        'AND FOR SETUP IN THE XML FILE - THIS DOES NOT BE TRANSLATED!!!
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                Next
                m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
            End If

            'Finally set the cursor to the correct position
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        End If
    End Sub

    ''' <summary>
    ''' This view is not shown when the tool starts.
    ''' </summary>
    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
End Namespace
