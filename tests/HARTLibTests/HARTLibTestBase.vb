Imports System.Reflection
Imports DtmMainLib
Imports IKS.DTM.PrivateFunctions

' Opens a HARTLib function the way the frame does (GUI control in a window) and drives it like a user.
Public Class HARTLibTestBase
    Inherits FrameTestBase
    Implements IDisposable

    Protected ReadOnly Messages As New List(Of String)
    Private m_Form As Form

    Public Sub New()
        CAppEnvironment.MessageHook = Function(text, caption, buttons)
                                          Messages.Add(text)
                                          Return DialogResult.Yes
                                      End Function
    End Sub

    ''' <summary>Opens the function in the DTM's GUI control, shown in a window; returns the function's control.</summary>
    Protected Function Open(id As String, Optional online As Boolean = True) As Control
        If Frame Is Nothing Then StartDtm(online)
        If m_Form IsNot Nothing Then m_Form.Dispose()
        m_Form = New Form With {.Size = New Size(1000, 800)}
        Dim gui = Frame.CreateGuiControl()
        gui.Dock = DockStyle.Fill
        m_Form.Controls.Add(gui)
        m_Form.Show()
        Dim ctrl = CType(gui.OpenFunction(Frame.Dtm, id), IExternGUIControl)
        Return ctrl.ExternControl
    End Function

    Protected Function Device(item As String) As String
        Return Frame.Device.GetValue(item)
    End Function

    Protected Shared Function Find(root As Control, name As String) As Control
        For Each c As Control In root.Controls
            If c.Name = name Then Return c
            Dim found = Find(c, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>A mouse click or release on a control that has no PerformClick.</summary>
    Protected Shared Sub Raise(c As Control, handler As String, e As EventArgs)
        c.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    Protected Shared Sub ClickPicture(button As Control)
        Raise(button.Controls(0), "OnClick", EventArgs.Empty)
    End Sub

    Protected Shared Sub MouseUp(c As Control)
        Raise(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CAppEnvironment.MessageHook = Nothing
        If m_Form IsNot Nothing Then m_Form.Dispose()
    End Sub
End Class
