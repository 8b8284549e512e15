Imports Xunit
Imports DtmMainLib
Imports DeviceStandIn

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' P2-P4, P11-P13, P17-P19: the dialogs on the device-function channel through frame, DTM, data model and device
' stand-in; then the rules they rest on.
Public Class DeviceFunctionTests
    Inherits FrameTestBase
    Implements IDisposable

    ''' <summary>
    ''' Texts of every message box shown since the last Start, in order.
    ''' </summary>
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Each asynchronous device write as "item=value", in the order written, so tests can compare
    ''' write sequences.
    ''' </summary>
    Private ReadOnly Writes As New List(Of String)
    ''' <summary>
    ''' The answer given to Yes/No message boxes; all other boxes get OK.
    ''' </summary>
    Private Answer As DialogResult = DialogResult.Yes

    ''' <summary>
    ''' Device values for a device function in progress: FunctionState 3 and a nonzero FunctionTime,
    ''' unlike the values Idle checks.
    ''' </summary>
    Private Shared ReadOnly Running As String() = {"FunctionScope=0", "FunctionChannel=250", "FunctionCode=5", "FunctionStep=1", "FunctionState=3", "FunctionTime=60"}

    Private Sub Start(online As Boolean, ParamArray sets As String())
        ' Replaces the message boxes: each text is recorded, Yes/No boxes get Answer, and all
        ' others get OK.
        CAppEnvironment.MessageHook = Function(text, caption, buttons)
                                          Messages.Add(text)
                                          Return If(buttons = MessageBoxButtons.YesNo, Answer, DialogResult.OK)
                                      End Function
        ' Closing the window and clearing the records first lets a test call Start again for a
        ' second scenario.
        CloseWindow()
        Messages.Clear()
        Writes.Clear()
        StartDtm(online, sets)
        ' Registered after StartDtm, on the device that Frame holds at that point.
        AddHandler Frame.Device.WriteAsyncEvent, Sub(e) Writes.Add(e.Item & "=" & CType(e, CItemEventArgs).Value)
    End Sub

    ''' <summary>
    ''' Walks depth first, yielding each control before its children, so results follow the control
    ''' tree's order.
    ''' </summary>
    Private Shared Iterator Function All(root As Control) As IEnumerable(Of Control)
        For Each c As Control In root.Controls
            Yield c
            For Each d In All(c) : Yield d : Next
        Next
    End Function

    Private Overloads Function Find(Of T As Control)(name As String) As T
        ' A name of Nothing picks the first control of type T in tree order. First throws if
        ' nothing matches, which fails the test.
        Return All(Gui).OfType(Of T)().First(Function(c) name Is Nothing OrElse c.Name = name)
    End Function

    Private Function Dev(item As String) As String
        Return Frame.Device.GetValue(item)
    End Function

    ''' <summary>
    ''' The values the tests treat as a free device-function channel; the tests expect the dialogs
    ''' to leave the channel in this state.
    ''' </summary>
    Private Function Idle() As Boolean
        Return Dev("FunctionScope") = "251" AndAlso Dev("FunctionChannel") = "250" AndAlso Dev("FunctionCode") = "251" AndAlso
            Dev("FunctionStep") = "251" AndAlso Dev("FunctionState") = "0"
    End Function

    ''' <summary>A user's click on the simulation's image button.</summary>
    Private Sub ClickStartStop()
        ' The image button is a PictureBox somewhere inside btn_StartStop; Single fails unless
        ' there is exactly one.
        Click(All(Find(Of Control)("btn_StartStop")).OfType(Of PictureBox)().Single())
    End Sub

    ''' <summary>Starts the simulation and waits until its first values are on the device and it is ready again.</summary>
    Private Function StartSimulation(id As String, ParamArray values As String()) As Control
        Dim dialog = OpenInWindow(id)
        ClickStartStop()
        ' Waits until the dialog is enabled again, FunctionState is 0, and each expected write has
        ' been recorded, in any order and among other writes.
        Assert.True(WaitFor(Function() dialog.Enabled AndAlso Dev("FunctionState") = "0" AndAlso values.All(Function(v) Writes.Contains(v))))
        Return dialog
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindow()
        CAppEnvironment.MessageHook = Nothing
    End Sub

    <Fact>
    Public Sub P2_OneCommandResetWritesItsCommandAndItsButtonComesBackAlsoAfterAFailedWrite()
        Start(True)
        Frame.Device.SetValue("OneCommandReset", "0")
        OpenInWindow("OneCommandReset")
        Dim button = Find(Of Button)("Button1PerformReset")
        button.PerformClick()
        ' The button is disabled while the write runs and must become enabled again afterwards.
        Assert.False(button.Enabled)
        Assert.True(WaitFor(Function() button.Enabled))
        Assert.Equal("1", Dev("OneCommandReset"))

        Frame.Device.Answering = False
        button.PerformClick()
        Assert.True(WaitFor(Function() Messages.Count = 1 AndAlso button.Enabled))
    End Sub

    <Fact>
    Public Sub P3_ResetFunctionRunsTheResetOnTheDeviceFunctionChannelAndLeavesItIdle()
        Start(True)
        OpenInWindow("ResetFunction")
        Dim button = Find(Of Button)("Button1PerformReset")
        button.PerformClick()
        Assert.True(WaitFor(Function() button.Enabled, 10000))
        ' Only the first four writes are compared (scope 0, channel 250, code 3, step 1); after
        ' them the channel must be idle.
        Assert.Equal({"FunctionScope=0", "FunctionChannel=250", "FunctionCode=3", "FunctionStep=1"}, Writes.Take(4))
        Assert.True(Idle())
        Assert.Empty(Messages)
        Assert.True(Gui.CloseFunction())
    End Sub

    <Fact>
    Public Sub P4_TotalizersRunTheirFunctionsOnTheMeasurementSelectedAndPresetTheStartValue()
        ' PVC_EnergyTotMeas is preset to 6. The energy dialog below is expected to write
        ' FunctionChannel=6, while the flow totalizer writes FunctionChannel=7.
        Start(True, "PVC_EnergyTotMeas=6")
        OpenInWindow("TotalizerFunctions")
        Dim buttons = All(Gui).OfType(Of Button)().ToList() ' reset, stop, start, preset
        ' The preset button is the fourth button All finds, and its value box is the first TextBox
        ' in the tree.
        Assert.True(WaitFor(Function() buttons(3).Enabled))
        Find(Of TextBox)(Nothing).Text = "123.5"
        buttons(3).PerformClick()
        Assert.True(WaitFor(Function() buttons(3).Enabled AndAlso Idle(), 10000))
        ' The preset writes scope 1, channel 7, code 4 and step 1, and then the typed start value
        ' unchanged.
        Assert.Equal({"FunctionScope=1", "FunctionChannel=7", "FunctionCode=4", "FunctionStep=1", "FlowTotStartValue=123.5"}, Writes.Take(5))
        Assert.Equal("123.5", Dev("FlowTotStartValue"))

        Writes.Clear()
        OpenInWindow("TotalizerFunctionsEnergy")
        buttons = All(Gui).OfType(Of Button)().ToList()
        Assert.True(WaitFor(Function() buttons(0).Enabled))
        buttons(0).PerformClick()
        Assert.True(WaitFor(Function() buttons(0).Enabled AndAlso Idle(), 10000))
        ' The energy dialog's reset runs code 1 on channel 6, and its fifth write sets
        ' FunctionCode back to 251.
        Assert.Equal({"FunctionScope=1", "FunctionChannel=6", "FunctionCode=1", "FunctionStep=1", "FunctionCode=251"}, Writes.Take(5))
        Assert.Empty(Messages)
    End Sub

    ''' <summary>Walks the five steps: the low point (step 1 of the device function), the high point (step 2), the reset.</summary>
    Private Sub WalkCalibration(id As String, low As String, high As String, scopeChannelCode As String())
        Start(True)
        OpenInWindow(id)
        Dim nextButton = Find(Of Button)("NextButton")
        ' Two Next clicks reach panel 3. By then exactly the scope, channel, code and step 1
        ' writes must be recorded, and nothing else.
        nextButton.PerformClick()
        nextButton.PerformClick()
        Dim setLow = Find(Of Button)("Button1ForPanel3")
        Assert.True(WaitFor(Function() setLow.Enabled))
        Assert.Equal(scopeChannelCode.Concat({"FunctionStep=1"}), Writes)
        All(Find(Of Panel)("Panel3")).OfType(Of TextBox)().Single().Text = low
        setLow.PerformClick()
        Assert.True(WaitFor(Function() nextButton.Enabled))
        ' The typed low point must reach the device unchanged as CalibrationValue.
        Assert.Equal(low, Dev("CalibrationValue"))

        nextButton.PerformClick()
        Dim setHigh = Find(Of Button)("Button1ForPanel4")
        Assert.True(WaitFor(Function() setHigh.Enabled))
        ' Panel 4 must have moved the device function on to step 2.
        Assert.Equal("2", Dev("FunctionStep"))
        All(Find(Of Panel)("Panel4")).OfType(Of TextBox)().Single().Text = high
        setHigh.PerformClick()
        Assert.True(WaitFor(Function() nextButton.Enabled))
        Assert.Equal(high, Dev("CalibrationValue"))

        nextButton.PerformClick()
        ' Panel 5 follows the high point. The wizard is finished once Next is enabled again and
        ' the channel is idle.
        Assert.True(Find(Of Panel)("Panel5").Visible)
        Assert.True(WaitFor(Function() nextButton.Enabled AndAlso Idle(), 10000))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub P11_SensorCalibrationSendsBothReferenceResistancesAndResetsTheFunction()
        WalkCalibration("TwoPointCalibrateSensorForService", "1000.2", "1499.7", {"FunctionScope=2", "FunctionChannel=11", "FunctionCode=31"})
    End Sub

    <Fact>
    Public Sub P12_CurrentOutputCalibrationSendsBothMeasuredCurrentsAndResetsTheFunction()
        WalkCalibration("TwoPointCalibrateCurrentOutForService", "4.02", "19.97", {"FunctionScope=3", "FunctionChannel=0", "FunctionCode=31"})
    End Sub

    <Fact>
    Public Sub P13_CurrentInputCalibrationSendsBothAppliedCurrentsAndResetsTheFunction()
        WalkCalibration("TwoPointCalibrateCurrentInForService", "3.99", "20.01", {"FunctionScope=3", "FunctionChannel=2", "FunctionCode=32"})
    End Sub

    <Fact>
    Public Sub P17_StatusOutputSimulationSendsTheChosenLevelAndStopReturnsTheChannelToIdle()
        Start(True, "SimOutputLevel=1")
        ' The simulation starts by writing SimOutputLevel=0, although the device held 1. Choosing
        ' the second combo entry must then write 1.
        Dim dialog = StartSimulation("StatusOutputSimulation", "FunctionCode=23", "SimOutputLevel=0")
        Writes.Clear()
        Find(Of ComboBox)(Nothing).SelectedIndex = 1
        Assert.True(WaitFor(Function() dialog.Enabled AndAlso Dev("SimOutputLevel") = "1"))
        ' A second click on the image button stops the simulation and must leave the channel idle.
        ClickStartStop()
        Assert.True(WaitFor(AddressOf Idle))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub P18_FrequencyOutputSimulationSendsTheFrequency()
        Start(True, "SimFrequency=1")
        Dim dialog = StartSimulation("FrequencyOutputSimulation", "FunctionCode=22", "SimFrequency=10")
        Find(Of TextBox)("tbx_ValueFrequency").Text = "250.5"
        Find(Of Button)("btn_SetValue").PerformClick()
        Assert.True(WaitFor(Function() dialog.Enabled AndAlso Dev("SimFrequency") = "250.5"))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub P19_PulseOutputSimulationSendsTheNumberOfPulsesAndTheTestTime()
        Start(True)
        Dim dialog = StartSimulation("PulseOutputSimulation", "FunctionCode=21", "SimPulseCount=1", "SimPulseTestTime=0.5")
        Find(Of NumericUpDown)(Nothing).Value = 250
        Find(Of TextBox)("tbx_ValuePulseTestTime").Text = "0.2"
        Find(Of Button)("btn_SetValue").PerformClick()
        Assert.True(WaitFor(Function() dialog.Enabled AndAlso Dev("SimPulseCount") = "250" AndAlso Dev("SimPulseTestTime") = "0.2"))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub ARunningDeviceFunctionIsStoppedOnlyAfterTheUserAgrees()
        Start(True, Running)
        ' First round: the user refuses to stop the running function. One message, no writes, and
        ' FunctionState stays 3.
        Answer = DialogResult.No
        OpenInWindow("ResetFunction")
        Dim button = Find(Of Button)("Button1PerformReset")
        button.PerformClick()
        Assert.True(WaitFor(Function() button.Enabled))
        Assert.Equal({"TXT_USER_INTERACTION_ABORT_FUNCTION"}, Messages)
        Assert.Empty(Writes)
        Assert.Equal("3", Dev("FunctionState"))
        ' Second round: agreeing first ends the running function (code, scope and step 251,
        ' channel 250), and only then does the reset start with scope 0.
        Answer = DialogResult.Yes
        button.PerformClick()
        Assert.True(WaitFor(Function() button.Enabled AndAlso Idle(), 10000))
        Assert.Equal({"FunctionCode=251", "FunctionScope=251", "FunctionStep=251", "FunctionChannel=250", "FunctionScope=0"}, Writes.Take(5))

        Start(True, Running)
        ' The same refusal for a simulation gives its own message key, writes nothing and leaves
        ' the running function's code 5 untouched.
        Answer = DialogResult.No
        OpenInWindow("FrequencyOutputSimulation")
        ClickStartStop()
        Assert.True(WaitFor(Function() Messages.Count = 1))
        Assert.Equal("SimulationMsgAnotherMethodActive", Messages(0))
        Assert.Empty(Writes)
        Assert.Equal("5", Dev("FunctionCode"))
    End Sub

    <Fact>
    Public Sub AFrequencyPulseCountOrTestTimeOutOfRangeIsRefused()
        Start(True)
        StartSimulation("FrequencyOutputSimulation", "SimFrequency=10")
        Writes.Clear()
        ' A frequency of 0 is refused before anything is written. DoEvents lets pending window
        ' messages run before the checks.
        Find(Of TextBox)("tbx_ValueFrequency").Text = "0"
        Find(Of Button)("btn_SetValue").PerformClick()
        Application.DoEvents()
        Assert.Equal({"SimulationMsgFreqValOutOfRange"}, Messages)
        Assert.Empty(Writes)

        Start(True)
        Dim dialog = StartSimulation("PulseOutputSimulation", "SimPulseCount=1")
        Writes.Clear()
        ' A test time of 2.5 is refused the same way, while 0.5 passes below.
        Find(Of TextBox)("tbx_ValuePulseTestTime").Text = "2.5"
        Find(Of Button)("btn_SetValue").PerformClick()
        Application.DoEvents()
        Assert.Equal({"SimulationMsgPulseTestTimeOutOfRange"}, Messages)
        Assert.Empty(Writes)

        Find(Of TextBox)("tbx_ValuePulseTestTime").Text = "0.5"
        ' 70000 typed into the up-down box reaches the device as 65536, so the count is bounded
        ' before it is written.
        Find(Of NumericUpDown)(Nothing).Text = "70000"
        Find(Of Button)("btn_SetValue").PerformClick()
        Assert.True(WaitFor(Function() dialog.Enabled AndAlso Writes.Contains("SimPulseCount=65536")))
        Assert.Equal("65536", Dev("SimPulseCount"))
    End Sub

    <Fact>
    Public Sub TheCalibrationWizardResetsTheDeviceFunctionWhenCancelled()
        Start(True)
        OpenInWindow("TwoPointCalibrateCurrentOutForService")
        Dim nextButton = Find(Of Button)("NextButton")
        nextButton.PerformClick()
        nextButton.PerformClick()
        Assert.True(WaitFor(Function() Find(Of Button)("Button1ForPanel3").Enabled))
        Assert.Equal("31", Dev("FunctionCode"))
        ' Cancelling at step 3 must still reset the function: panel 5 is shown and the channel
        ' ends idle.
        Find(Of Button)("CancelButton").PerformClick()
        Assert.True(WaitFor(Function() nextButton.Enabled AndAlso Idle(), 10000))
        Assert.True(Find(Of Panel)("Panel5").Visible)
    End Sub

    <Fact>
    Public Sub ACalibrationWhoseDeviceFunctionDoesNotEndGivesUpAndStillResetsTheFunction()
        For Each id In {"TwoPointCalibrateSensorForService", "TwoPointCalibrateCurrentOutForService", "TwoPointCalibrateCurrentInForService"}
            Start(True, Running)
            OpenInWindow(id)
            ' Until step 5 the device's function keeps running, also after a reset: a remaining time set from outside (one
            ' the device does not give itself) counts from now.
            Dim keepBusy = Sub()
                               If Find(Of Panel)("Panel5").Visible Then Return
                               Frame.Device.SetValue("FunctionState", "3")
                               Frame.Device.SetValue("FunctionTime", "0.0501")
                           End Sub
            keepBusy()
            AddHandler Frame.Device.WriteAsyncEvent, Sub(e) keepBusy()
            ' Every 20 ms the busy values are set again, so the function never appears to end
            ' until panel 5 shows.
            Dim busy As New Timer With {.Interval = 20}
            AddHandler busy.Tick, Sub() keepBusy()
            busy.Start()
            Dim nextButton = Find(Of Button)("NextButton")
            nextButton.PerformClick()
            nextButton.PerformClick()
            ' Within 10 seconds, the wizard must stop waiting, reach panel 5 and leave the channel
            ' idle.
            Dim ok = WaitFor(Function() nextButton.Enabled AndAlso Find(Of Panel)("Panel5").Visible AndAlso Idle(), 10000)
            busy.Stop()
            ' The failing dialog's id is given as the assertion message.
            Assert.True(ok, id)
        Next
    End Sub

    <Fact>
    Public Sub ASimulationThatCouldNotStartGivesTheConnectionBackWhenClosed()
        Start(True)
        OpenInWindow("FrequencyOutputSimulation")
        ' The device stops answering, so the simulation cannot start and shows one message.
        Frame.Device.Answering = False
        ClickStartStop()
        Assert.True(WaitFor(Function() Messages.Count = 1))
        Assert.True(Gui.CloseFunction())
        ' Closing the function must still give the connection back.
        Assert.False(Frame.Device.Connected)
    End Sub

    <Fact>
    Public Sub OfflineTheDialogsSayTheDeviceIsNotConnectedAndTheSimulationsStayInactive()
        Start(False)
        For Each id In {"OneCommandReset", "TotalizerFunctions", "TwoPointCalibrateSensorForService", "TwoPointCalibrateCurrentOutForService", "TwoPointCalibrateCurrentInForService"}
            ' Offline, each of these five dialogs opens disabled.
            Assert.False(OpenInWindow(id).Enabled)
        Next
        OpenInWindow("ResetFunction")
        Find(Of Button)("Button1PerformReset").PerformClick()
        ' Six identical messages are expected in all: one for each of the five dialogs opened
        ' above and one for the reset click.
        Assert.Equal(Enumerable.Repeat("msg_DeviceIsNotConnected", 6), Messages)
        For Each id In {"StatusOutputSimulation", "FrequencyOutputSimulation", "PulseOutputSimulation"}
            Assert.False(OpenInWindow(id).Enabled)
        Next
        ' Offline, nothing is written to the device.
        Assert.Empty(Writes)
    End Sub
End Class
