Imports Xunit
Imports DtmMainLib
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI.Controls

' H1-H10: each HARTLib function opened through the frame, the DTM and its data model against the device stand-in;
' then the rules they rest on.
Public Class HARTLibTests
    Inherits HARTLibTestBase

    ''' <summary>
    ''' Offline panels are returned at once, and online ones only after the panel has enabled
    ''' itself.
    ''' </summary>
    Private Function SimPanel(id As String, online As Boolean) As Control
        Dim ctrl = Open(id, online)
        If online Then Assert.True(WaitFor(Function() ctrl.Enabled), "panel ready")
        Return ctrl
    End Function

    <Fact>
    Public Sub H1_CurrentOutputSimulationStartsTheFixedCurrentAndStopsIt()
        ' Open starts an online DTM when no frame exists yet. Starting the simulation is expected
        ' to fix the loop current at 4 mA, and stopping it to set 0.
        Dim ctrl = Open("HARTCurrentOutputSimulation")
        Dim button = Find(ctrl, "btn_StartStopSimulation")
        ClickPicture(button)
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_State").Text = "HARTLib.SIM_Active"))
        Assert.Equal(4.0, CDbl(Device("LoopCurrentFixed")))
        ClickPicture(button)
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_State").Text = "HARTLib.SIM_Inactive"))
        Assert.Equal(0.0, CDbl(Device("LoopCurrentFixed")))
    End Sub

    <Fact>
    Public Sub H2_CalibrationWizardTrimsAt4And20mAAndLeavesTheFixedCurrent()
        Dim ctrl = Open("HARTCurrentOutputCalibration")
        Dim bar = CType(Find(ctrl, "CJaldetoProgressBar1"), CJaldetoProgressBar)
        Dim reading = Find(ctrl, "TextBox1"), setValue = CType(Find(ctrl, "CJaldetoButton1"), Button)
        ' Two Next clicks reach the step that fixes 4 mA. Back is expected to be disabled while a
        ' fixed current is applied.
        bar.NextButton.PerformClick()
        bar.NextButton.PerformClick()
        Assert.True(WaitFor(Function() Device("LoopCurrentFixed") = "4"))
        Assert.False(bar.BackButton.Enabled)
        ' The typed reading is stored unchanged as the zero trim, and at the next step as the gain
        ' trim.
        reading.Text = "4.01"
        setValue.PerformClick()
        Assert.True(WaitFor(Function() Device("LoopCurrentTrimZero") = "4.01"))
        bar.NextButton.PerformClick()
        Assert.True(WaitFor(Function() Device("LoopCurrentFixed") = "20"))
        Assert.False(bar.BackButton.Enabled)
        reading.Text = "19.95"
        setValue.PerformClick()
        Assert.True(WaitFor(Function() Device("LoopCurrentTrimGain") = "19.95"))
        ' The final Next releases the fixed current to 0, and no message may be raised across the
        ' whole run.
        bar.NextButton.PerformClick()
        Assert.True(WaitFor(Function() Device("LoopCurrentFixed") = "0"))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub H3_DiagnosisTreeShowsTheBitsSetInTheDeviceBySeverity()
        StartDtm()
        ' The values 13 (bits 8, 4 and 1) and 6 (bits 4 and 2) set five bits in all. The tree is
        ' expected to show five categories in severity order, each led by the entry named below.
        Frame.SetValue("DiagnosisStatus1=13")
        Frame.SetValue("DiagnosisStatus2=6")
        ' Open reuses the frame started above, so the status set before it is what the dialog
        ' reads.
        Dim ctrl = Open("HARTDiagnosis")
        Dim tree = CType(Find(ctrl, "tvw_ActiveDiagnosisValues"), TreeView)
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_StatusUpdated").Text = "HARTLib.LBL_StatusUpdated5"))
        Assert.Equal({"HARTLib.DeviceFailure", "HARTLib.FunctionCheck", "HARTLib.OutOfSpecification", "HARTLib.Warning", "HARTLib.Information"},
                     tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        Assert.Equal({"Sensor failure", "Simulation active", "Flow above range", "Totalizer overflow", "Power on reset"},
                     tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Nodes(0).Text).ToArray())
    End Sub

    <Fact>
    Public Sub H4_DiagnosisOverviewShowsTheWorstStatusAndTheSelectedValueAndItsIconOpensTheDiagnosis()
        StartDtm()
        ' A single value 8 in the first status byte is expected to rank as out of specification.
        ' The measurement line shows the selected value with its unit.
        Frame.SetValue("DiagnosisStatus1=8")
        Dim ctrl = Open("HARTDiagnosisOverview")
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_DeviceStatus").Text = "HARTLib.OutOfSpecification"))
        Assert.Equal("VolumeFlow: 12.50  m³/h", Find(ctrl, "lbl_MeasurementValue").Text)
        Dim requested As String = Nothing
        ' The request carries a function id, which is resolved through the frame to HARTDiagnosis.
        AddHandler Gui.OpenFunctionRequested, Sub(s, e) requested = Frame.FindFunction(e.FunctionId)
        Click(Find(ctrl, "pbx_StatusIcon"))
        Assert.Equal("HARTDiagnosis", requested)
    End Sub

    <Fact>
    Public Sub H5_FlowSimulationSendsTheSliderValueAndStops()
        Dim ctrl = SimPanel("HARTFlowSimulation", True)
        Assert.Equal("m³/h", Find(ctrl, "lbl_Unit1").Text)
        ' Starting marks device variable 0 as simulated with property value 128.
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_SimStatus").Text = "HARTLib.SIM_Active"))
        Assert.Equal("128", Device("DV_Properties.0"))
        Dim slider = CType(Find(ctrl, "tbr_SimulationValue"), TrackBar)
        ' The value is sent on the mouse release raised here. The wait also covers the panel
        ' enabling itself again after the write.
        slider.Value = 50
        MouseUp(slider)
        Assert.True(WaitFor(Function() Device("DV_Value") = "50" AndAlso ctrl.Enabled))
        ' A value typed into the box and confirmed with Enter is sent too.
        Dim box = Find(ctrl, "tbx_SimulationValue")
        box.Focus()
        ' Each character is sent as a WM_CHAR (0x102) message through the box's WndProc, as typing
        ' would send it, and Enter is then raised through OnKeyDown.
        Dim wndProc = GetType(TextBox).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each key In "25"
            wndProc.Invoke(box, {Message.Create(box.Handle, &H102, New IntPtr(AscW(key)), IntPtr.Zero)})
        Next
        Raise(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.True(WaitFor(Function() Device("DV_Value") = "25" AndAlso ctrl.Enabled))
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_SimStatus").Text = "HARTLib.SIM_Inactive"))
        ' Stopping clears the simulation flag, the command and the value back to 0.
        Assert.Equal({"0", "0", "0"}, {Device("DV_Properties.0"), Device("DV_Command"), Device("DV_Value")})
    End Sub

    <Fact>
    Public Sub H6_TemperatureSimulationSimulatesDeviceVariable1()
        Dim ctrl = SimPanel("HARTTemperatureSimulation", True)
        Assert.Equal("°C", Find(ctrl, "lbl_Unit1").Text)
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        ' This panel works on device variable 1: its flag becomes 128, DV_Code becomes 1, and the
        ' first value sent is -40.
        Assert.True(WaitFor(Function() Device("DV_Properties.1") = "128"))
        Assert.Equal("1", Device("DV_Code"))
        Assert.Equal(-40.0, CDbl(Device("DV_Value")))
        ' A slider moved with the keyboard sends its value too.
        Assert.True(WaitFor(Function() ctrl.Enabled))
        Dim slider = CType(Find(ctrl, "tbr_SimulationValue"), TrackBar)
        slider.Value = 50
        ' The key release after the slider moves sends a new value, which only has to differ from
        ' -40.
        Raise(slider, "OnKeyUp", New KeyEventArgs(Keys.Right))
        Assert.True(WaitFor(Function() CDbl(Device("DV_Value")) <> -40.0))
    End Sub

    <Fact>
    Public Sub H7_GenericSimulationSimulatesDeviceVariable2()
        Dim ctrl = SimPanel("HARTGenericSimulation", True)
        Assert.Equal("bar", Find(ctrl, "lbl_Unit1").Text)
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        Assert.True(WaitFor(Function() Device("DV_Properties.2") = "128" AndAlso ctrl.Enabled))
        Dim slider = CType(Find(ctrl, "tbr_SimulationValue"), TrackBar)
        slider.Value = 25
        MouseUp(slider)
        ' Slider position 25 is expected to send 10, so the position is scaled before it is
        ' written.
        Assert.True(WaitFor(Function() Device("DV_Value") = "10"))
    End Sub

    <Fact>
    Public Sub H8_TotalizerSimulationSetsTheTypedValue()
        Dim ctrl = SimPanel("HARTTotSimulation", True)
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        Assert.True(WaitFor(Function() Device("DV_Properties.3") = "128"))
        Dim setValue = CType(Find(ctrl, "btn_SetValue"), Button)
        Assert.True(WaitFor(Function() setValue.Enabled))
        ' The totalizer value is taken from the text box and sent by the button, once the button
        ' has been enabled.
        Find(ctrl, "tbx_SimulationValue").Text = "1234.5"
        setValue.PerformClick()
        Assert.True(WaitFor(Function() Device("DV_Value") = "1234.5"))
    End Sub

    <Fact>
    Public Sub H9_DeviceStateHARTMapsTheHARTStatus()
        StartDtm()
        ' Device status 16 and 9 both map to 4 in the second argument, and the function reports
        ' True each time. args is filled anew on each run.
        Frame.SetValue("DeviceStatus=16")
        Dim args As IFunctionArgument() = Nothing
        Assert.Equal(True, RunFunction("PW_DeviceStateHART", args))
        Assert.Equal(4, args(1).IntValue)
        Frame.SetValue("DeviceStatus=9")
        Assert.Equal(True, RunFunction("PW_DeviceStateHART", args))
        Assert.Equal(4, args(1).IntValue)
    End Sub

    ''' <summary>
    ''' Reuses the frame if one exists, otherwise starts offline. The date is written to the device
    ''' item, and the function's first argument comes back with its flags and message.
    ''' </summary>
    Private Function CheckDate(value As String, ByRef arg As IFunctionArgument) As Boolean
        If Frame Is Nothing Then StartDtm(False)
        Frame.SetValue("DeviceDate=" & value)
        Dim args As IFunctionArgument() = Nothing
        Dim result = CBool(RunFunction("CheckHARTDateRange", args))
        arg = args(0)
        Return result
    End Function

    <Fact>
    Public Sub H10_CheckHARTDateRangeAcceptsADeviceDate()
        Dim arg As IFunctionArgument = Nothing
        ' A date in RFC 1123 form is accepted with no flags and an empty error message.
        Assert.True(CheckDate("Mon, 01 Jan 2024 00:00:00 GMT", arg))
        Assert.Equal(TParameterFlags.None, arg.ParameterFlags)
        Assert.Equal("", arg.ErrorMessage)
    End Sub

    ' --- the rules the jobs rest on ---

    <Fact>
    Public Sub DateAfter2155OrUnreadableIsFlagged()
        Dim arg As IFunctionArgument = Nothing
        ' Year 2156 lies past the range and is flagged with the invalid-date text. A date in ISO
        ' form gets the same range flag.
        Assert.False(CheckDate("Thu, 01 Jan 2156 00:00:00 GMT", arg))
        Assert.Equal(TParameterFlags.ERROR_RANGE, arg.ParameterFlags)
        Assert.Equal("HARTLib.InvalidDateValue", arg.ErrorMessage)
        Assert.False(CheckDate("2024-01-01", arg))
        Assert.Equal(TParameterFlags.ERROR_RANGE, arg.ParameterFlags)
    End Sub

    <Fact>
    Public Sub CalibrationRefusesAReadingOutsideItsInclusiveRange()
        Dim ctrl = Open("HARTCurrentOutputCalibration")
        Dim bar = CType(Find(ctrl, "CJaldetoProgressBar1"), CJaldetoProgressBar)
        bar.NextButton.PerformClick()
        bar.NextButton.PerformClick()
        Assert.True(WaitFor(Function() Device("LoopCurrentFixed") = "4"))
        Dim reading = Find(ctrl, "TextBox1"), setValue = CType(Find(ctrl, "CJaldetoButton1"), Button)
        ' 4.21 is refused with a message while 4.2 is stored, so the upper limit at the 4 mA step
        ' is 4.2 and is inclusive.
        reading.Text = "4.21"
        setValue.PerformClick()
        Assert.Equal({"HARTLib.MsgCurrentOutputSimulationInvalidValue"}, Messages)
        reading.Text = "4.2"
        setValue.PerformClick()
        Assert.True(WaitFor(Function() Device("LoopCurrentTrimZero") = "4.2"))
        ' Close is expected to refuse while the wizard is under way.
        Assert.False(CType(ctrl, IExternGUIControl).Close())
    End Sub

    <Fact>
    Public Sub CalibrationInAWriteProtectedDeviceSaysSoAndReturnsToTheStart()
        StartDtm()
        ' With write protection set, the step that would fix 4 mA reports it and returns the
        ' wizard to state 0, leaving the fixed current at 0.
        Frame.SetValue("WriteProtect=1")
        Dim ctrl = Open("HARTCurrentOutputCalibration")
        Dim bar = CType(Find(ctrl, "CJaldetoProgressBar1"), CJaldetoProgressBar)
        bar.NextButton.PerformClick()
        bar.NextButton.PerformClick()
        Assert.True(WaitFor(Function() Messages.Contains("HARTLib.MsgDeviceInWriteProtMode")))
        Assert.Equal(0, CType(ctrl, JALDETO.GUI.CJaldetoAuxGUIMethod).State)
        Assert.Equal("0", Device("LoopCurrentFixed"))
    End Sub

    <Fact>
    Public Sub CalibrationStep2WithoutConnectionGoesBackToStep1()
        Dim ctrl = Open("HARTCurrentOutputCalibration", False)
        Dim wizard = CType(ctrl, JALDETO.GUI.CJaldetoAuxGUIMethod)
        ' Setting the state directly to 2 on an offline panel is refused with the connection
        ' message and returns the wizard to state 1.
        wizard.State = 2
        Assert.Equal({"HARTLib.MsgConnectionNotEstablished"}, Messages.ToArray())
        Assert.Equal(1, wizard.State)
    End Sub

    <Fact>
    Public Sub OverviewShowsTheMostSevereCategoryAndInformationAsNoError()
        StartDtm()
        ' Values 32 and 1 are expected to show maintenance required. StartDtm then builds a new
        ' frame before value 4 is set in the second byte, which counts as no error.
        Frame.SetValue("DiagnosisStatus1=32")
        Frame.SetValue("DiagnosisStatus2=1")
        Dim ctrl = Open("HARTDiagnosisOverview")
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_DeviceStatus").Text = "HARTLib.MaintenanceRequired"))
        StartDtm()
        Frame.SetValue("DiagnosisStatus2=4")
        ctrl = Open("HARTDiagnosisOverview")
        Assert.True(WaitFor(Function() Find(ctrl, "lbl_DeviceStatus").Text = "HARTLib.NoError"))
    End Sub

    <Fact>
    Public Sub OverviewWithTheStatusDisplayOffReadsNothingWhenAValueIsSelected()
        StartDtm(False)
        ' With the status display off, choosing the last entry of the value menu is expected to
        ' leave the status label at its disabled text.
        Frame.SetValue("StatusDisplayEnabled=0")
        Dim ctrl = Open("HARTDiagnosisOverview", False)
        Dim menu = Find(ctrl, "pbx_ValueSelection").ContextMenuStrip
        CType(menu.Items(menu.Items.Count - 1), ToolStripMenuItem).PerformClick()
        Assert.Equal("HARTLib.StatusUpdateDisabled", Find(ctrl, "lbl_DeviceStatus").Text)
    End Sub

    <Fact>
    Public Sub SimulationPanelShowsASimulationAlreadyRunningInTheDevice()
        StartDtm()
        ' A simulation already flagged in the device shows as active on opening, and the button
        ' then stops it.
        Frame.SetValue("DV_Properties.0=128")
        Dim ctrl = SimPanel("HARTFlowSimulation", True)
        Assert.Equal("HARTLib.SIM_Active", Find(ctrl, "lbl_SimStatus").Text)
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        Assert.True(WaitFor(Function() Device("DV_Properties.0") = "0"))
    End Sub

    <Fact>
    Public Sub ClosingTheSimulationWhileAValueIsWrittenKeepsItOpenThenStopsTheSimulation()
        Dim ctrl = SimPanel("HARTFlowSimulation", True)
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        Assert.True(WaitFor(Function() Device("DV_Properties.0") = "128" AndAlso ctrl.Enabled))
        Dim slider = CType(Find(ctrl, "tbr_SimulationValue"), TrackBar)
        slider.Value = 50
        ' CloseFunction refuses while the value write keeps the panel disabled. Once the panel is
        ' enabled again, closing succeeds, stops the simulation, and the device ends disconnected.
        MouseUp(slider)
        Assert.False(Gui.CloseFunction())
        Assert.True(WaitFor(Function() ctrl.Enabled))
        Assert.True(Gui.CloseFunction())
        Assert.True(WaitFor(Function() Device("DV_Properties.0") = "0" AndAlso Not Frame.Device.Connected))
    End Sub

    <Fact>
    Public Sub SimulationRefusedByTheDeviceShowsTheCommunicationError()
        StartDtm()
        ' Write protection makes the device refuse the start. The error message is shown and the
        ' status stays inactive.
        Frame.SetValue("WriteProtect=1")
        Dim ctrl = SimPanel("HARTFlowSimulation", True)
        Assert.Equal("m³/h", Find(ctrl, "lbl_Unit1").Text)
        ClickPicture(Find(ctrl, "CSimulationButton1"))
        Assert.True(WaitFor(Function() Messages.Contains("HARTLib.Msg_SimulationCommError")))
        Assert.Equal("HARTLib.SIM_Inactive", Find(ctrl, "lbl_SimStatus").Text)
    End Sub

    <Fact>
    Public Sub OfflineThePanelsStayDisabled()
        ' Open starts an offline frame for the first id and reuses it for the others, and each
        ' panel must stay disabled.
        For Each id In {"HARTCurrentOutputSimulation", "HARTFlowSimulation", "HARTDiagnosis"}
            Assert.False(Open(id, False).Enabled, id)
        Next
    End Sub
End Class
