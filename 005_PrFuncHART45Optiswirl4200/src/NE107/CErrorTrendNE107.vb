Namespace NE107
Public Class CErrorTrendNE107
    Private m_NE107Info As NE107Info.InformationSet

    ''' <summary>
    ''' Only the constructor with a path loads groups, events and categories; this one skips
    ''' loading.
    ''' </summary>
    Public Sub New()
        Me.m_NE107Info = New NE107Info.InformationSet()
    End Sub

    Public Sub New(ByVal a_AppPath As String)
        Me.m_NE107Info = New NE107Info.InformationSet()
        Me.m_NE107Info.LoadGroupsAndEvents(a_AppPath)
        Me.m_NE107Info.LoadCategories(a_AppPath)
    End Sub


    ''' <summary>
    '''  returns all event names from ne107info.xml in CErrorEventInformation
    ''' </summary>
    ''' <returns type="CErrorEventInformation"> all names of trend information as string 
    '''  (e.g. Calibration mode, ..)</returns>
    ''' <remarks></remarks>
    Public Function GetNe107EventNames() As CErrorEventInformation
        Dim returnValue As New CErrorEventInformation()

        ' Groups that are Nothing are skipped; every event of a kept group gets that group's ID
        ' and category.
        Dim eventGroups As System.Collections.ArrayList = Me.m_NE107Info.GetEventGroups(False)

        For eventGroupIndex As Integer = 0 To eventGroups.Count - 1
            Dim eventGroup As NE107Info.EventGroup = CType(eventGroups(eventGroupIndex), NE107Info.EventGroup)
            If Not eventGroup Is Nothing Then
                Dim events As System.Collections.ArrayList = eventGroup.GetAllEvents()

                For eventIndex As Integer = 0 To events.Count - 1

                    Dim theEvent As NE107Info.Event = CType(events(eventIndex), NE107Info.Event)

                    Dim eventName As String = theEvent.labelRef
                    ' CByte throws OverflowException when the category mask is above 255.
                    Dim errorCategory As Byte = CByte(eventGroup.categoryMask)

                    ' not fixed mapped events are treated as failures (to be shure to display them correct)
                    If Not eventGroup.mappingFixed Then
                        errorCategory = &H80
                    End If

                    returnValue.add(theEvent.labelRef, CInt(eventGroup.ID), CInt(theEvent.ID), errorCategory)
                Next

            End If

        Next

        Return returnValue
    End Function
End Class
End Namespace
