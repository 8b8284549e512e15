Imports System.IO
Imports Xunit
Imports ProcessValueContainer.DataManagement

' The rules the container's records rest on: CDataManager keeps each record in a file of its own folder.
Public Class DataManagerTests
    Implements IDisposable

    ''' <summary>
    ''' A unique folder for each test instance; Dispose deletes it together with all record files
    ''' inside.
    ''' </summary>
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "pvc-test-" & Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(m_Folder) Then Directory.Delete(m_Folder, True)
    End Sub

    <Fact>
    Public Sub RecordsAreStoredOnePerFileAndReadBackByIndex()
        ' Three adds give three files matching "Record_*.dat" and indexes 0 to 2. Index 3 lies
        ' beyond the last record and gives Nothing.
        Dim dm As New CDataManager(m_Folder, "Record", "dat", True)
        For Each v In {"a", "b", "c"}
            dm.AddNewData(v)
        Next
        Assert.Equal(3, Directory.GetFiles(m_Folder, "Record_*.dat").Length)
        Assert.Equal(0, dm.GetFirstDataIndex())
        Assert.Equal(2, dm.GetLatestDataIndex())
        Assert.Equal("b", dm.GetDataByIndex(1))
        Assert.Equal("c", dm.GetLatestData())
        Assert.Null(dm.GetDataByIndex(3))
        ' A manager opened on the same folder finds the records there.
        Assert.Equal(2, New CDataManager(m_Folder, "Record", "dat", True).GetLatestDataIndex())
    End Sub

    <Fact>
    Public Sub SteppingStaysWithinTheRecords()
        Dim dm As New CDataManager(m_Folder, "Record", "dat", True)
        For Each v In {"a", "b", "c"}
            dm.AddNewData(v)
        Next
        ' The current index starts at the first record. Decrease fails at 0, Increase succeeds
        ' twice to reach 2 and then fails, and SetCurrentDataIndex refuses 3 but accepts 1.
        Assert.Equal(0, dm.GetCurrentIndex())
        Assert.False(dm.DecreaseSpecialDataIndex())
        Assert.True(dm.IncreaseSpecialDataIndex())
        Assert.True(dm.IncreaseSpecialDataIndex())
        Assert.False(dm.IncreaseSpecialDataIndex())
        Assert.Equal("c", dm.GetCurrentData())
        Assert.False(dm.SetCurrentDataIndex(3))
        Assert.True(dm.SetCurrentDataIndex(1))
        Assert.Equal("b", dm.GetCurrentData())
    End Sub

    <Fact>
    Public Sub ClearingBeforeALoadEmptiesTheFolderAndTheLoadedRecordsStartAtZero()
        Dim dm As New CDataManager(m_Folder, "Record", "dat", True)
        For Each v In {"a", "b", "c"}
            dm.AddNewData(v)
        Next
        ' Clearing deletes every file, and both the latest and current index fall to -1.
        dm.RemoveAllDataSynchronWithoutPath()
        Assert.Empty(Directory.GetFiles(m_Folder))
        Assert.Equal(-1, dm.GetLatestDataIndex())
        Assert.Equal(-1, dm.GetCurrentIndex())
        ' Through the load interface, each element of the array becomes its own record, numbered
        ' from 0: "x" is 0 and "y" is 1.
        CType(dm, ProcessValueContainer.Interfaces.IDataManagerLoadSave).AddNewData(New Object() {"x", "y"})
        Assert.Equal(0, dm.GetFirstDataIndex())
        Assert.Equal(1, dm.GetLatestDataIndex())
        Assert.Equal("x", dm.GetDataByIndex(0))
    End Sub
End Class
