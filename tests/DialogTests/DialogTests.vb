Imports Xunit
Imports DeviceStandIn

' The device-function dialogs of part 005 (JOBS P1, P5-P10, P14-P16) opened from the frame through the DTM, its data
' model and CFunctionCalls, against the device stand-in; then the rules they rest on.
Public Class DialogTests
    Inherits DialogTestBase

    ''' <summary>
    ''' Function ids of all ten dialogs this class covers. Only the offline test walks the list, and
    ''' it leaves out the output-settings view and the measured values.
    ''' </summary>
    Private Shared ReadOnly Dialogs As String() = {"ViewCurrentOutputSettings", "BuyableFeaturesFunction", "UserLevelLoginFunction",
        "UserLevelChangePassword", "UserLevelResetPassword", "ShowMeasuredValues", "MixedGasFractionFunction", "CatchDeviceVariable", "LockDevice", "ClusterChecks"}

    Private Function Combo(name As String) As ComboBox
        Return Ctl(Of ComboBox)(name)
    End Function

    ' Waits until the dialog's button is enabled again: the dialog is back in its initial state.
    Private Function Ready(button As String) As Boolean
        Return WaitFor(Function() Ctl(Of Button)(button).Enabled)
    End Function

    <Fact> Public Sub P1_CurrentOutputSettingsShowTheDataModelsOutput()
        ' With the range maximum set to 80 and error function 0, the chart is expected to take its
        ' range from the data model and to show an error current of 22.0. With no unit set here,
        ' the axis reads [m3/h].
        StartDtm(True, "CO_RangeMax=80", "CO_ErrorFunction=0")
        OpenInWindow("ViewCurrentOutputSettings")
        Dim chart As Object = Ctl(Of Control)("CCurrentOutputSettings1")
        Assert.Equal(80.0, chart.RangeMax)
        Assert.Equal(22.0, chart.ErrorCurrent)
        Assert.Equal("[m3/h]", chart.TextXAxis)
    End Sub

    <Fact> Public Sub P5_MeterTypeUpgradeBoughtIsSetAndFullyDownloaded()
        StartDtm(True)
        ' The device's meter type rule grants one upgrade purchase. Without it, as the last test
        ' shows, the same steps leave the meter type unchanged.
        Frame.Device.GetRule(Of CMeterTypeRule)().GrantNextUpgradeForTest()
        ' The Yes answer goes to the full-download question the dialog asks after a successful
        ' change, which the test waits for below.
        MessageAnswer = DialogResult.Yes
        OpenInWindow("BuyableFeaturesFunction")
        Assert.True(Ready("ButtonSetNewmeterType"))
        ' New-type index 2 is expected to land as meter type 3 on the device and as index 3 in the
        ' current-type box, so the two boxes are not indexed alike.
        Combo("ComboBoxNewMeterType").SelectedIndex = 2
        Ctl(Of TextBox)("TextBoxPassword1").Text = "5A5A"
        Ctl(Of Button)("ButtonSetNewmeterType").PerformClick()
        Assert.True(WaitFor(Function() Messages.Contains("TXT_USER_QUESTION_FULL_DOWNLOAD")))
        ' Waiting until the button is enabled again lets the dialog finish before the device, the
        ' boxes, the label and the data-model parameter are compared.
        Assert.True(Ready("ButtonSetNewmeterType"))
        Assert.Equal(3, Device("PVC_MeterType"))
        Assert.Equal(3, Combo("ComboBoxCurrentMeterType").SelectedIndex)
        Assert.Equal("TXT_METER_TYPE_SET", Ctl(Of Label)("LabelMeterTypeChangeResult").Text)
        Assert.Equal("3", Param("BF_MeterType"))
    End Sub

    <Fact> Public Sub P6_LoginWithTheDevicesPasswordRaisesTheUserLevel()
        ' Passwords are set as hex numbers, and the user types the same digits without the 0x
        ' prefix, so 0x1234 is entered as "1234".
        StartDtm(True, "DevicePassword2=0x1234", "DevicePassword0=0x1111")
        MessageAnswer = DialogResult.Yes
        OpenInWindow("UserLevelLoginFunction")
        Assert.True(Ready("ButtonSetNewUserLevel"))
        Settle()
        ' Level index 2 is expected to become user level 2 on the device and "2" in the
        ' UL_CurrentLevel parameter.
        Combo("ComboBoxNewUserLevel").SelectedIndex = 2
        Ctl(Of TextBox)("TextBoxPassword1").Text = "1234"
        Ctl(Of Button)("ButtonSetNewUserLevel").PerformClick()
        Assert.True(WaitFor(Function() Messages.Contains("TXT_USER_QUESTION_FULL_DOWNLOAD")))
        Assert.True(Ready("ButtonSetNewUserLevel"))
        Assert.Equal(2, Device("UserLevel"))
        Assert.Contains("TXT_ACCESS_LEVEL_SET", Messages)
        Assert.Equal("2", Param("UL_CurrentLevel"))

        ' Going back to the level first read is a change too.
        Messages.Clear()
        ' Level 0 with its own password 0x1111 is accepted even though it was the level read when
        ' the dialog opened.
        Combo("ComboBoxNewUserLevel").SelectedIndex = 0
        Ctl(Of TextBox)("TextBoxPassword1").Text = "1111"
        Ctl(Of Button)("ButtonSetNewUserLevel").PerformClick()
        Assert.True(WaitFor(Function() Messages.Contains("TXT_USER_QUESTION_FULL_DOWNLOAD")))
        Assert.Equal(0, Device("UserLevel"))
        Assert.Contains("TXT_ACCESS_LEVEL_SET", Messages)
    End Sub

    <Fact> Public Sub LevelBoxesKeepTheirSelectionWhenTheFrameSetsTheLanguage()
        ' Offline, so nothing is read from the device, yet each level box must still show index 0
        ' after its dialog opens.
        StartDtm(False)
        OpenInWindow("UserLevelChangePassword")
        Assert.Equal(0, Combo("ComboBoxCurrentUserLevel").SelectedIndex)
        OpenInWindow("UserLevelLoginFunction")
        Assert.Equal(0, Combo("ComboBoxNewUserLevel").SelectedIndex)
    End Sub

    <Fact> Public Sub P7_ChangePasswordOfTheCurrentLevel()
        ' UserLevel 2 selects index 2 in the current-level box, and the old password typed must be
        ' the one of that level.
        StartDtm(True, "UserLevel=2", "DevicePassword2=0x1234")
        OpenInWindow("UserLevelChangePassword")
        Assert.True(Ready("ButtonChangePassword"))
        Assert.Equal(2, Combo("ComboBoxCurrentUserLevel").SelectedIndex)
        Ctl(Of TextBox)("TextBoxOldPassword1").Text = "1234"
        Ctl(Of TextBox)("TextBoxNewPassword1").Text = "4321"
        Ctl(Of TextBox)("TextBoxConfirmationPassword1").Text = "4321"
        Ctl(Of Button)("ButtonChangePassword").PerformClick()
        Assert.True(WaitFor(Function() Messages.Contains("TXT_UL_PASSWORD_CHANGED")))
        ' The new digits "4321" end up as &H4321, the same hex reading the login uses.
        Assert.Equal(&H4321, Device("DevicePassword2"))
    End Sub

    <Fact> Public Sub P8_ResetCodeRestoresTheFactoryPasswords()
        ' Only the reset code is entered, typed as "ABCD" for 0xABCD. Level 2's password is
        ' expected to drop from 0x2222 back to its factory value 0x1111.
        StartDtm(True, "DeviceResetCode=0xABCD", "DeviceFactoryPassword2=0x1111", "DevicePassword2=0x2222")
        OpenInWindow("UserLevelResetPassword")
        Assert.True(Ready("ButtonResetPassword"))
        Ctl(Of TextBox)("TextBoxResetPassword1").Text = "ABCD"
        Ctl(Of Button)("ButtonResetPassword").PerformClick()
        Assert.True(WaitFor(Function() Messages.Contains("TXT_UL_PASSWORD_RESET")))
        Assert.Equal(&H1111, Device("DevicePassword2"))
    End Sub

    <Fact> Public Sub P9_MeasuredValuesShowTheDevicesValuesOfThePresentDeviceVariables()
        StartDtm(True)
        ' Written straight into the device item after start-up. The row must show it once the list
        ' has been read from the device.
        Frame.Device.SetValue("StatusByte4", "7")
        OpenInWindow("ShowMeasuredValues")
        ' The dialog holds a single list view. Rows are looked up by their first-column text, and
        ' the value sits in sub-item 1.
        Dim list = All(Of ListView)().Single()
        Dim row = Function(name As String) list.Items.Cast(Of ListViewItem)().FirstOrDefault(Function(i) i.Text = name)
        Assert.True(WaitFor(Function() row("MV_StatusByte4") IsNot Nothing AndAlso row("MV_StatusByte4").SubItems(1).Text = "7"))
        ' Rows are expected only for device variables the device presents: volume flow has one,
        ' gross power has none.
        Assert.NotNull(row("MV_DV_VolumeFlow"))
        Assert.Null(row("MV_DV_GrossPower"))
        ' The loop current is parsed with the invariant culture, so the check does not depend on
        ' the machine's decimal separator, and it must lie between 4 and 20.
        Dim ma = Double.Parse(row("MV_LoopCurrent").SubItems(1).Text, Globalization.CultureInfo.InvariantCulture)
        Assert.InRange(ma, 4.0, 20.0)
    End Sub

    <Fact> Public Sub P10_GasFractionsLoadedAlsoWithADecimalCommaAndStored()
        ' The fractions are given with a decimal comma. Loading is expected to show them with a
        ' point and the total box to read 100.00.
        StartDtm(True, "MG_Fraction1=79,5", "MG_Fraction2=13,5")
        OpenInWindow("MixedGasFractionFunction")
        Ctl(Of Button)("ButtonLoad").PerformClick()
        Assert.True(WaitFor(Function() Ctl(Of Button)("ButtonStore").Visible))
        ' Each fraction is a parameter control in Panel3 holding one text box. The list keeps
        ' panel order, so index 0 is fraction 1.
        Dim boxes = Ctl(Of Control)("Panel3").Controls.OfType(Of JALDETO.GUI.Controls.CParameterControl)().Select(Function(c) c.Controls.OfType(Of TextBox)().Single()).ToList()
        Assert.Equal("79.5", boxes(0).Text)
        Assert.Equal("100.00", Ctl(Of TextBox)("TextBox1").Text)
        ' 80 + 13 equals 79.5 + 13.5 = 93, so the total is unchanged and Store must stay visible.
        Type(boxes(0), "80")
        Type(boxes(1), "13")
        Assert.True(Ctl(Of Button)("ButtonStore").Visible)
        Ctl(Of Button)("ButtonStore").PerformClick()
        ' Storing is done once the function control is no longer locked.
        Assert.True(WaitFor(Function() Not Gui.FunctionControl.Locked))
        Assert.Equal(80, Device("MG_Fraction1"))
        Assert.Equal(13, Device("MG_Fraction2"))
    End Sub

    <Fact> Public Sub P14_CaptureSettingsLoadFromAndStoreToTheDevice()
        ' Capture command 3 is expected at index 2, slot 2 at index 1, and device type 42 as hex
        ' "0x2A".
        StartDtm(True, "CDV_CaptureMode=1", "CDV_CaptureCommand=3", "CDV_SlotNumber=2", "CDV_ExpDeviceType=42")
        OpenInWindow("CatchDeviceVariable")
        Assert.True(WaitFor(Function() Combo("ComboBoxCaptureMode").SelectedIndex = 1))
        Assert.Equal(2, Combo("ComboBoxCaptureCommand").SelectedIndex)
        Assert.Equal(1, Combo("ComboBoxSlotNumber").SelectedIndex)
        Assert.Equal("0x2A", Ctl(Of TextBox)("TextBoxHexDeviceType").Text)
        ' Command index 3 is expected to write command 9, slot index 5 writes slot 6, and "0x10"
        ' writes device ID 16. The capture mode loaded earlier is written back as 1.
        Combo("ComboBoxCaptureCommand").SelectedIndex = 3
        Combo("ComboBoxSlotNumber").SelectedIndex = 5
        Ctl(Of TextBox)("TextBoxHexDeviceID").Text = "0x10"
        ' The store control is a picture box with no PerformClick, so Click raises its click
        ' handler directly.
        Click(Ctl(Of Control)("PictureBox2"))
        Assert.True(WaitFor(Function() Device("CDV_CaptureCommand") = 9))
        Assert.Equal(6, Device("CDV_SlotNumber"))
        Assert.Equal(16, Device("CDV_SlaveDeviceID"))
        Assert.Equal(1, Device("CDV_CaptureMode"))
    End Sub

    <Fact> Public Sub P15_LockLevelReachesTheDeviceAndItsFlagsShow()
        StartDtm(True)
        OpenInWindow("LockDevice")
        Settle()
        ' Lock index 2 is expected to write 2 to LockDevice. The test waits for CheckBox2 and then
        ' expects CheckBox1 to be set as well.
        Combo("ComboBoxLockDevice").SelectedIndex = 2
        Ctl(Of Button)("ButtonPerformLock").PerformClick()
        Assert.True(WaitFor(Function() Ctl(Of CheckBox)("CheckBox2").Checked))
        Assert.Equal(2, Device("LockDevice"))
        Assert.True(Ctl(Of CheckBox)("CheckBox1").Checked)
    End Sub

    <Fact> Public Sub P16_ClusterReportListsTheParametersOfTheReportedCluster()
        ' Cluster check value 2 is expected to list three parameters, each as its chapter number
        ' and name, and to report a failure as present. CC_PressureMax 25 shows in its own box.
        StartDtm(True, "ClusterCheck=2", "CC_PressureMax=25")
        OpenInWindow("ClusterChecks")
        Dim list = Ctl(Of ListBox)("ListBoxParametersToCheck")
        Assert.True(WaitFor(Function() list.Items.Count = 3))
        Assert.Equal({"B1.4.1  CC_PressureMin", "B1.4.2  CC_PressureMax", "B1.3.2  CC_MassFlowMax"}, list.Items.Cast(Of String)())
        Assert.Equal("TXT_CLUSTER_CHECK_YES", Ctl(Of TextBox)("TextBoxClusterFailurePresent").Text)
        Assert.Equal("25", Ctl(Of TextBox)("TextBoxPressureMax").Text)
        ' After the device value is cleared, Refresh must empty the list and switch the failure
        ' text to no.
        Frame.Device.SetValue("ClusterCheck", "0")
        Ctl(Of Button)("ButtonRefresh").PerformClick()
        Assert.True(WaitFor(Function() list.Items.Count = 0 AndAlso Ctl(Of TextBox)("TextBoxClusterFailurePresent").Text = "TXT_CLUSTER_CHECK_NO"))
    End Sub

    <Fact> Public Sub OfflineEachDialogOpensDisabledAndSaysTheDeviceIsNotConnected()
        ' StartDtm and Messages.Clear run for each id, so each dialog's assertion sees only the
        ' messages from its own opening.
        For Each id In Dialogs.Except({"ViewCurrentOutputSettings", "ShowMeasuredValues"})
            StartDtm(False)
            Messages.Clear()
            Dim dialog = OpenInWindow(id)
            Settle()
            Assert.Contains("msg_DeviceIsNotConnected", Messages)
            Assert.False(dialog.Enabled, id)
        Next
    End Sub

    <Fact> Public Sub LockFlagSetOffersOnlyUnlock()
        ' With lock status 16 the box is expected to offer a single entry, and with 32 it is
        ' expected to offer four.
        For Each status In {16, 32}
            StartDtm(True, "LockStatus=" & status)
            OpenInWindow("LockDevice")
            Settle()
            Assert.Equal(If(status = 16 OrElse status = 1, 1, 4), Combo("ComboBoxLockDevice").Items.Count)
        Next
    End Sub

    <Fact> Public Sub StoreShowsOnlyWhenTheGasFractionsAddUpTo100Percent()
        StartDtm(True)
        OpenInWindow("MixedGasFractionFunction")
        ' Before loading, Store is hidden.
        Assert.False(Ctl(Of Button)("ButtonStore").Visible)
        Ctl(Of Button)("ButtonLoad").PerformClick()
        Assert.True(WaitFor(Function() Ctl(Of Button)("ButtonStore").Visible))
        Dim methane = Ctl(Of Control)("Panel3").Controls.OfType(Of JALDETO.GUI.Controls.CParameterControl)().First().Controls.OfType(Of TextBox)().Single()
        ' With the loaded values, 84.8 leaves the sum 0.200% away from 100 and Store hidden. 84.95
        ' is 0.05 away and shows Store, so a gap that small passes the check.
        Type(methane, "84.8")
        Assert.False(Ctl(Of Button)("ButtonStore").Visible)
        Assert.StartsWith("TXT_DIFFERENCE: 0.200%", Ctl(Of Label)("Label7").Text)
        Type(methane, "84.95")
        Assert.True(Ctl(Of Button)("ButtonStore").Visible)
    End Sub

    <Fact> Public Sub CaptureCommandDecidesTheOfferedSlots()
        StartDtm(True, "CDV_CaptureMode=1")
        OpenInWindow("CatchDeviceVariable")
        Assert.True(WaitFor(Function() Combo("ComboBoxCaptureMode").SelectedIndex = 1))
        ' Command indices 0 to 4 are expected to offer 1, 2, 4, 8 and 4 slots in turn.
        Dim slots As New List(Of Integer)
        For i = 0 To 4
            Combo("ComboBoxCaptureCommand").SelectedIndex = i
            slots.Add(Combo("ComboBoxSlotNumber").Items.Count)
        Next
        Assert.Equal({1, 2, 4, 8, 4}, slots)
    End Sub

    <Fact> Public Sub WrongPasswordsLeaveLevelAndPasswordsAsTheyWere()
        StartDtm(True, "DevicePassword2=0x1234", "DeviceResetCode=0xABCD")
        OpenInWindow("UserLevelLoginFunction")
        ' Both the current level 0 and the enabled button are awaited, so the wrong password is
        ' sent against a known starting level.
        Assert.True(WaitFor(Function() Combo("ComboBoxCurrentUserLevel").SelectedIndex = 0 AndAlso Ctl(Of Button)("ButtonSetNewUserLevel").Enabled))
        Settle()
        Combo("ComboBoxNewUserLevel").SelectedIndex = 2
        ' "1235" is one digit off 0x1234. Any message ends the wait, after which the level must
        ' stay 0 and no success message may appear.
        Ctl(Of TextBox)("TextBoxPassword1").Text = "1235"
        Ctl(Of Button)("ButtonSetNewUserLevel").PerformClick()
        Assert.True(WaitFor(Function() Messages.Count > 0))
        Assert.True(Ready("ButtonSetNewUserLevel"))
        Assert.Equal(0, Device("UserLevel"))
        Assert.DoesNotContain("TXT_ACCESS_LEVEL_SET", Messages)
        ' The same device refuses a wrong reset code.
        OpenInWindow("UserLevelResetPassword")
        Assert.True(Ready("ButtonResetPassword"))
        ' "ABCE" is one digit off 0xABCD, so level 2's password must stay 0x1234.
        Ctl(Of TextBox)("TextBoxResetPassword1").Text = "ABCE"
        Ctl(Of Button)("ButtonResetPassword").PerformClick()
        Assert.True(Ready("ButtonResetPassword"))
        Assert.Equal(&H1234, Device("DevicePassword2"))
        Assert.DoesNotContain("TXT_UL_PASSWORD_RESET", Messages)
    End Sub

    <Fact> Public Sub UpgradeWithoutPurchaseLeavesTheMeterTypeAndTheCommandLineCannotSetIt()
        ' The settings try to set meter type 3 at start-up, yet the device is expected to report
        ' 0, so start-up settings cannot change it.
        StartDtm(True, "PVC_MeterType=3", "BF_MeterType=3")
        Assert.Equal(0, Device("PVC_MeterType"))
        OpenInWindow("BuyableFeaturesFunction")
        Assert.True(WaitFor(Function() Combo("ComboBoxCurrentMeterType").SelectedIndex = 0 AndAlso Ctl(Of Button)("ButtonSetNewmeterType").Enabled))
        ' Without a granted purchase, index 2 with password FFFF must leave type 0, the current
        ' box at 0, the result label hidden and no download question.
        Combo("ComboBoxNewMeterType").SelectedIndex = 2
        Ctl(Of TextBox)("TextBoxPassword1").Text = "FFFF"
        Ctl(Of Button)("ButtonSetNewmeterType").PerformClick()
        Assert.True(WaitFor(Function() Messages.Count > 0))
        Assert.True(Ready("ButtonSetNewmeterType"))
        Assert.Equal(0, Device("PVC_MeterType"))
        Assert.Equal(0, Combo("ComboBoxCurrentMeterType").SelectedIndex)
        Assert.False(Ctl(Of Label)("LabelMeterTypeChangeResult").Visible)
        Assert.DoesNotContain("TXT_USER_QUESTION_FULL_DOWNLOAD", Messages)
    End Sub
End Class
