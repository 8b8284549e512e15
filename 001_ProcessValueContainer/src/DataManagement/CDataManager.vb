Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports ProcessValueContainer.Interfaces
Namespace DataManagement
Public Class CDataManager
    Implements ProcessValueContainer.Interfaces.IDataManager
    Implements ProcessValueContainer.Interfaces.IDataManagerInternal
    Implements ProcessValueContainer.Interfaces.IDataManagerLoadSave

#Region "member"
    Private m_FileNameWithoutIndex As String 'only the filesnamebase without indexnumber and without extension

    Private m_FileExtension As String

    Private m_Path As String

    Private m_FirstFileIndex As Integer = 0
    Private m_LatestFileIndex As Integer = Integer.MinValue

    ''' <summary>
    ''' stores latest recived dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private m_latestDataSet As Object = Nothing

    ''' <summary>
    ''' stores the index of teh current requestet dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private m_currentDataSetIndex As Integer = 0

    ''' <summary>
    ''' stores the data of the current data
    ''' </summary>
    ''' <remarks></remarks>
    Private m_currentDataSet As Object = Nothing

    Private m_isDataSetsFound As Boolean = True

    Private rnd As New Random
    Private rwlock As New ReaderWriterLock()

    Private m_InstanceID As String = Guid.NewGuid.ToString

    Private m_PrivateDilogsAllowed As Boolean

#End Region

#Region "constructors"
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="directoryPath">path shoudl end with backslash. e.g.   C:\Dir1\Dir2\</param>
    ''' <param name="fileNameWithoutIndex">no extentions and no indexnumber, alike: IleName_0001.extention</param>
    ''' <param name="fileExtension">Format: "xyz" (without the leading dot)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal directoryPath As String, ByVal fileNameWithoutIndex As String, ByVal fileExtension As String, ByVal PrivateDialogsAllowed As Boolean)
        m_Path = directoryPath
        m_FileNameWithoutIndex = fileNameWithoutIndex
        m_FileExtension = fileExtension

        CheckDirectory(directoryPath)

        FindAllFileInDirectory(directoryPath)
        If m_LatestFileIndex < m_FirstFileIndex Then
            m_LatestFileIndex = m_FirstFileIndex
        End If

        m_currentDataSetIndex = 0
        m_PrivateDilogsAllowed = PrivateDialogsAllowed

    End Sub

#End Region '"constructors"


#Region "Implementation of IVisiPlotDataManager"
    ''' <summary>
    ''' Adds a new data to the Manager
    ''' </summary>
    ''' <param name="dataSet"></param>
    ''' <remarks></remarks>
    Public Sub AddNewData(ByVal dataSet As Object) Implements IDataManagerInternal.AddNewData
        m_latestDataSet = dataSet
        'Save Data set to disk on C:\temp\data\'instancename'
        'C:\temp\data\'instancename'_00001.dat
        If FileExist(m_Path, m_FileNameWithoutIndex, m_LatestFileIndex.ToString, m_FileExtension) Then
            SaveDataToDisk(dataSet, m_Path, m_FileNameWithoutIndex, (m_LatestFileIndex + 1).ToString, m_FileExtension)
            m_LatestFileIndex = m_LatestFileIndex + 1
        Else
            SaveDataToDisk(dataSet, m_Path, m_FileNameWithoutIndex, m_LatestFileIndex.ToString, m_FileExtension)
        End If

        m_isDataSetsFound = True
    End Sub

    Public Sub AddLoadedData(ByVal dataSet() As Object) Implements IDataManagerLoadSave.AddNewData

        For Each oneDataSet As Object In dataSet
            AddNewData(oneDataSet)
        Next
        RaiseEvent DataLoadedFromFile()

    End Sub
    ''' <summary>
    ''' retruns the first data index if set or -1 if not
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFirstDataIndex() As Integer Implements IDataManagerInternal.GetFirstDataIndex, IDataManager.GetFirstDataIndex, IDataManagerLoadSave.GetFirstDataIndex
        If m_FirstFileIndex = 0 Then
            'No data
            If GetDataByIndex(m_FirstFileIndex) Is Nothing Then
                Return -1
            End If
        End If
        Return m_FirstFileIndex
    End Function
    ''' <summary>
    ''' retruns the laste data index if set or -1 if not
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLatestDataIndex() As Integer Implements IDataManagerInternal.GetLatestDataIndex, IDataManager.GetLatestDataIndex, IDataManagerLoadSave.GetLatestDataIndex
        If m_LatestFileIndex = 0 Then
            'No data
            If GetDataByIndex(m_LatestFileIndex) Is Nothing Then
                Return -1
            End If
        End If
        Return m_LatestFileIndex
    End Function
    ''' <summary>
    ''' Gibt eine Datenmessung anhand Index zurück
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataByIndex(ByVal index As Integer) As Object Implements IDataManagerInternal.GetDataByIndex, IDataManager.GetDataByIndex, IDataManagerLoadSave.GetDataByIndex
        Return GetDataFromDisk(m_Path, m_FileNameWithoutIndex, index.ToString, m_FileExtension)
    End Function

    ''' <summary>
    ''' Sets the current Data index
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetCurrentDataIndex(ByVal index As Integer) As Boolean Implements IDataManagerInternal.SetCurrentDataIndex, IDataManagerLoadSave.SetCurrentDataIndex
        m_currentDataSet = Nothing
        If index >= m_FirstFileIndex And index <= m_LatestFileIndex Then
            m_currentDataSetIndex = index
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    '''  increase the index for the special dataset
    '''  if failed (because data are not available) the index remains at the same position until the index is decreased by recoursive function SetCurrentData
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IncreaseSpecialDataIndex() As Boolean Implements IDataManagerInternal.IncreaseSpecialDataIndex
        m_currentDataSet = Nothing
        Dim startIndex As Integer = m_currentDataSetIndex
        While m_currentDataSetIndex + 1 >= m_FirstFileIndex And m_currentDataSetIndex + 1 <= m_LatestFileIndex
            m_currentDataSetIndex = m_currentDataSetIndex + 1

            If FileExist(m_Path, m_FileNameWithoutIndex, m_currentDataSetIndex.ToString, m_FileExtension) Then
                Return True
            End If
        End While

        m_currentDataSetIndex = startIndex
        Return False
    End Function


    ''' <summary>
    '''  decrease the index for the special dataset
    '''  if failed (because data are not available) the index remains at the same position until the index is increased by recoursive function SetCurrentData
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DecreaseSpecialDataIndex() As Boolean Implements IDataManagerInternal.DecreaseSpecialDataIndex
        m_currentDataSet = Nothing
        Dim startIndex As Integer = m_currentDataSetIndex
        While m_currentDataSetIndex - 1 >= m_FirstFileIndex And m_currentDataSetIndex - 1 <= m_LatestFileIndex
            m_currentDataSetIndex = m_currentDataSetIndex - 1

            If FileExist(m_Path, m_FileNameWithoutIndex, m_currentDataSetIndex.ToString, m_FileExtension) Then
                Return True
            End If
        End While

        m_currentDataSetIndex = startIndex
        Return False
    End Function
    ''' <summary>
    ''' Gibt die aktuell eingestellte Daten zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCurrentData() As Object Implements IDataManagerInternal.GetCurrentData
        If m_currentDataSet Is Nothing Then
            m_currentDataSet = GetDataFromDisk(m_Path, m_FileNameWithoutIndex, m_currentDataSetIndex.ToString, m_FileExtension)
            Return m_currentDataSet
        Else
            Return m_currentDataSet
        End If
    End Function
    ''' <summary>
    ''' Gibt die aktuell eingestellte Index zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCurrentIndex() As Integer Implements IDataManagerInternal.GetCurrentIndex, IDataManager.GetCurrentIndex
        If m_LatestFileIndex = 0 Then
            'No data
            If GetDataByIndex(0) Is Nothing Then
                Return -1
            End If
        End If
        Return m_currentDataSetIndex
    End Function
    ''' <summary>
    ''' Gibt die erste Datenmessung zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFirstData() As Object Implements IDataManagerInternal.GetFirstData
        Return GetDataFromDisk(m_Path, m_FileNameWithoutIndex, m_FirstFileIndex.ToString, m_FileExtension)

    End Function
    ''' <summary>
    ''' Gibt die neuste Datenmessung zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLatestData() As Object Implements IDataManagerInternal.GetLatestData, IDataManager.GetLatestData
        Return m_latestDataSet
    End Function
#End Region


#Region "functions which not affect to interface; used only by the dataContainer"
    ''' <summary>
    ''' Removes a unique dataset of given path, filename and index
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function removeDataByIndex(ByVal index As Integer) As Boolean Implements IDataManagerInternal.removeDataByIndex
        m_currentDataSet = Nothing
        If index = m_LatestFileIndex Then
            m_latestDataSet = Nothing
        End If

        Try
            Dim isRemoved As Boolean = RemoveFile(m_Path, m_FileNameWithoutIndex, index.ToString, m_FileExtension)
            FindAllFileInDirectory(m_Path)
            If m_LatestFileIndex < m_FirstFileIndex Then
                m_LatestFileIndex = m_FirstFileIndex
            End If
            Return isRemoved
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes all data of a give directory, fileName, FileExtension of this instance
    ''' first you remove of every file by index and then with a recursiv seach for the files
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAllDataSynchronWithoutPath() Implements IDataManagerLoadSave.RemoveAllDataSynchronWithoutPath

        If GetFirstDataIndex() > -1 And GetLatestDataIndex() > -1 Then
            For lfi As Integer = GetFirstDataIndex() To GetLatestDataIndex()
                removeDataByIndex(lfi)
            Next
        End If
        RemoveAllDataSynchron(m_Path, m_FileNameWithoutIndex, m_FileExtension)

    End Sub

    Public Sub RemoveAllDataSynchron(ByVal directoryPath As String, ByVal fileName As String, ByVal FileExtension As String) Implements IDataManagerInternal.RemoveAllDataSynchron, IDataManagerLoadSave.RemoveAllDataSynchron
        m_latestDataSet = Nothing
        m_FirstFileIndex = 0
        m_LatestFileIndex = 0
        m_currentDataSet = Nothing
        RemoveAllFilesFromDirectory(New String() {directoryPath, fileName, FileExtension})
        RaiseEvent DataSetChangedByRemovingDataSynchron()
    End Sub

    Public Sub RemoveAllDataAsynchron(ByVal directoryPath As String, ByVal fileName As String, ByVal FileExtension As String) Implements IDataManagerInternal.RemoveAllDataAsynchron
        m_latestDataSet = Nothing
        m_FirstFileIndex = 0
        m_LatestFileIndex = 0
        m_currentDataSet = Nothing
        ' Remove all Files in a seperate thread
        Dim removeThread As Thread = New System.Threading.Thread(AddressOf RemoveAllFilesWithDirectory)
        ' Start Thread
        removeThread.Start(New String() {directoryPath, fileName, FileExtension})

    End Sub

    ''' <summary>
    ''' Checks if directory exists. If not it creates a new one. This Operation could fail
    ''' </summary>
    ''' <param name="myPath"></param>
    ''' <remarks></remarks>
    Public Sub CheckDirectory(ByVal myPath As String) Implements IDataManagerInternal.CheckDirectory
        If Not Directory.Exists(myPath) Then
            Try
                Directory.CreateDirectory(myPath)
            Catch ex As Exception
                RaiseEvent ErrorOccured("CDataManager: Directory in Temp: " + myPath + " could not be created!")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="myPath"></param>
    ''' <returns>number of files in the directory</returns>
    ''' <remarks></remarks>
    Private Function FindAllFileInDirectory(ByVal myPath As String) As Integer
        Dim FileCount As Integer = 0
        m_FirstFileIndex = 0
        m_LatestFileIndex = Integer.MinValue
        If myPath.EndsWith("\") And myPath.Length > 3 Then
            myPath = myPath.Substring(0, myPath.Length - 1)
        End If

        Dim dirInfo As DirectoryInfo = New DirectoryInfo(myPath)
        Dim allFiles As FileInfo() = dirInfo.GetFiles("*." & m_FileExtension)
        For Each oneFile As FileInfo In allFiles
            Dim filename As String = oneFile.Name
            'Check whether it is right filename
            FindFirstAndLastFileIndex(filename)
            FileCount = FileCount + 1
        Next

        If FileCount = 0 Then
            m_isDataSetsFound = False
        End If

        Return FileCount

    End Function
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="filename">Format "FILENAME_0001.extention</param>
    ''' <remarks></remarks>
    Private Sub FindFirstAndLastFileIndex(ByVal filename As String)
        If filename Is Nothing Then : Return : End If
        If filename.Length < 1 Then : Return : End If

        Dim explodedStrings As String() = filename.Split(New Char() {"."c})
        If explodedStrings Is Nothing Then
            Return
        End If
        If explodedStrings.Length <> 2 Then : Return : End If

        Dim explodedStringsPart2 As String() = explodedStrings(0).Split(New Char() {"_"c})
        If explodedStringsPart2 Is Nothing Then : Return : End If
        If explodedStringsPart2.Length <> 2 Then : Return : End If
        If Not String.Equals(explodedStringsPart2(0), m_FileNameWithoutIndex, StringComparison.OrdinalIgnoreCase) Then : Return : End If

        Dim index As Integer
        If Not Integer.TryParse(explodedStringsPart2(1), index) Then : Return : End If

        If m_FirstFileIndex > index Then
            m_FirstFileIndex = index
        End If

        If m_LatestFileIndex < index Then
            m_LatestFileIndex = index
        End If

    End Sub

    Private Function RemoveFile(ByVal directoryPath As String, ByVal fileName As String, ByVal FileInex As String, ByVal FileExtension As String) As Boolean
        Dim path As String
        Dim filepath As String = fileName & "_" & FileInex & "." & FileExtension
        path = System.IO.Path.Combine(directoryPath, filepath)

        Dim ret As Boolean
        If File.Exists(path) Then
            Try
                File.Delete(path)
                ret = True
            Catch ex As Exception
                ' ignore all exeption
                Return False
            End Try
        Else
            Return False
        End If
        Return ret
    End Function

    Private Function FileExist(ByVal directoryPath As String, ByVal fileName As String, ByVal FileInex As String, ByVal FileExtension As String) As Boolean
        Dim filepath As String = fileName & "_" & FileInex & "." & FileExtension
        Dim path As String
        path = System.IO.Path.Combine(directoryPath, filepath)
        Try
            If File.Exists(path) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ' ignore all exeption
            Return False
        End Try

    End Function

#End Region '"functions which not affect to interface; used only by the dataContainer"

#Region "write data files: if they are readonly, just the current index is changeable"

    ''' <summary>
    ''' Save Operation is synchron 
    ''' </summary>
    ''' <param name="myObject"></param>
    ''' <param name="directoryPath"></param>
    ''' <param name="fileName">Name of file. Don't use special caracters like "_"</param>
    ''' <param name="FileInex">Index of file. Don't use special caracters like "_"</param>
    ''' <remarks></remarks>
    Public Sub SaveDataToDisk(ByVal myObject As Object, ByVal directoryPath As String, ByVal fileName As String, ByVal FileInex As String, ByVal FileExtension As String) Implements IDataManagerInternal.SaveDataToDisk
        Dim filepath As String = fileName & "_" & FileInex & "." & FileExtension
        Dim path As String
        path = System.IO.Path.Combine(directoryPath, filepath)

        While Not GetTheLock()
            Thread.Sleep(rnd.Next(50, 100)) 'Owner1 and Owner2 released the lock.
        End While

        Dim streamWriter As System.IO.FileStream = Nothing
        Try
            streamWriter = New FileStream(path, FileMode.OpenOrCreate)
            Dim binaryWriter As New BinaryFormatter
            binaryWriter.Serialize(streamWriter, myObject)

        Catch ex As System.Runtime.Serialization.SerializationException
            Console.WriteLine("Failed to serialize. Reason: " & ex.Message)
        Finally
            If Not streamWriter Is Nothing Then
                streamWriter.Flush()
                streamWriter.Dispose()
                streamWriter.Close()
                streamWriter = Nothing
            End If
            rwlock.ReleaseWriterLock()  'release writer Lock
        End Try

    End Sub

    Private Function GetTheLock() As Boolean

        Try
            rwlock.AcquireWriterLock(0) 'obtaina writer Lock
            Return True
        Catch ex As ApplicationException
            Return False
        End Try

    End Function

#End Region

#Region "read data file: independent from IDataManager"

    Public Function GetDataFromDisk(ByVal directoryPath As String, ByVal fileName As String, ByVal FileInex As String, ByVal FileExtension As String) As Object Implements IDataManagerInternal.GetDataFromDisk
        Dim filepath As String = fileName & "_" & FileInex & "." & FileExtension
        Dim path As String
        path = System.IO.Path.Combine(directoryPath, filepath)

        While Not GetTheLock()
            Thread.Sleep(rnd.Next(50, 100)) 'Owner1 and Owner2 released the lock.
        End While

        If Not File.Exists(path) Then
            rwlock.ReleaseWriterLock()  'release writer Lock
            Return Nothing
        End If

        Dim streamReader As System.IO.FileStream = Nothing
        Try
            streamReader = New FileStream(path, FileMode.Open)
            Dim binaryReader As New BinaryFormatter
            Dim data As Object = binaryReader.Deserialize(streamReader)
            Return data
        Catch ex As Exception
            Return Nothing
        Finally
            If Not streamReader Is Nothing Then
                streamReader.Flush()
                streamReader.Dispose()
                streamReader.Close()
                streamReader = Nothing
            End If
            rwlock.ReleaseWriterLock()  'release writer Lock
        End Try

    End Function

#End Region

#Region "delete data file"
    Public Sub RemoveAllFilesFromDirectory(ByVal obj As Object)
        Dim values(2) As String
        Dim allfiles As String
        Try
            values = CType(obj, String())

            allfiles = values(1) & "*." & values(2)
            For Each foundFile As String In My.Computer.FileSystem.GetFiles( _
            values(0), Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, allfiles)
                ' only files
                File.Delete(foundFile)
            Next
        Catch ex As Exception
            RaiseEvent ErrorOccured("Removing all files in: " & values(0) & " was not possible")
        End Try
    End Sub
    ''' <summary>
    ''' Remove all Files in a given directory. If directory do not exist it will be created.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Private Sub RemoveAllFilesWithDirectory(ByVal obj As Object)
        Dim values(2) As String
        Dim allfiles As String
        Try

            values = CType(obj, String())
            'value(0) = directory
            'value(1) = filename without extansion
            'value(2) = file extansion
            allfiles = values(1) & "*." & values(2)

            CheckDirectory(values(0))
            For Each foundFile As String In My.Computer.FileSystem.GetFiles( _
            values(0), Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, allfiles)
                ' only files
                My.Computer.FileSystem.DeleteFile(foundFile)
            Next
            Directory.Delete(values(0))

        Catch ex As Exception
            RaiseEvent ErrorOccured("Removing all files in: " & values(0) & "was not possible")
        End Try


    End Sub

#End Region

#Region "other functions"
    Public Function PrivateDialogsAllowed() As Boolean Implements IDataManagerLoadSave.PrivateDialogsAllowed
        Return m_PrivateDilogsAllowed
    End Function

    Public ReadOnly Property InstanceID() As String Implements IDataManager.InstanceID
        Get
            Return m_InstanceID
        End Get
    End Property

#End Region '"other functions" 

#Region "Events"

    Friend Event ErrorOccured As IDataManagerInternal.ErrorOccuredEventHandler Implements IDataManagerInternal.ErrorOccured
    Friend Event DataLoadedFromFile As IDataManagerInternal.DataLoadedFromFileEventHandler Implements IDataManagerInternal.DataLoadedFromFile
    Friend Event DataSetChangedByRemovingDataSynchron As IDataManagerInternal.DataSetChangedByRemovingDataSynchronEventHandler Implements IDataManagerInternal.DataSetChangedByRemovingDataSynchron

#End Region

End Class

End Namespace
