// Device answers of the HART flow meter stand-in that the HARTLib dialogs wait for: the write-protect mode refusing
// writes (HART response code 7) and the device variables (HART commands 54 and 79): each variable's unit, limits and
// classification per device-variable code, and the simulation flag (0x80) of its properties while it is simulated.
using System;
using DtmMainLib;

namespace DeviceStandIn
{
    /// <summary>While the item WriteProtect is 1, every write but to WriteProtect itself is refused with code 7.</summary>
    public class CWriteProtectRule : IDeviceRule
    {
        public int OnWrite(CHartDevice a_device, string a_item, string a_value)
        {
            if (a_item == "WriteProtect" || a_device.GetValue("WriteProtect") != "1") return -1;
            return 7;
        }

        public void OnRead(CHartDevice a_device, string a_item) { }
    }

    /// <summary>The device variable selected by DV_Code: its items "DV_x.code" answer the reads of "DV_x";
    /// a write of DV_Command (1 = simulate, 0 = stop) sets or clears the simulation flag in its properties.</summary>
    public class CDeviceVariableRule : IDeviceRule
    {
        private const int SIMULATION_ACTIVE = 0x80;
        private static readonly string[] Info = { "DV_UnitCode", "DV_UpperLimit", "DV_LowerLimit", "DV_Classification", "DV_Properties" };

        public int OnWrite(CHartDevice a_device, string a_item, string a_value)
        {
            if (a_item != "DV_Command") return -1;
            string props = "DV_Properties." + a_device.GetValue("DV_Code");
            int p = CFunctionArgument.ToInt(a_device.GetValue(props) ?? "0");
            p = a_value.Trim() == "1" ? p | SIMULATION_ACTIVE : p & ~SIMULATION_ACTIVE;
            a_device.SetValue(props, p.ToString());
            a_device.SetValue(a_item, a_value);
            return 0;
        }

        public void OnRead(CHartDevice a_device, string a_item)
        {
            if (Array.IndexOf(Info, a_item) < 0) return;
            string v = a_device.GetValue(a_item + "." + a_device.GetValue("DV_Code"));
            if (v == null && a_item == "DV_Properties") v = "0";
            if (v != null) a_device.SetValue(a_item, v);
        }
    }
}
