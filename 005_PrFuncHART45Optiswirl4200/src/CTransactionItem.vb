''' <summary>
''' Holds one value string and a flag that starts False on construction; both are plain read-write
''' properties, so whoever marks the item updated must set IsUpdated explicitly.
''' </summary>
Public Class CTransactionItem

    Private m_Value As String
    Private m_IsUpdated As Boolean

    Public Sub New(ByVal a_Value As String)
        Me.m_Value = a_Value
        Me.m_IsUpdated = False
    End Sub

    Public Property Value() As String
        Get
            Return Me.m_Value
        End Get
        Set(ByVal Value As String)
            Me.m_Value = Value
        End Set
    End Property

    Public Property IsUpdated() As Boolean
        Get
            Return Me.m_IsUpdated
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsUpdated = Value
        End Set
    End Property

End Class
