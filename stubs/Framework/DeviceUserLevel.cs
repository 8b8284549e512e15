// Stand-in for the flow meter's answers behind the device-function dialogs of part 005: the user level and its
// passwords (UserLevelLogin/ChangePassword/ResetPassword), the meter-type upgrade (BuyableFeaturesFunction), the
// device lock (LockDevice) and the loop current / percent of range the measured values show (ShowMeasuredValues).
// The device holds no password, reset code or purchase of its own: a level's password (item DevicePassword<level>),
// the reset code (DeviceResetCode) and the factory passwords (DeviceFactoryPassword<level>) exist only once set
// from outside (frame --set, a test); until then no password passes. A meter-type upgrade is always refused.
using System;
using System.Globalization;
using DtmMainLib;

namespace DeviceStandIn
{
    internal static class CDeviceValues
    {
        /// <summary>True when a written password equals the device's (an unset one matches nothing).</summary>
        public static bool Matches(string a_stored, string a_written)
        {
            return !string.IsNullOrEmpty(a_stored) && CFunctionArgument.ToInt(a_stored) == CFunctionArgument.ToInt(a_written);
        }

        public static double Number(CHartDevice a_device, string a_item)
        {
            double d;
            return double.TryParse(a_device.GetValue(a_item), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0.0;
        }
    }

    /// <summary>Login (new level, then password), password change (old, new, confirmation) and reset (reset code).</summary>
    public class CUserLevelRule : IDeviceRule
    {
        public const int ACCESS_RESTRICTED = 16;
        private string m_old, m_new;

        public int OnWrite(CHartDevice a_device, string a_item, string a_value)
        {
            switch (a_item)
            {
                case "UserLevelPassword":
                    string level = a_device.GetValue("UserLevelNew");
                    if (!CDeviceValues.Matches(a_device.GetValue("DevicePassword" + CFunctionArgument.ToInt(level)), a_value)) return ACCESS_RESTRICTED;
                    a_device.SetValue("UserLevel", level);
                    return 0;
                case "UserLevelOldPassword": m_old = a_value; return 0;
                case "UserLevelNewPassword": m_new = a_value; return 0;
                case "UserLevelConfirmPassword":
                    string own = "DevicePassword" + CFunctionArgument.ToInt(a_device.GetValue("UserLevel"));
                    bool ok = m_old != null && m_new != null && CDeviceValues.Matches(a_device.GetValue(own), m_old) && CDeviceValues.Matches(m_new, a_value);
                    m_old = m_new = null;
                    if (!ok) return ACCESS_RESTRICTED;
                    a_device.SetValue(own, a_value);
                    return 0;
                case "UserLevelResetPassword":
                    if (!CDeviceValues.Matches(a_device.GetValue("DeviceResetCode"), a_value)) return ACCESS_RESTRICTED;
                    for (int l = 0; l <= 4; l++) a_device.SetValue("DevicePassword" + l, a_device.GetValue("DeviceFactoryPassword" + l) ?? "");
                    return 0;
            }
            return -1;
        }

        public void OnRead(CHartDevice a_device, string a_item) { }
    }

    /// <summary>The meter-type upgrade is a purchase: refused, the meter type stays. Only a test may let one through.</summary>
    public class CMeterTypeRule : IDeviceRule
    {
        private bool m_granted;
        private int m_lastAnswer = CUserLevelRule.ACCESS_RESTRICTED;

        /// <summary>A test's own call: the next upgrade is taken as bought.</summary>
        public void GrantNextUpgradeForTest() { m_granted = true; }

        public int OnWrite(CHartDevice a_device, string a_item, string a_value)
        {
            if (a_item == "MeterTypeNew")
            {
                m_lastAnswer = m_granted ? 0 : CUserLevelRule.ACCESS_RESTRICTED;
                if (m_granted) a_device.SetValue("PVC_MeterType", a_value);
                m_granted = false;
                return m_lastAnswer;
            }
            return a_item == "MeterTypePassword" ? m_lastAnswer : -1;
        }

        public void OnRead(CHartDevice a_device, string a_item) { }
    }

    /// <summary>Lock code 0..3 (unlock, lock, lock permanent, lock all) sets the lock status bits (locked, permanent, -, all).</summary>
    public class CLockRule : IDeviceRule
    {
        private static readonly int[] Status = { 0x00, 0x01, 0x03, 0x09 };

        public int OnWrite(CHartDevice a_device, string a_item, string a_value)
        {
            if (a_item != "LockDevice") return -1;
            int code = CFunctionArgument.ToInt(a_value);
            if (code < 0 || code > 3) return 2;
            a_device.SetValue(a_item, a_value);
            a_device.SetValue("LockStatus", Status[code].ToString(CultureInfo.InvariantCulture));
            return 0;
        }

        public void OnRead(CHartDevice a_device, string a_item) { }
    }

    /// <summary>Percent of range and loop current follow the primary variable (volume flow) over the output's range.</summary>
    public class CLoopCurrentRule : IDeviceRule
    {
        public int OnWrite(CHartDevice a_device, string a_item, string a_value) { return -1; }

        public void OnRead(CHartDevice a_device, string a_item)
        {
            if (a_item != "PercentOfRange" && a_item != "LoopCurrent") return;
            double min = CDeviceValues.Number(a_device, "CO_RangeMin"), max = CDeviceValues.Number(a_device, "CO_RangeMax");
            double pct = max == min ? 0 : (CDeviceValues.Number(a_device, "PVC_VolumeFlow") - min) / (max - min) * 100;
            double ma = Math.Max(CDeviceValues.Number(a_device, "CO_CurrentMin"), Math.Min(CDeviceValues.Number(a_device, "CO_CurrentMax"), 4 + 0.16 * pct));
            a_device.SetValue(a_item, (a_item == "LoopCurrent" ? ma : pct).ToString("0.###", CultureInfo.InvariantCulture));
        }
    }
}
