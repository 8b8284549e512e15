Imports IKS.DTM.HartCommands
Imports IKS.DTM.SharedObjects
Imports IKS.DTM.PrivateFunctions

''' <summary>
''' Implementierung des Transaction Managers. Dieser
''' kann Services für Communication zur Verfügung stellen.
''' </summary>
Public Class CTransactionManager
    ''' <summary>
    ''' Both lists are keyed by communication item name. Visual Basic Collection keys ignore
    ''' case, and positions in the list start at 1.
    ''' </summary>
    Private m_TransactionsRead As Collection 'für read
    Private m_TransactionsWrite As Collection 'für write
    ''' <summary>
    ''' One lock object guards both lists, so a change to one list never overlaps a locked call
    ''' on the other.
    ''' </summary>
    Private rwlock As Object
    Public Enum TransactionType
        Read = 0
        Write = 1
    End Enum


    Public Sub New()
        rwlock = New Object()
        m_TransactionsRead = New Collection()
        m_TransactionsWrite = New Collection()
    End Sub

    ''' <summary>
    ''' Add an item to the Transaction manager.
    ''' </summary>
    ''' <param name="a_CommItem">The communication item.</param>
    ''' <param name="a_TransactionType">The transaction type.</param>
    Public Sub AddTransaction(ByVal a_CommItem As String, ByVal a_TransactionType As TransactionType)
        SyncLock rwlock
            Dim item As New CTransactionItem(0)

            ' Only Read requests are stored. A Write request adds nothing to either list.
            If a_TransactionType = TransactionType.Read Then
                ' A name that is already listed is skipped, so it keeps its value and flag
                ' instead of being reset. Collection.Add would throw on a duplicate key.
                If Not (m_TransactionsRead.Contains(a_CommItem)) Then
                    m_TransactionsRead.Add(item, a_CommItem)
                End If
            End If

        End SyncLock
    End Sub

    ''' <summary>
    ''' Add a list of items to the Transaction Manager.
    ''' </summary>
    ''' <param name="a_CommItems">An array of items.</param>
    ''' <param name="a_TransactionType">The transaction type.</param>
    Public Sub AddTransactions(ByVal a_CommItems() As String, ByVal a_TransactionType As TransactionType)
        SyncLock rwlock
            ' The whole array is added under one lock, so a concurrent check never sees only
            ' part of the batch.
            For Each CommItem As String In a_CommItems
                Dim item As New CTransactionItem(0)

                If a_TransactionType = TransactionType.Read Then
                    If Not (m_TransactionsRead.Contains(CommItem)) Then
                        m_TransactionsRead.Add(item, CommItem)
                    End If
                End If

            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Called by the communicator to update the value of a read transaction.
    ''' </summary>
    ''' <param name="a_CommItem">The communication item attempted to be read.</param>
    ''' <param name="a_Value">The processvalue represented as a string.</param>
    Public Sub UpdateReadTransaction(ByVal a_CommItem As String, ByVal a_Value As String)
        SyncLock rwlock
            ' A value for a name that was never requested is dropped without any error.
            If (m_TransactionsRead.Contains(a_CommItem)) Then
                Dim item As CTransactionItem = DirectCast(m_TransactionsRead.Item(a_CommItem), CTransactionItem)
                item.Value = a_Value
                ' AreReadItemsAllUpdated checks this flag, so setting it marks this item as
                ' arrived.
                item.IsUpdated = True
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Called by the communicator to update the status of a write transaction.
    ''' </summary>
    ''' <param name="a_CommItem">The communication item attempted to be written.</param>
    Public Sub UpdateWriteTransaction(ByVal a_CommItem As String)
        SyncLock rwlock
            If (m_TransactionsWrite.Contains(a_CommItem)) Then
                Dim item As CTransactionItem = DirectCast(m_TransactionsRead.Item(a_CommItem), CTransactionItem)
                item.IsUpdated = True
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Cehck whether all items have been updated by the communicator.
    ''' </summary>
    Public Function AreReadItemsAllUpdated() As Boolean
        Dim item As CTransactionItem
        SyncLock rwlock
            ' Collection positions run from 1 to Count. With no entries the loop is skipped
            ' and True is returned.
            For i As Integer = 1 To m_TransactionsRead.Count
                item = DirectCast(m_TransactionsRead.Item(i), CTransactionItem)
                ' The check stops at the first item still waiting. For example, with three
                ' items where the second is pending, the third is never looked at.
                If Not (item.IsUpdated) Then
                    Return False
                End If
            Next

            Return True
        End SyncLock

    End Function

    ''' <summary>
    ''' Cehck whether all items have been updated by the communicator.
    ''' </summary>
    Public Function AreWriteItemsAllUpdated() As Boolean
        Dim item As CTransactionItem
        SyncLock rwlock
            For i As Integer = 1 To m_TransactionsWrite.Count
                item = DirectCast(m_TransactionsWrite.Item(i), CTransactionItem)
                If Not (item.IsUpdated) Then
                    Return False
                End If
            Next

            Return True
        End SyncLock

    End Function

    ''' <summary>
    ''' Get the value of a read transaction.
    ''' </summary>
    ''' <param name="a_CommItem">The communication item.</param>
    ''' <returns>The value of the transaction.</returns>
    Public Function GetReadValue(ByVal a_CommItem As String) As String
        Dim item As CTransactionItem = Nothing
        SyncLock rwlock
            ' An unknown name makes Collection.Item throw instead of returning Nothing, so
            ' call ContainsRead first.
            item = DirectCast(m_TransactionsRead.Item(a_CommItem), CTransactionItem)
            Return item.Value
        End SyncLock
    End Function

    ''' <summary>
    ''' Check if the transaction manager contains a certain communication item.
    ''' </summary>
    ''' <param name="a_CommItem">The communication item.</param>
    ''' <returns>True if the item is contained, otherwise false.</returns>
    Public Function ContainsRead(ByVal a_CommItem As String) As Boolean
        Return (m_TransactionsRead.Contains(a_CommItem))
    End Function

    ''' <summary>
    ''' Take the result of a preset Write Transaction
    ''' </summary>
    ''' <param name="a_CommItem">The communication item.</param>
    ''' <returns>The value of the transaction.</returns>
    Public Function GetWriteValue(ByVal a_CommItem As String) As String
        Dim item As CTransactionItem = Nothing
        SyncLock rwlock
            ' As with reads, an unknown name throws here, so call ContainsWrite first.
            item = DirectCast(m_TransactionsWrite.Item(a_CommItem), CTransactionItem)
            Return item.Value
        End SyncLock
    End Function

    ''' <summary>
    ''' Check if the transaction manager contains a certain communication item.
    ''' </summary>
    ''' <param name="a_CommItem">The communication item.</param>
    ''' <returns>True if the item is contained, otherwise false.</returns>
    Public Function ContainsWrite(ByVal a_CommItem As String) As Boolean
        Return (m_TransactionsWrite.Contains(a_CommItem))
    End Function

    ''' <summary>
    ''' Clear all Transactions
    ''' </summary>
    Public Sub Clear()
        SyncLock rwlock
            ' New lists replace the old ones under the lock, so every pending item and value
            ' is dropped at once.
            m_TransactionsRead = New Collection()
            m_TransactionsWrite = New Collection()

        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the number of communication items in the Read list
    ''' </summary>
    ''' <remarks>Only the Read queue (not write)</remarks>
    Public ReadOnly Property CountReadItems() As Integer
        Get
            Return m_TransactionsRead.Count()
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of communication items in the Write list
    ''' </summary>
    ''' <remarks>Only the Write queue (not read)</remarks>
    Public ReadOnly Property CountWriteItems() As Integer
        Get
            Return m_TransactionsWrite.Count()
        End Get
    End Property

End Class
