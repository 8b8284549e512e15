Imports System.Reflection
Imports DtmMainLib

' Starts the program's chain as the frame does and opens a device function (part 005) in a shown window;
' message boxes are answered by MessageAnswer and recorded in Messages.
Public Class DialogTestBase
    Inherits FrameTestBase
    Implements IDisposable

    Protected ReadOnly Messages As New List(Of String)
    Protected MessageAnswer As DialogResult = DialogResult.No

    Public Sub New()
        CAppEnvironment.MessageHook = Function(text, caption, buttons)
                                          Messages.Add(text)
                                          Return If(buttons = MessageBoxButtons.OK, DialogResult.OK, MessageAnswer)
                                      End Function
    End Sub

    Protected Function Ctl(Of T As Control)(name As String) As T
        Return DirectCast(Gui.Controls.Find(name, True).First(), T)
    End Function

    Protected Function All(Of T As Control)(Optional root As Control = Nothing) As IEnumerable(Of T)
        Dim found As New List(Of T)
        For Each c As Control In If(root, Gui).Controls
            If TypeOf c Is T Then found.Add(DirectCast(c, T))
            found.AddRange(All(Of T)(c))
        Next
        Return found
    End Function

    Protected Function Device(item As String) As Integer
        Return CFunctionArgument.ToInt(Frame.Device.GetValue(item))
    End Function

    Protected Function Param(name As String) As String
        Return Frame.Dtm.GetParameter(name).Value
    End Function

    ''' <summary>Types a text into a box and leaves it.</summary>
    Protected Shared Sub Type(box As TextBox, text As String)
        box.Text = text
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
    End Sub

    ''' <summary>Lets the device's answers and the host's update round trips run.</summary>
    Protected Shared Sub Settle()
        WaitFor(Function() False, 200)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindow()
        CAppEnvironment.MessageHook = Nothing
    End Sub
End Class
