// Stand-in for the flow meter's live measurement (part 001, the process value container): the measured values that
// the container records change from one read to the next, around the value the device item holds.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace DeviceStandIn
{
    public class CProcessValuesRule : IDeviceRule
    {
        private static readonly string[] Measured =
        {
            "PVC_VolumeFlow", "PVC_NormVolumeFlow", "PVC_MassFlow", "PVC_GrossPower", "PVC_NetPower", "PVC_FAD", "PVC_Density",
            "PVC_Pressure", "PVC_VortexFrequency", "PVC_Velocity", "PVC_ReynoldsNumber", "PVC_SpecificEnthalpy",
            "PVC_SpecificHeatCapacity", "PVC_Temperature1", "PVC_Temperature2"
        };

        private readonly Dictionary<string, double> m_base = new Dictionary<string, double>();
        private readonly Dictionary<string, string> m_written = new Dictionary<string, string>();
        private readonly Dictionary<string, int> m_reads = new Dictionary<string, int>();

        public int OnWrite(CHartDevice a_device, string a_item, string a_value) { return -1; }

        /// <summary>A measured value swings by up to 10 % around its base, a step per read; a value set from outside becomes the new base.</summary>
        public void OnRead(CHartDevice a_device, string a_item)
        {
            int k = Array.IndexOf(Measured, a_item);
            if (k < 0) return;
            string current = a_device.GetValue(a_item);
            string written;
            if (!m_written.TryGetValue(a_item, out written) || written != current)
                m_base[a_item] = double.Parse(current, CultureInfo.InvariantCulture);
            int n;
            m_reads.TryGetValue(a_item, out n);
            m_reads[a_item] = n + 1;
            string value = (m_base[a_item] * (1 + 0.1 * Math.Sin(0.4 * n + k))).ToString("R", CultureInfo.InvariantCulture);
            m_written[a_item] = value;
            a_device.SetValue(a_item, value);
        }
    }
}
