Imports IKS.DTM.PrivateFunctions
Namespace Interfaces

    ''' <summary>
    ''' Read-only view handed to trend controls through SetStorageManager. It offers no way to add,
    ''' remove or select data, so a trend control cannot change the current index through it.
    ''' </summary>
    Public Interface IDataManager

        ''' <summary>
        ''' returns the first index to use for the DataManagerWindow. 
        ''' </summary>
        Function GetFirstDataIndex() As Integer

        ''' <summary>
        ''' Return the highest Index of data for DataManagerWindow.
        ''' </summary>
        Function GetLatestDataIndex() As Integer

        ''' <summary>
        ''' Return the Index of current used Data. 
        ''' </summary>
        Function GetCurrentIndex() As Integer

        ''' <summary>
        ''' Returns the data of latest index. 
        ''' </summary>
        ''' <remarks>May used for initializing someting. If data is stored second or third or... the stored data are not send</remarks>
        Function GetLatestData() As Object

        ''' <summary>
        ''' Give the data from Collection back (indicated by its index) for DataManagerWindow.
        ''' </summary>
        ''' <param name="index">Index of the data.</param>
        ''' <returns>data of index</returns>
        Function GetDataByIndex(ByVal index As Integer) As Object

        ''' <summary>
        ''' Read-only text identifying this manager instance. No setter is declared here.
        ''' </summary>
        ReadOnly Property InstanceID() As String

    End Interface ' IDataManager

End Namespace
