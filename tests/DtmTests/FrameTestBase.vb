Imports System.IO
Imports System.Reflection
Imports FdtFrame
Imports DtmMainLib.DtmMain
Imports DtmMainLib.GUI

' Starts the program's chain as the frame does: registration, creation by ProgId, initialisation, the device.
Public Class FrameTestBase
    Protected Shared ReadOnly InstallPath As String = Path.GetDirectoryName(GetType(FrameTestBase).Assembly.Location)
    Protected Frame As CFrame
    Protected Gui As CJaldetoActiveXInterface
    Private m_Window As Form

    Shared Sub New()
        Environment.SetEnvironmentVariable("FDT_DTM_REGISTRY", Path.Combine(Path.GetTempPath(), "fdt-registry-" & Process.GetCurrentProcess().Id))
    End Sub

    Protected Function StartDtm(Optional online As Boolean = True) As CDtmMainPrototypeHART
        Return StartDtm(online, New String() {})
    End Function

    ''' <summary>Starts the DTM, puts NAME=VALUE settings into parameters or device items, connects when online.</summary>
    Protected Function StartDtm(online As Boolean, ParamArray settings As String()) As CDtmMainPrototypeHART
        CFrame.RunComRegistration(Path.Combine(InstallPath, CFrame.DtmAssemblyFile), True)
        Frame = New CFrame()
        Frame.StartDtm()
        For Each s In settings
            Frame.SetValue(s)
        Next
        If online Then Frame.Connect()
        Return Frame.Dtm
    End Function

    ''' <summary>Opens a function in the DTM's GUI control, shown in a window as in the frame (the function open
    ''' before is closed first); returns the function's control.</summary>
    Protected Function OpenInWindow(id As String) As Control
        CloseWindow()
        m_Window = New Form With {.Size = New Size(1000, 800)}
        Gui = Frame.CreateGuiControl()
        Gui.Dock = DockStyle.Fill
        m_Window.Controls.Add(Gui)
        m_Window.Show()
        Gui.OpenFunction(Frame.Dtm, id)
        Return Gui.FunctionControl.ExternControl
    End Function

    Protected Sub CloseWindow()
        If Gui IsNot Nothing Then Gui.CloseFunction()
        If m_Window IsNot Nothing Then m_Window.Dispose()
    End Sub

    ''' <summary>The control of that name anywhere below root, or Nothing.</summary>
    Protected Shared Function Find(root As Control, name As String) As Control
        For Each c As Control In root.Controls
            If c.Name = name Then Return c
            Dim found = Find(c, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>A click as the user makes it, also on controls without PerformClick (picture buttons).</summary>
    Protected Shared Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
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

    ''' <summary>Runs a non-GUI function through the DTM and returns its result; the arguments it changed come back in args.</summary>
    Protected Function RunFunction(id As String, ByRef args As IKS.DTM.PrivateFunctions.IFunctionArgument()) As Object
        Dim gui = Frame.CreateGuiControl()
        Dim result = gui.OpenFunction(Frame.Dtm, id)
        args = gui.FunctionArguments
        Return result
    End Function
End Class
