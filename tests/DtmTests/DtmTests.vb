Imports System.IO
Imports System.Reflection
Imports Xunit
Imports FdtFrame
Imports IKS.DTM.FDT.Runtime

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' D1-D3: the DTM found, created and listed by the frame, its About text, its registration.
Public Class DtmTests
    Inherits FrameTestBase

    <Fact>
    Public Sub FrameFindsTheRegisteredDtmCreatesItAndListsItsFunctions()
        Dim dtm = StartDtm()
        ' The frame is expected to create the concrete CDtmMain and to list the HART device-state
        ' function among its functions.
        Assert.IsType(Of ha45cd01_1_00.CDtmMain)(dtm)
        Assert.Contains(dtm.GetFunctions(), Function(f) f.Key = "PW_DeviceStateHART")
    End Sub

    ''' <summary>
    ''' The timer is started before AboutDialog because its tick, every 50 ms, finds the shown form
    ''' by its private msgbox_text field, copies the text, stops itself and closes the form so the
    ''' call can end. The text stays Nothing if no such form appears.
    ''' </summary>
    Private Shared Function AboutText(dtm As ha45cd01_1_00.CDtmMain) As String
        Dim text As String = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If field IsNot Nothing Then
                                           text = CStr(field.GetValue(f))
                                           timer.Stop()
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        dtm.AboutDialog()
        Return text
    End Function

    <Fact>
    Public Sub AboutShowsTheVersionOnlyOnceTheDtmIsInitialised()
        Dim before As New ha45cd01_1_00.CDtmMain()
        ' A CDtmMain not started through the frame shows the prefix with nothing after it. Once
        ' started, the version shown is its assembly's own.
        Assert.Equal("IKS DTM Version: ", AboutText(before))
        Dim dtm = CType(StartDtm(), ha45cd01_1_00.CDtmMain)
        Dim v = GetType(ha45cd01_1_00.CDtmMain).Assembly.GetName().Version
        Assert.Equal("IKS DTM Version: " & v.ToString(), AboutText(dtm))
    End Sub

    <Fact>
    Public Sub UnregisterRemovesTheDtmFromTheFrameAndRegisterBringsItBack()
        StartDtm()
        ' StartDtm above has registered the assembly, so unregistering here removes it from the
        ' list and makes a new frame's StartDtm throw. Registering again restores creation.
        ha45cd01_1_00.CDtmGUIControl.UnregisterFunction(GetType(ha45cd01_1_00.CDtmGUIControl))
        Assert.DoesNotContain(CRTRegisterServices.GetRegisteredAssemblies(), Function(p) p.EndsWith(CFrame.DtmAssemblyFile))
        Assert.Throws(Of InvalidOperationException)(Sub() Call New CFrame().StartDtm())
        ha45cd01_1_00.CDtmGUIControl.RegisterFunction(GetType(ha45cd01_1_00.CDtmGUIControl))
        Assert.IsType(Of ha45cd01_1_00.CDtmMain)(New CFrame().StartDtm())
    End Sub
End Class
