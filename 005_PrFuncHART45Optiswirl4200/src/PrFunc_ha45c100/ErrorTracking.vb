' Plots diagnosis events over time as a trend control, fed with records from a storage manager. On
' construction it loads event definitions from the assembly's directory and builds one trend row
' per event, typed from that event's category bits. Each stored record's detailed status words are
' unpacked into one flag per event and appended with its time stamp. UpdateRecordingData appends
' the newest record, UpdateToSpecialData catches up on stored indexes not yet loaded or clears
' everything when the current index is -1, and next/previous only move the cursor.
' SetStorageManager must be called before any update method, since those dereference
' m_StorageManager.
Imports System.IO
Imports System.Reflection
Imports PrFunc_HART45Optiswirl4200.NE107
Imports JALDETO.Language.CLanguage
Imports JALDETO.GUI.StoragePeriod
Imports JALDETO.GUI.Interfaces
Imports JALDETO.GUI
Imports ProcessValueContainer.Interfaces
Imports ProcessValueContainer
Imports CommonCtrls

Namespace PrFunc_ha45c100
Public Class ErrorTracking
  Implements ITrendControl

#Region "Variables"
  ''' <summary>
  ''' Chart that owns one row per event, created in MyInitialize and docked to fill this control.
  ''' </summary>
  Private m_TrendControl As CErrorTrend
  Private m_StorageManager As IDataManager
  ' Number of storage indexes already read into the curve, empty slots included.
  Private m_LoadedIndexCount As Int32
  Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator = Nothing
  Private m_GroupName As String = "Trend Graphs"
  Private m_ControlName As String = "Error Tracking" 
  Private m_ErrorViewInitialized As Boolean = False
  ''' <summary>
  ''' Event definitions shared by construction, language switching and status decoding; the row
  ''' order of the trend follows its indexes.
  ''' </summary>
  Private m_EventInformation As CErrorEventInformation = Nothing
  Private m_NE107Information As CErrorTrendNE107 = Nothing
#End Region

#Region "Constants"
  ''' <summary>
  ''' Bit positions inside an event's category byte, where bit 0 is the least significant bit of
  ''' that byte.
  ''' </summary>
  Private Const FAILURE_BIT_INDEX As Integer = 7
  Private Const FUNCTION_CHECK_BIT_INDEX As Integer = 4
  Private Const OUT_OF_SPECIFICATION_BIT_INDEX As Integer = 5
  Private Const MAINTENANCE_REQUIRED_BIT_INDEX As Integer = 2
  Private Const INFORMATION_BIT_INDEX As Integer = 0 
  Private Const NAME_GROUP As String = "Trend.GroupNameTrendGraphs"
  Private Const NAME_ERROR_TREND As String = "Trend.ErrorTrackingControlName"
#End Region

#Region "Methods"
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    MyInitialize()
  End Sub
  Private Sub MyInitialize()
      m_NE107Information = New CErrorTrendNE107(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location))
      m_EventInformation = m_NE107Information.GetNe107EventNames()
      ' One entry per event definition; with GetSize 0 the array is empty and the trend gets no
      ' rows.
      Dim l_DiagnosisInformation(m_EventInformation.GetSize - 1) As CErrorTrend.TDiagnosisInformation
      Dim index As Integer
      For index = 0 To l_DiagnosisInformation.Length - 1
          l_DiagnosisInformation(index).Text = m_EventInformation.GetEventName(index)
          ' Wrapping the category in a one-byte array lets BitArray expose exactly its eight bits.
          Dim errorCategory() As Byte = New Byte() {m_EventInformation.GetErrorCategory(index)}
          Dim errorcategory_flags As BitArray = New BitArray(errorCategory)
          ' The checks run in this order and each overwrites the last, so the lowest listed bit
          ' wins: a category of &H90 (bits 7 and 4) ends as function check, not failure. With none
          ' of these bits set, ErrorType keeps its default value.
          If errorcategory_flags.Get(FAILURE_BIT_INDEX) Then _
            l_DiagnosisInformation(index).ErrorType = CErrorTrend.TErrorType.ERROR_TYPE_FAILURE

          If errorcategory_flags.Get(FUNCTION_CHECK_BIT_INDEX) Then _
            l_DiagnosisInformation(index).ErrorType = CErrorTrend.TErrorType.ERROR_TYPE_FUNCTION_CHECK

          If errorcategory_flags.Get(OUT_OF_SPECIFICATION_BIT_INDEX) Then _
            l_DiagnosisInformation(index).ErrorType = CErrorTrend.TErrorType.ERROR_TYPE_OUT_OF_SPECIFICATION

          If errorcategory_flags.Get(MAINTENANCE_REQUIRED_BIT_INDEX) Then _
            l_DiagnosisInformation(index).ErrorType = CErrorTrend.TErrorType.ERROR_TYPE_MAINTENANCE_REQUIRED

          If errorcategory_flags.Get(INFORMATION_BIT_INDEX) Then _
            l_DiagnosisInformation(index).ErrorType = CErrorTrend.TErrorType.ERROR_TYPE_INFORMATION
      Next
      m_TrendControl = New CErrorTrend(l_DiagnosisInformation)
      Me.Controls.Add(m_TrendControl)
      m_TrendControl.Dock = DockStyle.Fill
  End Sub

  ''' <summary>
  ''' Returns the bytes least significant first on any platform, by reversing on big-endian
  ''' machines.
  ''' </summary>
  Friend Function Int32ToByteArray(ByVal a_Value As Int32) As Byte()
    Dim l_Bytes() As Byte = BitConverter.GetBytes(a_Value)

    If Not (BitConverter.IsLittleEndian) Then
      Array.Reverse(l_Bytes)
    End If
    Return l_Bytes
  End Function

  ''' <summary>
  ''' Builds one flag per event, in event index order, by testing the event's bit in the status word
  ''' of its group.
  ''' </summary>
  Private Function GetDiagnosisStatusFlags(ByVal a_ErrorData As CErrorData) As Boolean()
    Dim l_DiagnosisStatusFlags(m_EventInformation.GetSize - 1) As Boolean
    For index As Integer = 0 To m_EventInformation.GetSize - 1
      Dim eventNumber As Integer = m_EventInformation.GetEventNumber(index)
      Dim groupNumber As Integer = m_EventInformation.GetEventGroupNumber(index)
      Dim diagnosisWord As Int32 = a_ErrorData.DetailedStatus(groupNumber)
      Dim diagnosisWord_ByteArray() As Byte = Int32ToByteArray(diagnosisWord)
      ' After this reversal the most significant byte comes first, and BitArray numbers bits from
      ' the low bit of byte 0. So event number 0 tests bit 24 of the word (&H01000000), and event
      ' number 9 tests bit 1 of the second byte, which is bit 17. Event numbers outside 0 to 31
      ' make Get throw.
      Array.Reverse(diagnosisWord_ByteArray)
      Dim diagnosis_bits As BitArray = New BitArray(diagnosisWord_ByteArray)
      If diagnosis_bits.Get(eventNumber) Then
        l_DiagnosisStatusFlags(index) = True
      Else
        l_DiagnosisStatusFlags(index) = False
      End If
    Next
    Return l_DiagnosisStatusFlags
  End Function

#End Region

#Region "ITrendControl Interface"
  Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControl
    Get
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigMenu
    Get
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property ControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ControlName
    Get
      Return m_ControlName
    End Get
  End Property

  Public Function getMinSize() As System.Drawing.Size Implements ProcessValueContainer.Interfaces.ITrendControl.getMinSize
    ' Reports the current size as the minimum, so the control never asks to shrink.
    Return Me.Size
  End Function

  Public ReadOnly Property GroupName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.GroupName
    Get
      Return m_GroupName
    End Get
  End Property

  ''' <summary>
  ''' Requires a non-null translator. Event names with "$" removed serve as translation keys, and
  ''' the results relabel the trend rows in event index order.
  ''' </summary>
  Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ProcessValueContainer.Interfaces.ITrendControl.SetLanguage
    m_Translator = a_Translator

    m_GroupName = m_Translator.GetEntry(NAME_GROUP)
    m_ControlName = m_Translator.GetEntry(NAME_ERROR_TREND)
    If m_EventInformation IsNot Nothing Then
      Dim l_stringArray(m_EventInformation.GetSize - 1) As String
      For index As Integer = 0 To m_EventInformation.GetSize - 1
        l_stringArray(index) = m_Translator.GetEntry(m_EventInformation.GetEventName(index).Replace("$",""))
      Next
      m_TrendControl.SetLabelTexts(l_stringArray)
    End If
  End Sub

  Public Sub SetStorageManager(ByVal myStorageManager As IDataManager) Implements ProcessValueContainer.Interfaces.ITrendControl.SetStorageManager
    m_StorageManager = myStorageManager
  End Sub

  Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowConfigControlAtBeginning
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowYourselfAtBeginning
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Appends only the newest stored record, then marks every index up to it as loaded so
  ''' UpdateToSpecialData will not append it a second time.
  ''' </summary>
  Public Sub UpdateRecordingData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateRecordingData
    m_TrendControl.ResetPositionCursor()
    If m_StorageManager.GetLatestData IsNot Nothing Then
      Dim l_Data As CTrendData = m_StorageManager.GetLatestData
      m_TrendControl.AddValues(l_Data.TimeStamp, GetDiagnosisStatusFlags(l_Data.ErrorData), True)
      m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
    End If
    m_TrendControl.SetScrollbarToLastValue()
  End Sub

  Public Sub UpdateToNextData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToNextData
    ' Moving forward only repositions the cursor; no data is appended here.
    m_TrendControl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
  End Sub

  Public Sub UpdateToPreviousData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToPreviousData
    ' Same as UpdateToNextData: the cursor follows the storage manager's current index.
    m_TrendControl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
  End Sub

  Public Sub UpdateToSpecialData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToSpecialData
    ' A current index of -1 empties the chart and resets the loaded count, so the next catch-up
    ' starts again from index 0. The translated labels are then applied again.
    If m_StorageManager.GetCurrentIndex() = -1 Then
      m_TrendControl.Clear()
      m_LoadedIndexCount = 0
      If m_Translator IsNot Nothing Then
        Me.SetLanguage(m_Translator)
      End If
    Else
      ' Only storage indexes past those already loaded are appended. m_LoadedIndexCount tracks
      ' the stored indexes one to one, empty slots included.
      If m_StorageManager.GetLatestDataIndex() + 1 > m_LoadedIndexCount Then
        ' With three indexes loaded and latest index 5, indexes 3, 4 and 5 are read and the count
        ' becomes 6. Null slots are skipped but still counted, so they are not read again.
        For index As Integer = m_LoadedIndexCount To m_StorageManager.GetLatestDataIndex()
            If m_StorageManager.GetDataByIndex(index) IsNot Nothing Then
                Dim l_TrendData As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
                m_TrendControl.AddValues(l_TrendData.TimeStamp, GetDiagnosisStatusFlags(l_TrendData.ErrorData), True)
            End If
        Next
        m_LoadedIndexCount = m_StorageManager.GetLatestDataIndex() + 1
      End If
      ' The cursor is placed by storage index.
      m_TrendControl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
    End If
  End Sub

  Public ReadOnly Property ConfigControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControlName
    Get
      Return Nothing
    End Get
  End Property
#End Region

End Class

End Namespace
