/*
 * Drives the NE107 status, mapping and ident functions through the frame and checks labels, tree
 * nodes and parameter values. Parallel runs are switched off because every test shares the static
 * message hook and shows windows on one thread. The later tests call the conversion and
 * InformationSet classes directly.
 */
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using IKS.DTM.PrivateFunctions;
using NE107Communication;
using NE107Controls;
using NE107Info;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace NE107Tests
{
    // N1-N5: the NE107 functions through frame, DTM, data model and device stand-in; then the rules they rest on.
    public class NE107Tests : FrameTestBase
    {
        /// <summary>
        /// Padding of n '0' characters, used to fill hex strings to their full length.
        /// </summary>
        private static string Z(int n) { return new string('0', n); }

        /// <summary>
        /// Single throws unless exactly one row carries a label with this group name.
        /// </summary>
        private GroupMapRow Row(string a_group)
        {
            return Find<GroupMapRow>(Gui).Single(r => Find<Label>(r).Any(l => l.Text == a_group));
        }

        [Fact]
        public void N1_StatusScreenShowsRaisedCategoriesGroupsAndEventsAndRereadsOnItsButton()
        {
            StartDtm();
            Open("StatusControlHART");
            TreeView tree = Find<TreeView>(Gui).Single();
            // The tree has categories at the top, groups below them and events below the groups,
            // as the following asserts index it.
            Assert.True(WaitFor(() => tree.Nodes.Count == 2));
            Assert.Equal(new[] { "Out of specification", "Maintenance required" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal("Process", tree.Nodes[0].Nodes[0].Text);
            Assert.Equal("Backup data invalid", tree.Nodes[1].Nodes[0].Nodes[0].Text);
            Assert.Contains("The flow exceeds the measuring range.", Find<TextBox>(Gui).Single().Text);
            Assert.True(HasLabel("NE107_STATE_UPDATED"));

            // The changed status stays invisible until the button makes the screen read it again.
            Frame.Device.SetValue("NE107_EventStatus1", "02000000");
            Find<Button>(Gui).Single().PerformClick();
            Assert.True(WaitFor(() => tree.Nodes.Count == 3));
            Assert.Equal("Failure", tree.Nodes[0].Text);
            Assert.Equal("Sensor element defective", tree.Nodes[0].Nodes[0].Nodes[0].Text);

            Frame.Device.SetValue("NE107_HART_Mapping", "3012" + "05" + Z(26)); // raised Process group in no category
            Find<Button>(Gui).Single().PerformClick();
            Assert.True(WaitFor(() => tree.Nodes.Count == 2));
            Assert.Equal(new[] { "Failure", "Maintenance required" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
            // No message box appeared in any of the three reads.
            Assert.Empty(Messages);
        }

        [Fact]
        public void N2_MappingEditorChangesAGroupsCategoryAndTheMappingReachesTheArgument()
        {
            StartDtm();
            Open("MappingControlHART");
            var buttons = Find<RadioButton>(Row("Electronics")).ToList(); // F C S M I
            // The radio buttons follow the category order in the comment above, so index 3 is M.
            Assert.True(buttons[3].Checked);
            buttons[0].PerformClick();
            // The write is asynchronous, so the parameter is polled; the expected mapping is 32
            // hex characters, six given and 26 zeros.
            Assert.True(WaitFor(() => Param("NE107_HART_Mapping") == "303405" + Z(26)));
            Assert.False(Find<RadioButton>(Row("Configuration")).Any(b => b.Enabled)); // fixed mapping
        }

        [Fact]
        public void N3_IdentTileShowsTheHighestCategoryAndTheChosenMeasuredValueOpensItsStatusScreenAndInactiveWhenOffline()
        {
            StartDtm();
            Open("IdentAreaControlHART");
            // The label joins parameter name, value and unit, which shows that the tile read the
            // measured value.
            Assert.True(WaitFor(() => HasLabel("NE107_VolumeFlow: 12.50 m3/h")));
            Assert.True(HasLabel("Out of specification") && HasLabel("Process"));

            string requested = null;
            Gui.OpenFunctionRequested += (s, e) => requested = Frame.FindFunction(e.FunctionId);
            // The status icon is a private field, so it is reached by reflection on the control
            // shown in Gui.
            var icon = (Control)typeof(NE107IdentAreaControl).GetField("m_statusIcon", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Gui.FunctionControl);
            // OnClick is protected; invoking it raises Click as a user click would, and the
            // handler above records the requested function's name.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(icon, new object[] { System.EventArgs.Empty });
            Assert.Equal("StatusControlHART", requested);

            var menu = (ContextMenu)typeof(NE107IdentAreaControl).GetField("m_selectContextMenu", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Gui.FunctionControl);
            menu.MenuItems[2].PerformClick();
            Assert.True(WaitFor(() => HasLabel("NE107_Temperature: 21.3 °C")));
            // The chosen measured value is kept in this parameter.
            Assert.Equal("1", Param("NE107_DispValueIdx"));

            // The second start replaces Frame and stays offline; Messages is not cleared, so the
            // check below covers both runs.
            StartDtm(false);
            Open("IdentAreaControlHART");
            Assert.True(WaitFor(() => HasLabel("NE107_LABEL_IDENT_INACTIVE")));
            Assert.Empty(Messages);
        }

        [Fact]
        public void N4_BlockCyclicUpdateKeepsTheTileFromReadingAndUnblockReleasesIt()
        {
            StartDtm();
            IFunctionArgument[] args;
            Assert.Equal(true, Run("BlockCyclicUpdate", out args));
            Assert.Equal("1", Param("NE107_BlockCyclicUpdate"));
            // The device value changes while updates are blocked.
            Frame.Device.SetValue("NE107_VolumeFlow", "99");
            Open("IdentAreaControlHART");
            Assert.True(WaitFor(() => Find<Label>(Gui).Any(l => l.Text == "NE107_LABEL_IDENT_UPDATEBLOCKED")));
            // The condition is always false, so this only pumps messages for 300 ms to give the
            // tile time to read; the result is ignored.
            WaitFor(() => false, 300);
            // The parameter still holds the earlier value, so no cyclic read got through the
            // block.
            Assert.Equal("12.5", Param("NE107_VolumeFlow"));
            Assert.Equal(true, Run("UnblockCyclicUpdate", out args));
            Assert.Equal("0", Param("NE107_BlockCyclicUpdate"));
        }

        [Fact]
        public void N5_DeviceStateMappingsGiveTheGenericDiagnosisState()
        {
            // The presets feed the three device-state functions below; each run reads these inputs
            // and writes its own result parameter.
            StartDtm(true, "DeviceStatus=8", "NE107_PB_DeviceState=524288", "NE107_FF_CheckActive=1");
            IFunctionArgument[] args;
            Assert.Equal(true, Run("NE107_PW_DeviceStateHART", out args));
            Assert.Equal("3", Param("DeviceState"));
            Frame.SetValue("DeviceStatus=48"); // out of specification and function check
            Run("NE107_PW_DeviceStateHART", out args);
            Assert.Equal("7", Param("DeviceState"));
            Run("PW_DeviceStateProfibus", out args);
            Assert.Equal("4", Param("NE107_PB_DiagState"));
            // With this input cleared, the same function gives a different result.
            Frame.SetValue("NE107_PB_DevStateSupported=0");
            Run("PW_DeviceStateProfibus", out args);
            Assert.Equal("255", Param("NE107_PB_DiagState"));
            Run("PW_DeviceStateFF", out args);
            Assert.Equal("7", Param("NE107_FF_DiagState"));
            Frame.SetValue("NE107_FF_BlockMode=128");
            Run("PW_DeviceStateFF", out args);
            Assert.Equal("254", Param("NE107_FF_DiagState"));
        }

        [Fact]
        public void MappingConvertsToEachBusFormatAndBack()
        {
            // 32 two-digit hex entries that cycle through five values, 64 characters in all.
            string gdc = string.Concat(Enumerable.Range(0, 32).Select(i => new[] { "01", "80", "20", "04", "10" }[i % 5]));
            string gdcFF = gdc.Replace("01", "00"); // FF knows no I category
            Assert.Equal("30" + "14" + "05" + "43" + "51", ConversionHART.ConvertMappingGDC2HART(gdc).Substring(0, 10));
            Assert.Equal(gdc, ConversionHART.ConvertMappingHART2GDC(ConversionHART.ConvertMappingGDC2HART(gdc)));
            // The Profibus conversion also takes a 128-character string of zeros.
            Assert.Equal(gdc, ConversionProfibus.ConvertMapping2GDC(ConversionProfibus.ConvertGDCMapping2Profibus(gdc, Z(128))));
            Assert.Equal(gdc, ConversionProfibus2W.ConvertMapping2GDC(ConversionProfibus2W.ConvertGDCMapping2Profibus(gdc)));
            uint f, c, o, m;
            ConversionFF.ConvertGDCMapping2FF(gdcFF, out f, out c, out o, out m);
            // 0x84210842 has bits 1, 6, 11, 16, 21, 26 and 31 set, exactly the indices i with i %
            // 5 == 1, whose entry is "80".
            Assert.Equal(0x84210842u, f);
            Assert.Equal(gdcFF, ConversionFF.ConvertFFMapping2GDC(f, c, o, m));
            Assert.Equal("07000000", ConversionFF.ConvertFFMask2GDC(ConversionFF.ConvertGDCMask2FF(0x07000000)));

            // 128 bytes whose value equals their position, 00 to 7F, as 256 hex characters.
            string status = string.Concat(Enumerable.Range(0, 128).Select(i => i.ToString("X2")));
            // For index 1 the result holds bytes 4 to 7 in reverse order, which the
            // position-valued status makes visible.
            Assert.Equal("07060504", ConversionProfibus2W.ExtractGDCGroupStatusFromCompleteStatus(status, 1));
        }

        [Fact]
        public void Profibus2WMappingEditorKeepsTheStatusFilterAndWritesAnEventMaskIntoIt()
        {
            StartDtm();
            Open("MappingControlProfibus2W");
            // Read before the change so the next asserts can show that a mapping change leaves the
            // filter as it was.
            string filter = Param("NE107_PB2W_StatusFilter");
            Find<RadioButton>(Row("Electronics")).First().PerformClick();
            // 64 hex characters, ten given and 54 zeros.
            Assert.True(WaitFor(() => Param("NE107_PB2W_Mapping") == "0008100820" + Z(54)));
            Assert.Equal(filter, Param("NE107_PB2W_StatusFilter"));

            Find<C1FlexGrid>(Row("Process")).Single().ToggleCheck(2, 3); // event 1 off
            // The whole 256-character filter is compared, so any other change to it would fail the
            // test.
            Assert.True(WaitFor(() => Param("NE107_PB2W_StatusFilter") == Z(8) + "00000003" + "00000001" + "00000003" + "00000003" + Z(216)));
        }

        [Fact]
        public void RaisedGroupsAreSortedByCategoryPriority()
        {
            var info = new InformationSet();
            // Categories, groups and events come from the files in the test assembly's folder.
            info.LoadCategories(InstallPath);
            info.LoadGroupsAndEvents(InstallPath);
            Assert.True(info.SetMapping("00" + "80" + "20" + "04" + "10" + Z(54), true)); // groups 1 F, 2 S, 3 M, 4 C
            ArrayList raised;
            Assert.True(info.ExtractRaisedGroupIndices("1E000000", out raised));
            // 0x1E raises groups 1 to 4; they come back ordered by their categories' rank F, C, S,
            // M, which is the order checked next.
            Assert.Equal(new ulong[] { 1, 4, 2, 3 }, raised.Cast<ulong>());
            Assert.Equal(new[] { "F", "C", "S", "M", "I" }, info.GetCategories().Cast<Category>().Select(cat => cat.letterSymbol));
        }

        [Fact]
        public void AReadFailureEndsInTheFailedState()
        {
            StartDtm();
            // With the device not answering, the status read fails.
            Frame.Device.Answering = false;
            Open("StatusControlHART");
            Assert.True(WaitFor(() => HasLabel("NE107_STATE_UPLOADFAIL")));
            // The failed read leaves the tree with no nodes.
            Assert.Empty(Find<TreeView>(Gui).Single().Nodes);
            Assert.Equal("0", Param("NE107_SupFrmMsg"));
            Assert.Empty(Messages);
        }
    }
}
