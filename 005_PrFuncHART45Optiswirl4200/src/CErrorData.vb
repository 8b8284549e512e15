''' <summary>
''' Holds a growable list of integer status values alongside a separately stored byte array, and
''' both are serialized with the object. The parameterless constructor starts the list empty, each
''' addDetailedStatus call enlarges it by one slot at the end, and the second constructor or the
''' setter replaces the array reference as a whole.
''' </summary>
<Serializable()> _
Public Class CErrorData
    Private m_DetailedStatus() As Integer

    Private m_CMD_48_Bytes_0_to_5() As Byte

    Sub New()
        ReDim m_DetailedStatus(-1)
    End Sub

    Sub New(ByVal a_DetailedStatus() As Integer)
        ReDim m_DetailedStatus(-1)
        m_DetailedStatus = a_DetailedStatus
    End Sub

    Public Sub addDetailedStatus(ByVal a_Status As Integer)
        ReDim Preserve m_DetailedStatus(UBound(m_DetailedStatus) + 1)
        m_DetailedStatus(UBound(m_DetailedStatus)) = a_Status
    End Sub

    Public Property DetailedStatus() As Integer()
        Get
            Return m_DetailedStatus
        End Get
        Set(ByVal value As Integer())
            m_DetailedStatus = value
        End Set
    End Property

    Public Property CMD_48_Bytes_0_to_5() As Byte()
        Get
            Return m_CMD_48_Bytes_0_to_5
        End Get
        Set(ByVal value As Byte())
            m_CMD_48_Bytes_0_to_5 = value
        End Set
    End Property

End Class
