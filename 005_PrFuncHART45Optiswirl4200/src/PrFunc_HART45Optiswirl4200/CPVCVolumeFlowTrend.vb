' Shows the volume flow from stored HART trend samples as a single curve and plugs it into a trend
' host through ITrendControl. SetStorageManager binds the control to a data manager and takes a
' settings control from a shared collection keyed by the manager's instance ID. The host's update
' calls then either append the latest sample or load every stored index not yet drawn and move the
' position cursor. The unit text for the curve comes from each sample's unit code, resolved
' through HARTLib with a minimal application environment. Subclasses override MyInitialize and the
' update methods to plot another measured value through the same plumbing.
Imports System.ComponentModel
Imports ProcessValueContainer.Interfaces
Imports CommonCtrls
Imports HARTLib.HART7
Imports JALDETO.GUI

Namespace PrFunc_HART45Optiswirl4200
Public Class CPVCVolumeFlowTrend
    Implements ITrendControl

    ''' <summary>
    ''' Shared by all instances and keyed by storage manager instance ID. Trend controls bound to
    ''' the same manager therefore reuse one settings control, and each of them reacts to that
    ''' control's ConfigDataChanged through its own WithEvents field.
    ''' </summary>
    Public Shared Shadows ConfigCtrls As New Collection

    Private Const NAME_VOLUME_FLOW = "Trend.VolumeFlow"
    Private Const NAME_CONFIGURATION = "Trend.Configuration"
    Private Const NAME_GROUP = "Trend.GroupNameDeviceVariables"

    Protected m_TrendCtrl As CTrendCurve
    Protected m_StorageManager As IDataManager
    ' Number of storage indexes already read into the curve, empty slots included.
    Protected m_LoadedIndexCount As Int32
    Protected m_ControlName As String = "Volume flow"
    Private m_ConfigCtrlName As String = "Configuration"
    Private m_GroupName As String = "Device Variables"

	Private WithEvents m_ConfigCtrl As CTrendConfigCtrl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

		MyInitialize()
    End Sub

    ''' <summary>
    ''' Runs from the constructor after InitializeComponent. It builds a one-series curve that fills
    ''' the control, with the start name "Volume flow" and unit "m3/h". Overrides must set
    ''' m_TrendCtrl, because every other member uses it.
    ''' </summary>
    Protected Overridable Sub MyInitialize()
        Dim trendNames() As CTrendCurve.TrendInfo

        ReDim trendNames(0)
        trendNames(0).Name = m_ControlName
        trendNames(0).Color = Drawing.Color.Black
        trendNames(0).Unit = "m3/h"

        m_TrendCtrl = New CTrendCurve(trendNames)
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub

    ''' <summary>
    ''' Splits a packed unit code and passes the two parts to HARTLib. Bits 8 to 15 give the device
    ''' family and bits 0 to 7 give the variable code, so &amp;H0123 yields family 1 and variable
    ''' code &amp;H23 (35). Any bits above 15 are dropped.
    ''' </summary>
    Protected Function GetUnitText(ByVal a_UnitCode As Int32) As String
        Dim appEnvironment As IKS.DTM.PrivateFunctions.IAppEnvironment = New MyAppEnvironment
        Dim deviceFamily As Int32
        Dim variableCode As Int32

        variableCode = a_UnitCode And &HFF
        deviceFamily = (a_UnitCode And &HFF00) >> 8

        Return HARTLib.HART7.CUnits.GetUnitText(deviceFamily, variableCode, appEnvironment)
    End Function

    ''' <summary>
    ''' Copies the settings into the curve. A visible-value count of -1 from the show-all box is
    ''' passed through unchanged.
    ''' </summary>
    Private Sub SetConfig(ByVal a_TrendConfigCtrl As CTrendConfigCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
    End Sub

    Public Overridable ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ITrendControl.ConfigControl
		Get
			Return m_ConfigCtrl
		End Get
	End Property

	Public Overridable ReadOnly Property ConfigControlName() As String Implements ITrendControl.ConfigControlName
		Get
			Return m_ConfigCtrlName
		End Get
	End Property

	Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ITrendControl.ConfigMenu
		Get
			Return Nothing
		End Get
	End Property

    Public ReadOnly Property ControlName() As String Implements ITrendControl.ControlName
        Get
            Return m_ControlName
        End Get
    End Property

    Public Function getMinSize() As System.Drawing.Size Implements ITrendControl.getMinSize
        Return Me.AutoScrollMinSize
    End Function

    Public ReadOnly Property GroupName() As String Implements ITrendControl.GroupName
        Get
            Return m_GroupName
        End Get
    End Property

    ''' <summary>
    ''' Relies on SetStorageManager having run first, because m_ConfigCtrl is only assigned there.
    ''' The curve's series name is replaced with the translated one so the legend follows the
    ''' language.
    ''' </summary>
    Public Overridable Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage

        m_ControlName = a_Translator.GetEntry(NAME_VOLUME_FLOW)

        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})

        m_ConfigCtrlName = a_Translator.GetEntry(NAME_CONFIGURATION)
        m_GroupName = a_Translator.GetEntry(NAME_GROUP)

        m_ConfigCtrl.SetLanguage(a_Translator)
    End Sub

	''' <summary>
	''' Must be called before any update method or SetLanguage, since those use m_StorageManager and
	''' m_ConfigCtrl. The first instance bound to an instance ID creates and registers the settings
	''' control, and later instances reuse it. SetConfig then applies its current settings right
	''' away.
	''' </summary>
	Public Sub SetStorageManager(ByVal mySorageManager As IDataManager) Implements ITrendControl.SetStorageManager

        m_StorageManager = mySorageManager
        If ConfigCtrls.Contains(m_StorageManager.InstanceID) Then
            m_ConfigCtrl = CType(ConfigCtrls(m_StorageManager.InstanceID), CTrendConfigCtrl)
        Else
            m_ConfigCtrl = New CTrendConfigCtrl
            ConfigCtrls.Add(m_ConfigCtrl, m_StorageManager.InstanceID)
        End If

        SetConfig(m_ConfigCtrl)
    End Sub

	Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ITrendControl.ShowConfigControlAtBeginning
		Get
			Return True
		End Get
	End Property

	Public Overridable ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ITrendControl.ShowYourselfAtBeginning
		Get
			Return True
		End Get
	End Property

    ''' <summary>
    ''' Draws only the newest stored sample, then marks every index up to the latest as loaded. A
    ''' later UpdateToSpecialData therefore appends only indexes added after this call. The
    ''' scrollbar jumps to the last value whether or not a sample existed.
    ''' </summary>
    Public Overridable Sub UpdateRecordingData() Implements ITrendControl.UpdateRecordingData
        m_TrendCtrl.ResetPositionCursor()

		If Not m_StorageManager.GetLatestData Is Nothing Then
			Dim theData As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)
			m_TrendCtrl.AddValues(theData.TimeStamp, New Double() {theData.MeasurementValues.VolumeFlowValue})
			m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
			m_TrendCtrl.AutoScale()
			' The unit is read again from every sample, so a unit change on the device shows up
			' with the next value. The Y axis text is then set back to "[UNIT]", the same value
			' MyInitialize and SetLanguage use.
			m_TrendCtrl.UnitText = GetUnitText(theData.MeasurementValues.VolumeFlowUnitCode)
            m_TrendCtrl.YAxisText = "[UNIT]"
		End If

        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    ''' <summary>
    ''' Only moves the cursor to the manager's current index and loads nothing, so it assumes that
    ''' index has already been drawn.
    ''' </summary>
    Public Overridable Sub UpdateToNextData() Implements ITrendControl.UpdateToNextData
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    Public Overridable Sub UpdateToPreviousData() Implements ITrendControl.UpdateToPreviousData
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    Public Overridable Sub UpdateToSpecialData() Implements ITrendControl.UpdateToSpecialData
		' A current index of -1 clears the curve and resets the loaded count to 0, so the next
		' call reloads from index 0.
		If m_StorageManager.GetCurrentIndex() = -1 Then
			m_TrendCtrl.Clear()
			m_LoadedIndexCount = 0
		Else
			' Indexes are zero-based, so latest index + 1 is the stored count. Example: 3 indexes
			' loaded, latest index 5 appends indexes 3, 4 and 5.
			If m_StorageManager.GetLatestDataIndex + 1 > m_LoadedIndexCount Then
				For i As Int32 = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex
					' Empty storage slots are skipped, but the loop still covers them, so the
					' loaded count afterwards includes them.
					If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
						Dim theData As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
						m_TrendCtrl.AddValues(theData.TimeStamp, New Double() {theData.MeasurementValues.VolumeFlowValue})
						m_TrendCtrl.AutoScale()
						m_TrendCtrl.UnitText = GetUnitText(theData.MeasurementValues.VolumeFlowUnitCode)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
				Next
				m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex + 1
			End If

			' Runs even when nothing new was loaded, so the cursor always follows the manager's
			' current index.
			m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
		End If
    End Sub

    ''' <summary>
    ''' Raised by the shared settings control. Every trend control that holds the same instance
    ''' applies the new settings.
    ''' </summary>
    Private Sub m_ConfigCtrl_ConfigDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ConfigCtrl.ConfigDataChanged
        SetConfig(m_ConfigCtrl)
    End Sub

    ''' <summary>
    ''' Passed only to CUnits.GetUnitText. Most members return Nothing, an empty string or the
    ''' type's default value. Language reports "eng", and AppPath is the folder of the running
    ''' assembly.
    ''' </summary>
    Private Class MyAppEnvironment
        Implements IKS.DTM.PrivateFunctions.IAppEnvironment

        Public ReadOnly Property ApplicationRemoteControl() As IKS.DTM.PrivateFunctions.IApplicationRemoteControl Implements IKS.DTM.PrivateFunctions.IAppEnvironment.ApplicationRemoteControl
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property AppPath() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.AppPath
            Get
                Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            End Get
        End Property

        Public ReadOnly Property AppropriateGuiLabel() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.AppropriateGuiLabel
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Communication() As IKS.DTM.PrivateFunctions.ICommunication Implements IKS.DTM.PrivateFunctions.IAppEnvironment.Communication
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' An empty getter returns the enum's default value, 0. OperationPhase and ShowMessage
        ''' behave the same way for their return types.
        ''' </summary>
        Public ReadOnly Property CurrentAction() As IKS.DTM.PrivateFunctions.TCurrentAction Implements IKS.DTM.PrivateFunctions.IAppEnvironment.CurrentAction
            Get
            End Get
        End Property

        Public Function GetConfigValue(ByVal astrKey As String, ByVal aDefaultValue As Object) As Object Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetConfigValue
            Return Nothing
        End Function

        Public Function GetObjectFromToken(ByVal a_strToken As String) As Object Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetObjectFromToken
            Return Nothing
        End Function

        Public Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IKS.DTM.PrivateFunctions.IPropertyStore Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetPropertyStore
            Return Nothing
        End Function

        Public ReadOnly Property Language() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.Language
            Get
                Return "eng"
            End Get
        End Property

        Public ReadOnly Property OperationPhase() As IKS.DTM.PrivateFunctions.TOperationPhase Implements IKS.DTM.PrivateFunctions.IAppEnvironment.OperationPhase
            Get
            End Get
        End Property

        Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements IKS.DTM.PrivateFunctions.IAppEnvironment.PrivateDialogEnabled
            Get
                Return True
            End Get
        End Property

        Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As System.Windows.Forms.MessageBoxButtons, ByVal a_Icon As System.Windows.Forms.MessageBoxIcon, ByVal a_defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult Implements IKS.DTM.PrivateFunctions.IAppEnvironment.ShowMessage
        End Function

        Public ReadOnly Property SystemTag() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.SystemTag
            Get
                Return String.Empty
            End Get
        End Property

        Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As IKS.DTM.PrivateFunctions.TSeverity) Implements IKS.DTM.PrivateFunctions.IAppEnvironment.TraceMessage
            'can be empty function
        End Sub

        Public ReadOnly Property UserLevel() As Integer Implements IKS.DTM.PrivateFunctions.IAppEnvironment.UserLevel
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property VersionInformationName() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.VersionInformationName
            Get
                Return String.Empty
            End Get
        End Property

        Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetDictionaryText
            Return String.Empty
        End Function

        Public Function GetRawTable(ByVal a_strTableName As String) As String(,) Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetRawTable
            Return Nothing
        End Function

    End Class

End Class
End Namespace
