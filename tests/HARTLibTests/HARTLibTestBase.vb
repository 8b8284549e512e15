Imports System.Reflection
Imports DtmMainLib
Imports IKS.DTM.PrivateFunctions

' Opens a HARTLib function the way the frame does (GUI control in a window) and drives it like a user.
Public Class HARTLibTestBase
    Inherits FrameTestBase
    Implements IDisposable

    Protected ReadOnly Messages As New List(Of String)

    Public Sub New()
        CAppEnvironment.MessageHook = Function(text, caption, buttons)
                                          Messages.Add(text)
                                          Return DialogResult.Yes
                                      End Function
    End Sub

    ''' <summary>Opens the function in the DTM's GUI control, shown in a window; returns the function's control.</summary>
    Protected Function Open(id As String, Optional online As Boolean = True) As Control
        If Frame Is Nothing Then StartDtm(online)
        Return OpenInWindow(id)
    End Function

    Protected Function Device(item As String) As String
        Return Frame.Device.GetValue(item)
    End Function

    ''' <summary>A mouse click or release on a control that has no PerformClick.</summary>
    Protected Shared Sub Raise(c As Control, handler As String, e As EventArgs)
        c.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    Protected Shared Sub ClickPicture(button As Control)
        Click(button.Controls(0))
    End Sub

    Protected Shared Sub MouseUp(c As Control)
        Raise(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindow()
        CAppEnvironment.MessageHook = Nothing
    End Sub
End Class
