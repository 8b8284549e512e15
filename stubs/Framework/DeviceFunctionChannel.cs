// Stand-in for the flow meter's device-function channel (part 005's reset, totalizer, calibration and output
// simulation dialogs): six items scope, channel, code, step, state and remaining time (s). Idle is scope 251,
// channel 250, code 251, step 251, state 0, time 0. Writing a step other than 251 starts the function written into
// scope/channel/code: it runs (state 3) for RunTime seconds, the remaining time counting down by the clock as it is
// read, and ends in state 0. An output simulation (scope 3, channel 1) waits for its data instead (state 5) and is
// done (state 0) once a value is written. The reset pattern 251/250/251/251 brings the channel back to idle.
using System;
using System.Globalization;

namespace DeviceStandIn
{
    public class CDeviceFunctionChannelRule : IDeviceRule
    {
        public const string Scope = "FunctionScope", Channel = "FunctionChannel", Code = "FunctionCode", Step = "FunctionStep",
            State = "FunctionState", Time = "FunctionTime";
        /// <summary>Seconds a started function runs.</summary>
        public const double RunTime = 1.0;
        private const string Running = "3", AwaitingData = "5", Done = "0";

        private DateTime m_tick;
        private string m_time; // the remaining time as this rule last set it; another value was set from outside

        public int OnWrite(CHartDevice a_device, string a_item, string a_value)
        {
            if (a_item == Scope || a_item == Channel || a_item == Code || a_item == Step)
            {
                a_device.SetValue(a_item, a_value);
                if (Int(a_device, Scope) == 251 && Int(a_device, Channel) == 250 && Int(a_device, Code) == 251 && Int(a_device, Step) == 251)
                    Set(a_device, Done, 0);
                else if (a_item == Step && Int(a_device, Step) != 251)
                {
                    bool simulation = Int(a_device, Scope) == 3 && Int(a_device, Channel) == 1;
                    Set(a_device, simulation ? AwaitingData : Running, simulation ? 0 : RunTime);
                }
                return 0;
            }
            if (a_item != State && a_item != Time && a_device.GetValue(State) == AwaitingData) Set(a_device, Done, 0);
            return -1;
        }

        public void OnRead(CHartDevice a_device, string a_item)
        {
            if ((a_item != State && a_item != Time) || a_device.GetValue(State) != Running) return;
            if (a_device.GetValue(Time) != m_time) m_tick = DateTime.Now; // set from outside: counts down from now
            double left;
            double.TryParse(a_device.GetValue(Time), NumberStyles.Float, CultureInfo.InvariantCulture, out left);
            left -= (DateTime.Now - m_tick).TotalSeconds;
            Set(a_device, left >= 0.001 ? Running : Done, Math.Max(0, left));
        }

        private void Set(CHartDevice a_device, string a_state, double a_time)
        {
            m_tick = DateTime.Now;
            m_time = a_state == Running ? a_time.ToString("0.###", CultureInfo.InvariantCulture) : "0";
            a_device.SetValue(State, a_state);
            a_device.SetValue(Time, m_time);
        }

        private static int Int(CHartDevice a_device, string a_item)
        {
            int i;
            return int.TryParse(a_device.GetValue(a_item), NumberStyles.Integer, CultureInfo.InvariantCulture, out i) ? i : -1;
        }
    }
}
