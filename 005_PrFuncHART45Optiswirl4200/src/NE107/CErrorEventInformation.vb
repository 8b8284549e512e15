' Collects NE107 event records as four parallel arrays (name, group number, event number,
' category), which start empty and grow by one slot on each add call. The same index therefore
' reads one record across all four getters. GetSize reports the name array's length, which matches
' the others because add extends all four arrays together.
Namespace NE107
Public Class CErrorEventInformation

    Private m_EventName As String()
    Private m_EventGroupNumber As Integer()
    Private m_EventNumber As Integer()
    Private m_ErrorCategory As Byte()

    Public Sub New()
        Me.m_EventName = New String() {}
        Me.m_EventGroupNumber = New Integer() {}
        Me.m_EventNumber = New Integer() {}
        Me.m_ErrorCategory = New Byte() {}
    End Sub

    ''' <summary>
    ''' Each ReDim Preserve grows an array by one slot and keeps the old entries, and the new last
    ''' slot receives the argument; after three calls every array has length 3.
    ''' </summary>
    Public Sub add(ByVal a_EventName As String, ByVal a_EventGroupNumber As Integer, ByVal a_EventNumber As Integer, ByVal a_ErrorCategory As Byte)
        ReDim Preserve Me.m_EventName(Me.m_EventName.Length)
        Me.m_EventName(Me.m_EventName.Length - 1) = a_EventName
        ReDim Preserve Me.m_EventGroupNumber(Me.m_EventGroupNumber.Length)
        Me.m_EventGroupNumber(Me.m_EventGroupNumber.Length - 1) = a_EventGroupNumber
        ReDim Preserve Me.m_EventNumber(Me.m_EventNumber.Length)
        Me.m_EventNumber(Me.m_EventNumber.Length - 1) = a_EventNumber
        ReDim Preserve Me.m_ErrorCategory(Me.m_ErrorCategory.Length)
        Me.m_ErrorCategory(Me.m_ErrorCategory.Length - 1) = a_ErrorCategory
    End Sub

    Public Function GetEventName(ByVal index As Integer) As String
        ' An out-of-range index, including a negative one, returns an empty string instead of
        ' throwing.
        If index >= 0 And index < Me.m_EventName.Length Then
            Return Me.m_EventName(index)
        Else
            Return ""
        End If
    End Function

    Public Function GetEventGroupNumber(ByVal index As Integer) As Integer
        If index >= 0 And index < Me.m_EventGroupNumber.Length Then
            Return Me.m_EventGroupNumber(index)
        Else
            ' Nothing converts to 0 for an Integer, so a caller cannot tell an out-of-range index
            ' from a stored 0.
            Return Nothing
        End If
    End Function

    Public Function GetEventNumber(ByVal index As Integer) As Integer
        If index >= 0 And index < Me.m_EventNumber.Length Then
            Return Me.m_EventNumber(index)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetErrorCategory(ByVal index As Integer) As Byte
        If index >= 0 And index < Me.m_ErrorCategory.Length Then
            Return Me.m_ErrorCategory(index)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetSize() As Integer
        Return Me.m_EventName.Length
    End Function

End Class
End Namespace
