// Stand-in for the HART device's NE107 status commands (part 004): the group status has one bit per group whose
// event status (item NE107_EventStatus<group>, 8 hex chars, one bit per event) is not zero; a detailed status
// read returns the event status of the group whose index came as request data in NE107_DetGroupIdx<k>.
using System;

namespace DeviceStandIn
{
    public class CNE107StatusRule : IDeviceRule
    {
        private const string DetStat = "NE107_DetGroupStat", DetIdx = "NE107_DetGroupIdx", Events = "NE107_EventStatus";

        public int OnWrite(CHartDevice a_device, string a_item, string a_value) { return -1; }

        public void OnRead(CHartDevice a_device, string a_item)
        {
            if (a_item.StartsWith(DetStat))
                a_device.SetValue(a_item, EventStatus(a_device, a_device.GetValue(DetIdx + a_item.Substring(DetStat.Length))));
            else if (a_item == "NE107_GroupStatus")
            {
                uint bits = 0;
                for (int g = 0; g < 32; g++)
                    if (Convert.ToUInt32(EventStatus(a_device, g.ToString()), 16) != 0) bits |= 1u << g;
                // byte i holds groups 8i..8i+7
                a_device.SetValue(a_item, (bits & 0xFF).ToString("X2") + ((bits >> 8) & 0xFF).ToString("X2") + ((bits >> 16) & 0xFF).ToString("X2") + (bits >> 24).ToString("X2"));
            }
        }

        private static string EventStatus(CHartDevice a_device, string a_group)
        {
            return a_device.GetValue(Events + a_group) ?? "00000000";
        }
    }
}
