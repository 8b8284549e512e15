Imports System.Windows.Forms

Namespace Interfaces
    ''' <summary>
    ''' Narrower view of the manager for load and save code. It can add data, select an index, read
    ''' data by index and clear everything, but it cannot remove single entries or touch disk files
    ''' directly. Unlike the internal interface, AddNewData here takes an array of data sets.
    ''' </summary>
    Public Interface IDataManagerLoadSave
        ''' <summary>
        ''' Add new data as an array to the Data Manager. The Datamanager owns the data.
        ''' To change the data (based on the datamanager) you have to use the specific command
        ''' </summary>
        Sub AddNewData(ByVal dataSet As Object())

        ''' <summary>
        ''' Set the Index as current Index. The Current index is the index which is changed in the Data Manager.
        ''' </summary>
        ''' <returns>return true if current data changed, retuns false, if current data NOT changed</returns>
        Function SetCurrentDataIndex(ByVal index As Integer) As Boolean

        ''' <summary>
        ''' returns the first Index to use for the DataManagerWindow. This data is used in the Load/Save Windows
        ''' </summary>
        Function GetFirstDataIndex() As Integer

        ''' <summary>
        ''' Returns latest index to use for DataManagerWindow. This data is used in the Load/Save Windows
        ''' </summary>
        Function GetLatestDataIndex() As Integer

        ''' <summary>
        ''' Give back the data (by Index) for DataManagerWindow. This data is used in the Load/Save Windows
        ''' </summary>
        Function GetDataByIndex(ByVal index As Integer) As Object

        ''' <summary>
        ''' Removes all data and deletes all Data informations..
        ''' Asynchron data in Memory and on Disk
        ''' </summary>
        Sub RemoveAllDataSynchron(ByVal directoryPath As String, ByVal fileName As String, ByVal FileExtension As String)

        ''' <summary>
        ''' Removes all data and deletes all Data informations..
        ''' Asynchron data in Memory and on Disk
        ''' </summary>
        Sub RemoveAllDataSynchronWithoutPath()

        Function PrivateDialogsAllowed() As Boolean

    End Interface
End Namespace
