Option Explicit On
Option Strict On

''' <summary>
''' This class helps to handle the displayed parameter of the DD.
''' 
''' The parameter of the DD will be added(enabled, show) or subed(disbaled, hidden) by their group membership.
''' This class is for organizing this.
''' </summary>
Public Class GroupManagement

    ' This collection saves all groups
    Private m_Group As New Collection

    ''' <summary>
    ''' Add all groups to the active collection
    ''' </summary>
    ''' <param name="groupString">The strings can save multiple groups, if they are separated by commas</param>
    Public Sub addAllGroups(ByVal groupString() As String)

        ' Each element may hold several comma-separated groups. Spaces are removed later, so "A,
        ' B" adds "A" and "B".
        For i As Integer = 0 To groupString.Length - 1

            Dim groups() As String = groupString(i).Split(","c)

            For j As Integer = 0 To groups.Length - 1
                addSingleGroup(groups(j))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sub all groups from the active collection
    ''' </summary>
    ''' <param name="groupString">The strings can save multiple groups, if they are separated by commas</param>
    Public Sub subAllSpecifiedGroups(ByVal groupString() As String)
        For i As Integer = 0 To groupString.Length - 1

            Dim groups() As String = groupString(i).Split(","c)

            For j As Integer = 0 To groups.Length - 1
                subSingleGroup(groups(j))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sub all inverted groups/parameter
    ''' </summary>
    ''' <param name="groupString">The strings can save multiple groups, if they are separated between the array strings</param>
    Public Sub subInvertedGroupsIfAvailableExist(ByVal groupString() As String, ByVal validIndex As Integer)

        'Save valid groups
        Dim availableGroups As New GroupManagement
        ' Only the element at validIndex counts as valid. Every other group named anywhere in
        ' groupString is removed unless that element also lists it.
        availableGroups.addValidGroupsWithoutCheck(groupString, validIndex)

        'Find inverted groups and sub them, if they are NOT available
        For i As Integer = 0 To groupString.Length - 1
            Dim groups() As String = groupString(i).Split(","c)

            For j As Integer = 0 To groups.Length - 1
                ' The check is against the valid set only. With {"A,B","C","B,D"} and validIndex
                ' 2, A and C are removed but B stays, even though element 0 also lists B.
                If availableGroups.groupIsInserted(groups(j)) = False Then
                    'group is NOT valid, it must hidden(disabled)

                    Me.subSingleGroup(groups(j))
                End If
            Next
        Next

        ' The helper is local to this call, so clearing it does not touch this instance's groups.
        availableGroups.clear()
        availableGroups = Nothing
    End Sub

    ''' <summary>
    ''' Add all groups to the active collection with checking the active groups
    ''' </summary>
    ''' <param name="groupString">The strings can save multiple groups, if they are separated between the array strings</param>
    ''' <param name="validIndex">The array index point to the valid groups/parameter</param>
    ''' <param name="allEverAllowedGroups">
    ''' Only groups will be added, which are NOT inserted in the parameter(all ever active ones)
    ''' </param>
    ''' <remarks>Method is more or less the opposite of subInvertedGroupsIfAvailableExist</remarks>
    Public Sub addValidGroupsWithCheck(ByVal groupString() As String, ByVal validIndex As Integer, ByRef allEverAllowedGroups As GroupManagement)

        ' Only one element is read, so validIndex must lie inside groupString or an
        ' IndexOutOfRangeException is thrown.
        Dim groups() As String = groupString(validIndex).Split(","c)

        For j As Integer = 0 To groups.Length - 1
            ' Groups already held by allEverAllowedGroups are skipped. The lookup there also
            ' ignores spaces.
            If Not allEverAllowedGroups.groupIsInserted(groups(j)) Then
                Me.addSingleGroup(groups(j))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the groups of element validIndex without any filter. Duplicates are dropped by
    ''' addSingleGroup.
    ''' </summary>
    Public Sub addValidGroupsWithoutCheck(ByVal groupString() As String, ByVal validIndex As Integer)

        Dim groups() As String = groupString(validIndex).Split(","c)

        For j As Integer = 0 To groups.Length - 1
            Me.addSingleGroup(groups(j))

        Next
    End Sub

    ''' <summary>
    ''' Subs a single group with check if it is inserted
    ''' </summary>
    ''' <param name="groupString">The string is one group without separation</param>
    Public Sub subSingleGroup(ByVal groupString As String)
        ' Stored names never contain spaces because addSingleGroup strips them too, so " A" still
        ' matches a stored "A".
        groupString = groupString.Replace(" ", "")

        ' Collection is 1-based.
        For i As Integer = 1 To m_Group.Count
            If CStr(m_Group(i)) = groupString Then
                ' Exit For is needed because the loop bound was taken before the removal. Going on
                ' would index past the shrunken Count. At most one match exists, since adds reject
                ' duplicates.
                m_Group.Remove(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds a single group
    ''' </summary>
    ''' <param name="myNewGroup">The string is only one group without separation</param>
    Public Sub addSingleGroup(ByVal myNewGroup As String)
        myNewGroup = myNewGroup.Replace(" ", "")

        ' This keeps each group name in the collection at most once.
        If groupIsInserted(myNewGroup) Then Return

        m_Group.Add(myNewGroup)
    End Sub

    ''' <summary>
    ''' Checks if a specified group is inserted
    ''' </summary>
    ''' <param name="myGroup">Only 1 group without separaton strings</param>
    ''' <returns>True= Specified group exist, False if not</returns>
    Public Function groupIsInserted(ByVal myGroup As String) As Boolean
        myGroup = myGroup.Replace(" ", "")

        For j As Integer = 1 To m_Group.Count
            If CStr(m_Group(j)) = myGroup Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function hasGroups() As Boolean
        If (m_Group.Count > 0) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub clear()
        ' Repeatedly removing index 1 empties the 1-based Collection.
        While m_Group.Count > 0
            m_Group.Remove(1)
        End While
    End Sub

End Class
