Imports System.IO
Imports System.Reflection
Imports DtmMainLib
Imports DtmMainLib.GUI
Imports FdtFrame

' Starts the program's chain as the frame does and opens a device function (part 005) in a shown window;
' message boxes are answered by MessageAnswer and recorded in Messages.
Public Class DialogTestBase
    Implements IDisposable

    Protected Shared ReadOnly InstallPath As String = Path.GetDirectoryName(GetType(DialogTestBase).Assembly.Location)
    Protected Frame As CFrame
    Protected Gui As CJaldetoActiveXInterface
    Protected ReadOnly Messages As New List(Of String)
    Protected MessageAnswer As DialogResult = DialogResult.No
    Private m_window As Form

    Shared Sub New()
        Environment.SetEnvironmentVariable("FDT_DTM_REGISTRY", Path.Combine(Path.GetTempPath(), "fdt-registry-" & Process.GetCurrentProcess().Id))
    End Sub

    ''' <summary>Starts the DTM, puts NAME=VALUE settings into parameters or device items, connects when online.</summary>
    Protected Sub StartDtm(online As Boolean, ParamArray settings As String())
        CAppEnvironment.MessageHook = Function(text, caption, buttons)
                                          Messages.Add(text)
                                          Return If(buttons = MessageBoxButtons.OK, DialogResult.OK, MessageAnswer)
                                      End Function
        CFrame.RunComRegistration(Path.Combine(InstallPath, CFrame.DtmAssemblyFile), True)
        Frame = New CFrame()
        Frame.StartDtm()
        For Each s In settings
            Frame.SetValue(s)
        Next
        If online Then Frame.Connect()
    End Sub

    ''' <summary>Opens a function in the DTM's GUI control, which sits in a shown window as in the frame.</summary>
    Protected Function Open(id As String) As Control
        CloseWindow()
        m_window = New Form With {.Width = 900, .Height = 700}
        Gui = Frame.CreateGuiControl()
        Gui.Dock = DockStyle.Fill
        m_window.Controls.Add(Gui)
        m_window.Show()
        Gui.OpenFunction(Frame.Dtm, id)
        Return Gui.FunctionControl.ExternControl
    End Function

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

    ''' <summary>A click as the user makes it, also on controls without PerformClick (picture buttons).</summary>
    Protected Shared Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Types a text into a box and leaves it.</summary>
    Protected Shared Sub Type(box As TextBox, text As String)
        box.Text = text
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
    End Sub

    ''' <summary>Pumps the UI message loop until the condition holds or the time is up.</summary>
    Protected Shared Function WaitFor(condition As Func(Of Boolean), Optional timeoutMs As Integer = 5000) As Boolean
        Dim sw = Stopwatch.StartNew()
        While Not condition()
            If sw.ElapsedMilliseconds > timeoutMs Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        Return True
    End Function

    Private Sub CloseWindow()
        If Gui IsNot Nothing Then Gui.CloseFunction()
        If m_window IsNot Nothing Then m_window.Dispose()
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
