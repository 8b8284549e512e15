Imports ProcessValueContainer.Interfaces
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Implements loading and saving for the process value container. Load reads a binary record file
''' back into the data manager. Save writes the manager's records either as a binary record file or
''' as a semicolon-separated text table. While either runs, an optional progress dialog is shown.
''' </summary>
Public Class CPVCLoadSave
    Implements ProcessValueContainer.Interfaces.ILoadSave
    ''' <summary>
    ''' The load filter has a single entry. The save filter has two: filter index 1 is the record
    ''' format and index 2 is CSV, which are the cases Save branches on.
    ''' </summary>
    Private Const ANALYSIS_DATA_FILE_FILTER_LOAD As String = "measurement values record files (*.mvr)|*.mvr"
    Private Const ANALYSIS_DATA_FILE_FILTER_SAVE As String = "measurement values record files (*.mvr)|*.mvr|Comma-separated values files (*.csv) |*.csv"
    Private Const DEFAULT_FILE_TYPE As String = ".mvr"
    Private Const DEFAULT_FILE_NAME As String = "Optiswirl4200"

    ''' <summary>
    ''' This dialog exists only while a Load or Save is running, and only when the data manager
    ''' allows private dialogs. ExitUserInformationControl or Dispose closes it and clears the
    ''' field.
    ''' </summary>
    Private UserInformationDialog As UserInformation

    'languages
    Private Const NAME_PERFORMING_LOAD As String = "Trend.PerformingLoad"
    Private Const NAME_PERFORMING_SAVE As String = "Trend.PerformingSave"
    Private Const NAME_PERFORMING_DISK_OPERATION As String = "Trend.PerformingDiskOperation"

    ''' <summary>
    ''' Once Dispose has set this flag, Load and Save return at once without touching the file or
    ''' the data manager.
    ''' </summary>
    Dim m_disposedValue As Boolean ' To detect redundant calls
    ''' <summary>
    ''' These texts stay empty until SetLanguage fills them, so a dialog shown before that call has
    ''' no headline or operation text.
    ''' </summary>
    Dim m_Performing_Load As String = ""
    Dim m_Performing_Save As String = ""
    Dim m_Performing_Disk_Operation As String = ""

    Sub New()

    End Sub

    ''' <summary>
    '''  Daten aus einem File laden
    ''' </summary>
    ''' <param name="a_Filename">Dateiname</param>
    ''' <param name="a_FilterIndex"> Index in den Filterarray</param>
    Public Sub Load(ByVal a_DataManager As ProcessValueContainer.Interfaces.IDataManagerLoadSave, ByVal a_Filename As String, ByVal a_FilterIndex As Integer) Implements ProcessValueContainer.Interfaces.ILoadSave.Load
        ' An instance that has already been disposed does nothing and reports nothing.
        If m_disposedValue Then Exit Sub

        ' DoEvents lets the newly shown dialog paint before the file work, which runs on the same
        ' thread, blocks message handling.
        If a_DataManager.PrivateDialogsAllowed Then
            UserInformationDialog = New UserInformation
            UserInformationDialog.SetHeadlineText(m_Performing_Disk_Operation)
            UserInformationDialog.SetOerationText(m_Performing_Load)
            UserInformationDialog.Show()
            System.Windows.Forms.Application.DoEvents()
        End If

        Try
            Dim objects() As Object
            ' FileMode.Open requires the file to exist. A missing file throws here, and the catch
            ' below turns it into the error message.
            Using objFile As New FileStream(a_Filename, FileMode.Open)
                Dim objFormatter As New BinaryFormatter()
                ' The binder limits type resolution to the assembly that defines CTrendData. A
                ' stored type name it cannot find makes Deserialize throw, so the load ends in the
                ' error message.
                objFormatter.Binder = New CRecordFileBinder()

                ' The deserialized root is converted implicitly to an Object array. A file whose
                ' root is anything else fails here before the data manager is changed.
                objects = objFormatter.Deserialize(objFile)
                objFile.Close()
            End Using

            ' The existing records are removed only after the whole file has been read. A failed
            ' read therefore leaves the current data untouched. An index of -1 means the manager
            ' is already empty, so removal is skipped.
            If a_DataManager.GetLatestDataIndex() >= 0 Then a_DataManager.RemoveAllDataSynchronWithoutPath()
            a_DataManager.AddNewData(objects)

        Catch ex As Exception
            ' The dialog is closed before the message box so that it does not stay in front of the
            ' error. The call after the Try block then finds the field cleared and does nothing.
            ExitUserInformationControl()
            MessageBox.Show("Loading analysis data failed.", "Analysis data", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

        ExitUserInformationControl()
    End Sub

    ''' <summary>
    ''' The field is cleared after closing, so a repeated call, as happens after each catch block,
    ''' has no effect.
    ''' </summary>
    Private Sub ExitUserInformationControl()
        If UserInformationDialog IsNot Nothing Then
            UserInformationDialog.StopTimer()
            UserInformationDialog.Close()
            UserInformationDialog = Nothing
        End If
    End Sub

    ''' <summary>
    '''  Daten in ein File speichern
    ''' </summary>
    ''' <param name="a_Filename">Dateiname</param>
    ''' <param name="a_FilterIndex"> Index in den Filterarray</param>
    Public Sub Save(ByVal a_DataManager As ProcessValueContainer.Interfaces.IDataManagerLoadSave, ByVal a_Filename As String, ByVal a_FilterIndex As Integer) Implements ProcessValueContainer.Interfaces.ILoadSave.Save
        If m_disposedValue Then Exit Sub

        ' This is the same dialog setup as in Load, but with the save text.
        If a_DataManager.PrivateDialogsAllowed Then
            UserInformationDialog = New UserInformation
            UserInformationDialog.SetHeadlineText(m_Performing_Disk_Operation)
            UserInformationDialog.SetOerationText(m_Performing_Save)
            UserInformationDialog.Show()
            System.Windows.Forms.Application.DoEvents()
        End If

        Try
            ' Index -1 and index 1 both select the binary format. Any index other than -1, 1 or 2
            ' falls through the Select without writing a file or showing an error.
            Select Case a_FilterIndex
                Case -1, 1
                    ' FileMode.Create replaces an existing file of that name.
                    Using objFile As New FileStream(a_Filename, FileMode.Create)
                        Dim objFormatter As New BinaryFormatter()
                        ' o starts with no elements (UBound -1) and grows by one slot per record.
                        ' If the manager's latest index is -1, the loop does not run and an empty
                        ' array is written, which Load later passes to AddNewData unchanged.
                        Dim o(-1) As Object
                        For i As Integer = 0 To a_DataManager.GetLatestDataIndex()
                            ReDim Preserve o(UBound(o) + 1)
                            o(UBound(o)) = a_DataManager.GetDataByIndex(i)
                        Next
                        ' The root object is an Object array, which is the same shape Load
                        ' converts the deserialized result back into.
                        objFormatter.Serialize(objFile, o)
                        objFile.Close()
                    End Using

                Case 2 'CSV

                    Dim table As DataTable

                    table = GetMeasurementValueTable(a_DataManager)
                    ' ExportToCsv reports failure by returning False. Throwing here routes that
                    ' failure into the same catch block and error message as the binary path.
                    If Not ExportToCsv(table, a_Filename) Then Throw New IOException("CSV export failed.")

            End Select
        Catch ex As Exception
            ExitUserInformationControl()
            MessageBox.Show("Saving analysis data failed.", "Analysis data", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

        ExitUserInformationControl()
    End Sub

    ''' <summary>
    ''' Every column header takes its unit from record 0, so all rows are labelled with the first
    ''' record's units even if later records use other unit codes. The loop below adds one row per
    ''' record, with 26 values in the same order as the 26 columns.
    ''' </summary>
    Private Function GetMeasurementValueTable(ByVal a_DataManager As IDataManagerLoadSave) As System.Data.DataTable
        Dim dt As DataTable
        dt = New DataTable
        dt.Columns.Add("Volume Flow in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.VolumeFlowUnitCode) & "]")
        dt.Columns.Add("Norm. Volume Flow in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.NormVolumeFlowUnitCode) & "]")
        dt.Columns.Add("Mass Flow in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.MassFlowUnitCode) & "]")
        dt.Columns.Add("Gross Power in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.GrossPowerUnitCode) & "]")
        dt.Columns.Add("Net Power in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.NetPowerUnitCode) & "]")
        dt.Columns.Add("FAD in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.FADUnitCode) & "]")
        dt.Columns.Add("Volume Tot. in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.VolumeTotUnitCode) & "]")
        dt.Columns.Add("Norm. Volume Tot. in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.NormVolumeTotUnitCode) & "]")
        dt.Columns.Add("Mass Tot. in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.MassTotUnitCode) & "]")
        dt.Columns.Add("Gross Energy Tot. in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.GrossEnergyTotUnitCode) & "]")
        dt.Columns.Add("Net Energy Tot. in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.NetEnergyTotUnitCode) & "]")
        dt.Columns.Add("Density in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.DensityUnitCode) & "]")
        dt.Columns.Add("Temperature 1 in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.Temp1UnitCode) & "]")
        dt.Columns.Add("Temperature 2 in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.Temp2UnitCode) & "]")
        dt.Columns.Add("Pressure in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.PressureUnitCode) & "]")
        dt.Columns.Add("Temperature Sensor in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.TempSensorUnitCode) & "]")
        dt.Columns.Add("Temperature Extern in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.TempExternUnitCode) & "]")
        dt.Columns.Add("Temperature HART in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.TempHARTUnitCode) & "]")
        dt.Columns.Add("Pressure Sensor in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.PressureSensorUnitCode) & "]")
        dt.Columns.Add("Pressure Extern in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.PressureExternUnitCode) & "]")
        dt.Columns.Add("Pressure HART in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.PressureHARTUnitCode) & "]")
        dt.Columns.Add("Vortex Frequency in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.VortexFreqUnitCode) & "]")
        dt.Columns.Add("Velocity in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.VelocityUnitCode) & "]")
        dt.Columns.Add("Specific Enthalpy in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.SpecificEnthalpyUnitCode) & "]")
        dt.Columns.Add("Specific Heat Capacity in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.SpecificHeatCapacityUnitCode) & "]")
        dt.Columns.Add("Reynolds Number in [" & GetUnitText(CType(a_DataManager.GetDataByIndex(0), CTrendData).MeasurementValues.ReynoldsNoUnitCode) & "]")

        ' Each record is cast to CTrendData. An item of another type throws InvalidCastException,
        ' which the catch block in Save handles.
        For i As Integer = 0 To a_DataManager.GetLatestDataIndex()
            Dim rows As DataRowCollection = dt.Rows

            ' Values are formatted with ToString under the current culture. ExportToCsv separates
            ' fields with ';', so a culture that writes a comma as the decimal separator does not
            ' split a value into two columns.
            rows.Add(New String() _
            {CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.VolumeFlowValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.NormVolumeFlowValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.MassFlowValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.GrossPowerValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.NetPowerValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.FADValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.VolumeTotValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.NormVolumeTotValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.MassTotValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.GrossEnergyTotValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.NetEnergyTotValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.DensityValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.Temp1Value.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.Temp2Value.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.PressureValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.TempSensorValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.TempExternValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.TempHARTValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.PressureSensorValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.PressureExternValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.PressureHARTValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.VortexFreqValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.VelocityValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.SpecificEnthalpyValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.SpecificHeatCapacityValue.ToString(), _
             CType(a_DataManager.GetDataByIndex(i), CTrendData).MeasurementValues.ReynoldsNoValue.ToString()})
        Next
        Return dt

    End Function

    ''' <summary>
    ''' The unit code is split into its two low bytes: bits 0 to 7 give the unit and bits 8 to 15
    ''' give the unit family, and higher bits are ignored. For example, &amp;H0C05 gives family 12
    ''' and unit 5.
    ''' </summary>
    Private Function GetUnitText(ByVal a_UnitCode As Integer) As String
        Dim unitcode, unitfamilycode As Integer

        ' A new stub environment is created on every call. Its Language property returns "eng"
        ' whatever language SetLanguage was given.
        Dim myAppEnvironment As New MyAppEnvironment()

        unitcode = a_UnitCode And &HFF
        unitfamilycode = (a_UnitCode And &HFF00) >> 8
        Return HARTLib.HART7.CUnits.GetUnitText(unitfamilycode, unitcode, myAppEnvironment)
    End Function

    ''' <summary>
    ''' All lines are built in memory first and written only afterwards. Any exception on the way,
    ''' including one while writing, makes the function return False instead of throwing.
    ''' </summary>
    Private Function ExportToCsv(ByVal a_Table As System.Data.DataTable, ByVal a_FileName As String) As Boolean
        Try
            Dim fs As System.IO.FileStream
            Dim a_Lines() As String
            Dim s_Zeile As String
            Dim swFile As StreamWriter

            '===================================================
            '									Initialisieren
            '===================================================
            ReDim a_Lines(-1)
            s_Zeile = ""

            '===================================================
            '					Die Tabelle in CSV konvertieren
            '===================================================
            'Die SpaltenNamen anlegen.

            s_Zeile = a_Table.Columns(0).Caption

            ' The header line is the first caption followed by ';' and each further caption. A
            ' caption falls back to the name given in Columns.Add, so it reads like "Volume Flow
            ' in [unit]".
            For i As Int32 = 1 To a_Table.Columns.Count - 1
                s_Zeile &= ";" & a_Table.Columns(i).Caption
            Next

            ' Slot 0 holds the header, and each data row is appended after it.
            ReDim a_Lines(0)
            a_Lines(0) = s_Zeile

            ' With no rows, the file holds only the header line.
            For j As Int32 = 0 To a_Table.Rows.Count - 1
                s_Zeile = a_Table.Rows(j)(0).ToString()

                For i As Int32 = 1 To a_Table.Columns.Count - 1
                    s_Zeile &= ";" & a_Table.Rows(j)(i).ToString()
                Next
                ReDim Preserve a_Lines(UBound(a_Lines) + 1)
                a_Lines(UBound(a_Lines)) = s_Zeile
            Next

            '===================================================
            '						Datei öffnen oder anlegen
            '===================================================
            fs = New FileStream(a_FileName, FileMode.Create)
            ' The file opened just above with FileMode.Create truncates any existing file. The
            ' inner Finally closes the stream even if writing throws, and the exception still
            ' reaches the outer catch, which returns False.
            Try
                swFile = New StreamWriter(fs)

                For i As Int32 = 0 To UBound(a_Lines)
                    swFile.WriteLine(a_Lines(i))
                Next

                ' Closing the writer flushes its buffered text into fs before the Finally block
                ' closes fs. The writer uses the StreamWriter default encoding, UTF-8.
                swFile.Close()
            Finally
                fs.Close()
            End Try
            Return True

        Catch Ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the three dialog texts are translated. The error message boxes in Load and Save stay in
    ''' fixed English.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ProcessValueContainer.Interfaces.ILoadSave.SetLanguage
        m_Performing_Load = a_Translator.GetEntry(NAME_PERFORMING_LOAD)
        m_Performing_Save = a_Translator.GetEntry(NAME_PERFORMING_SAVE)
        m_Performing_Disk_Operation = a_Translator.GetEntry(NAME_PERFORMING_DISK_OPERATION)
    End Sub

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The dialog is closed only on the first call. The flag set below then makes every later
        ' Dispose, Load or Save call return without work.
        If Not Me.m_disposedValue Then
            If UserInformationDialog IsNot Nothing Then
                UserInformationDialog.StopTimer()
                UserInformationDialog.Close()
                UserInformationDialog = Nothing
            End If
        End If
        Me.m_disposedValue = True
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Dispose(True) closes any open dialog and marks the instance so that Load and Save exit
    ''' immediately afterwards.
    ''' </summary>
    Public Overloads Sub Dispose() Implements ProcessValueContainer.Interfaces.ILoadSave.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Both default paths are resolved on each access to the current user's Personal (Documents)
    ''' folder.
    ''' </summary>
    Public ReadOnly Property LoadDefaultpath() As String Implements ProcessValueContainer.Interfaces.ILoadSave.LoadDefaultpath
        Get
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End Get
    End Property

    Public ReadOnly Property LoadFilter() As String Implements ProcessValueContainer.Interfaces.ILoadSave.LoadFilter
        Get
            Return ANALYSIS_DATA_FILE_FILTER_LOAD
        End Get
    End Property

    Public ReadOnly Property SaveDefaultpath() As String Implements ProcessValueContainer.Interfaces.ILoadSave.SaveDefaultpath
        Get
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End Get
    End Property

    Public ReadOnly Property SaveFilter() As String Implements ProcessValueContainer.Interfaces.ILoadSave.SaveFilter
        Get
            Return ANALYSIS_DATA_FILE_FILTER_SAVE
        End Get
    End Property

    ''' <summary>
    ''' The extension matches the only entry of the load filter and the first entry of the save
    ''' filter.
    ''' </summary>
    Public ReadOnly Property DefaultFileType() As String Implements ProcessValueContainer.Interfaces.ILoadSave.DefaultFileType
        Get
            Return DEFAULT_FILE_TYPE
        End Get
    End Property

    Public ReadOnly Property DefaultFileName() As String Implements ProcessValueContainer.Interfaces.ILoadSave.DefaultFileName
        Get
            Return DEFAULT_FILE_NAME
        End Get
    End Property

    ''' <summary>
    ''' This is a minimal environment passed only to CUnits.GetUnitText. Apart from AppPath, every
    ''' member returns a fixed value, an empty string or Nothing, or does nothing at all.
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
                Dim asmFilename, aPath As String

                ' AppPath is the directory of the assembly containing this code, not that of the
                ' host process.
                asmFilename = System.Reflection.Assembly.GetExecutingAssembly().Location
                aPath = System.IO.Path.GetDirectoryName(asmFilename)
                Return aPath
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

        Public ReadOnly Property CurrentAction() As IKS.DTM.PrivateFunctions.TCurrentAction Implements IKS.DTM.PrivateFunctions.IAppEnvironment.CurrentAction
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' aDefaultValue is ignored, so callers always receive Nothing.
        ''' </summary>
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
                Return 0
            End Get
        End Property

        Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements IKS.DTM.PrivateFunctions.IAppEnvironment.PrivateDialogEnabled
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Nothing is shown. The method returns DialogResult.None whatever buttons are requested.
        ''' </summary>
        Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As System.Windows.Forms.MessageBoxButtons, ByVal a_Icon As System.Windows.Forms.MessageBoxIcon, ByVal a_defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult Implements IKS.DTM.PrivateFunctions.IAppEnvironment.ShowMessage
            Return Windows.Forms.DialogResult.None
        End Function

        Public ReadOnly Property SystemTag() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.SystemTag
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Trace messages are discarded.
        ''' </summary>
        Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As IKS.DTM.PrivateFunctions.TSeverity) Implements IKS.DTM.PrivateFunctions.IAppEnvironment.TraceMessage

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
    ''' <summary>
    ''' A record file holds only the trend data types of this assembly; any other type is refused.
    ''' </summary>
    Private Class CRecordFileBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' assemblyName is not consulted. Only the type name stored in the file is looked up,
            ' in the assembly that defines CTrendData.
            Dim l_Type As Type = GetType(CTrendData).Assembly.GetType(typeName)
            ' An unknown name raises SerializationException, which aborts Deserialize in Load and
            ' ends in its error message.
            If l_Type Is Nothing Then Throw New System.Runtime.Serialization.SerializationException(typeName)
            Return l_Type
        End Function
    End Class
End Class
