Imports System.Windows.Forms
Imports JALDETO.Language

Namespace Interfaces

    ''' <summary>
    ''' Internal Interface of Data Manager. Used to
    ''' </summary>
    Friend Interface IDataManagerInternal

#Region "Events"
        ''' <summary>
        ''' Error Occured in Manager
        ''' </summary>
        Event ErrorOccured(ByVal myError As String)
        ''' <summary>
        ''' Raised with no arguments, so handlers must read the loaded data back from the manager
        ''' themselves, for example through GetLatestData or GetDataByIndex.
        ''' </summary>
        Event DataLoadedFromFile()
        ''' <summary>
        ''' The name matches RemoveAllDataSynchron. This interface declares no matching event for
        ''' RemoveAllDataAsynchron, so listeners that reset their view on this event get no such
        ''' signal from the asynchronous removal.
        ''' </summary>
        Event DataSetChangedByRemovingDataSynchron() 'all data are removed by this manager.

#End Region 'Events

#Region "Methods"
        ''' <summary>
        ''' Add new Data to manager. 
        ''' </summary>
        Sub AddNewData(ByVal dataSet As Object)

        ''' <summary>
        ''' returns the first Index to use for the DataManagerWindow.
        ''' </summary>
        Function GetFirstDataIndex() As Integer

        ''' <summary>
        ''' Returns latest index to use for DataManagerWindow
        ''' </summary>
        Function GetLatestDataIndex() As Integer

        ''' <summary>
        ''' Give back the data (by Index) for DataManagerWindow
        ''' </summary>
        Function GetDataByIndex(ByVal index As Integer) As Object

#Region "Internal"
        ''' <summary>
        ''' Sets the current Index 
        ''' </summary>
        ''' <returns>return true if current data changed, retuns false, if current data NOT changed</returns>
        Function SetCurrentDataIndex(ByVal index As Integer) As Boolean

        ''' <summary>
        ''' Increase the Index of data for display by one.
        ''' </summary>
        ''' <returns>return false, if you leave the limit.</returns>
        Function IncreaseSpecialDataIndex() As Boolean

        ''' <summary>
        ''' Decrease the index of data for diplay by one.
        ''' </summary>
        ''' <returns>false, if limit is left</returns>
        Function DecreaseSpecialDataIndex() As Boolean

        'Access for the Recorder
        ''' <summary>
        ''' Give back the current data or nothing. 
        ''' </summary>
        Function GetCurrentData() As Object

        ''' <summary>
        ''' Returns the CurrentIndex (even if there is no current index). If there is no data the current Index is
        ''' </summary>
        ''' <remarks>Maay used for returning: position on dialogue.</remarks>
        Function GetCurrentIndex() As Integer

        ''' <summary>
        ''' Returns the data of the first index
        ''' </summary>
        ''' <remarks>May used for initializing someting. If data is stored second or third or... the stored data are not send</remarks>
        Function GetFirstData() As Object

        ''' <summary>
        ''' Returns the latest data of collection
        ''' </summary>
        Function GetLatestData() As Object
#End Region

        ''' <summary>
        ''' Remove element named "Index". Returns true, if element is removed, returns false, if Element is not existing
        ''' </summary>
        ''' <param name="index">Index of element, which should be removed.</param>
        ''' <returns>true if an element was removed, false if nothing was removed.</returns>
        Function removeDataByIndex(ByVal index As Integer) As Boolean

        ''' <summary>
        ''' Removes all data and deletes all Data informations..
        ''' Asynchron data in Memory and on Disk
        ''' </summary>
        Sub RemoveAllDataAsynchron(ByVal directoryPath As String, ByVal fileName As String, ByVal FileExtension As String)

        ''' <summary>
        ''' Removes all data and deletes all Data informations..
        ''' Asynchron data in Memory and on Disk
        ''' </summary>
        Sub RemoveAllDataSynchron(ByVal directoryPath As String, ByVal fileName As String, ByVal FileExtension As String)

        ''' <summary>
        ''' Return the Object, wich is typed. if you load a list of objects, you have to transfer the list Object (or Array) to the routine and typeof of this object is returned
        ''' </summary>
        Function GetDataFromDisk(ByVal directoryPath As String, ByVal fileName As String, _
                              ByVal FileInex As String, ByVal FileExtension As String) As Object

        ''' <summary>
        ''' Saves this object to Disk.
        ''' </summary>
        Sub SaveDataToDisk(ByVal myObject As Object, ByVal directoryPath As String, ByVal fileName As String, _
                              ByVal FileInex As String, ByVal FileExtension As String)

        ''' <summary>
        ''' Check if there is the directory, so you can safe inside the datas
        ''' </summary>
        Sub CheckDirectory(ByVal myPath As String)

#End Region 'Methods
    End Interface ' IDataManagerInternal
End Namespace
