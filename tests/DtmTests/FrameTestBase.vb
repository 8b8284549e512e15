Imports System.IO
Imports System.Reflection
Imports FdtFrame
Imports DtmMainLib.DtmMain

' Starts the program's chain as the frame does: registration, creation by ProgId, initialisation, the device.
Public Class FrameTestBase
    Protected Shared ReadOnly InstallPath As String = Path.GetDirectoryName(GetType(FrameTestBase).Assembly.Location)
    Protected Frame As CFrame

    Shared Sub New()
        Environment.SetEnvironmentVariable("FDT_DTM_REGISTRY", Path.Combine(Path.GetTempPath(), "fdt-registry-" & Process.GetCurrentProcess().Id))
    End Sub

    Protected Function StartDtm(Optional online As Boolean = True) As CDtmMainPrototypeHART
        CFrame.RunComRegistration(Path.Combine(InstallPath, CFrame.DtmAssemblyFile), True)
        Frame = New CFrame()
        Frame.StartDtm()
        If online Then Frame.Connect()
        Return Frame.Dtm
    End Function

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
