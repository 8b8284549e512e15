// Stand-in for the HART flow meter: holds a value per communication item (defaults from the data model) and answers
// reads and writes through the framework's ICommunication, asynchronously, one event per item. The device answers
// that the DTM's dialogs wait for are rules (IDeviceRule) found in this assembly.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using IKS.DTM.PrivateFunctions;
using IXRIRIO.TurboDataSet;

namespace DeviceStandIn
{
    /// <summary>A device answer beyond storing and returning values.</summary>
    public interface IDeviceRule
    {
        /// <summary>-1: not this rule's item; 0: accepted (the rule stored what it keeps); else the HART response code refusing it.</summary>
        int OnWrite(CHartDevice a_device, string a_item, string a_value);
        /// <summary>Called before an item is read, so the rule can bring it up to date.</summary>
        void OnRead(CHartDevice a_device, string a_item);
    }

    public class CItemEventArgs : ICommunicationItemEventArgs, IReadItemEventArgs
    {
        public CItemEventArgs(string a_item, string a_value, int a_responseCode, string a_text)
        {
            Item = a_item;
            Value = a_value;
            ResponseCode = new[] { a_responseCode };
            ResponseCodeText = a_text;
        }
        public string Item { get; private set; }
        public string Value { get; private set; }
        public int[] ResponseCode { get; private set; }
        public string ResponseCodeText { get; private set; }
    }

    public class CHartDevice : ICommunication
    {
        private readonly Dictionary<string, string> m_values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly List<IDeviceRule> m_rules = new List<IDeviceRule>();
        private int m_generation;

        /// <summary>A device whose items start from the data model's parameter defaults.</summary>
        public CHartDevice(CTurboDataSet a_dataModel)
        {
            Answering = true;
            CTurboDataTable t = a_dataModel == null ? null : a_dataModel.getTable("PARAMETERS");
            for (int i = 0; t != null && i < t.getRowCount(); i++)
                if (t.getItem("COMM_ITEM", i) != "") m_values[t.getItem("COMM_ITEM", i)] = t.getItem("DEFAULT", i);
            foreach (Type type in typeof(CHartDevice).Assembly.GetTypes())
                if (typeof(IDeviceRule).IsAssignableFrom(type) && !type.IsAbstract && !type.IsInterface)
                    m_rules.Add((IDeviceRule)Activator.CreateInstance(type));
        }

        /// <summary>False: the device no longer answers (every read and write ends in an error).</summary>
        public bool Answering { get; set; }
        public bool Connected { get; private set; }

        public event ReadAsyncEventHandler ReadAsyncEvent;
        public event WriteAsyncEventHandler WriteAsyncEvent;
        public event ErrorAsyncEventHandler ErrorAsyncEvent;

        public IEnumerable<string> Items { get { return m_values.Keys.ToList(); } }

        public string GetValue(string a_item)
        {
            string v;
            return m_values.TryGetValue(a_item, out v) ? v : null;
        }

        public void SetValue(string a_item, string a_value) { m_values[a_item] = a_value; }

        public T GetRule<T>() where T : IDeviceRule { return m_rules.OfType<T>().FirstOrDefault(); }

        public bool openConnection(TValidateType a_type) { Connected = true; return true; }
        public void closeConnection() { Connected = false; }
        public void abortAllAsync() { Interlocked.Increment(ref m_generation); }

        public void readAsyncGroup(string[] a_items) { readAsyncGroup(a_items, new string[0], new string[0]); }

        public void readAsyncGroup(string[] a_items, string[] a_requestItems, string[] a_requestValues)
        {
            var answers = new List<Action>();
            for (int i = 0; i < a_requestItems.Length; i++)
                if (!string.IsNullOrEmpty(a_requestItems[i])) SetValue(a_requestItems[i], a_requestValues[i]);
            foreach (string item in a_items)
            {
                string it = item;
                if (!Answering) { answers.Add(() => RaiseError(it, 255, "no answer")); continue; }
                foreach (var r in m_rules) r.OnRead(this, it);
                string v = GetValue(it);
                if (v == null) answers.Add(() => RaiseError(it, 64, "Command not implemented"));
                else answers.Add(() => { var h = ReadAsyncEvent; if (h != null) h(new CItemEventArgs(it, v, 0, "")); });
            }
            Answer(answers);
        }

        public void writeAsyncGroup(string[] a_items, string[] a_values)
        {
            var answers = new List<Action>();
            for (int i = 0; i < a_items.Length; i++)
            {
                string it = a_items[i];
                if (!Answering) { answers.Add(() => RaiseError(it, 255, "no answer")); continue; }
                int code = Store(it, a_values[i]);
                if (code == 0) answers.Add(() => { var h = WriteAsyncEvent; if (h != null) h(new CItemEventArgs(it, GetValue(it), 0, "")); });
                else answers.Add(() => RaiseError(it, code, "Write refused"));
            }
            Answer(answers);
        }

        /// <summary>Reads every item of the device, reporting progress up to 100.</summary>
        public void readCompleteDeviceAsync(ProgressDelegate a_progress)
        {
            string[] items = Items.ToArray();
            readAsyncGroup(items);
            Answer(new List<Action> { () => a_progress(100, "") });
        }

        private int Store(string a_item, string a_value)
        {
            foreach (var r in m_rules)
            {
                int code = r.OnWrite(this, a_item, a_value);
                if (code >= 0) return code;
            }
            m_values[a_item] = a_value;
            return 0;
        }

        private void RaiseError(string a_item, int a_code, string a_text)
        {
            var h = ErrorAsyncEvent;
            if (h != null) h(new CItemEventArgs(a_item, null, a_code, a_text));
        }

        /// <summary>The answers come after the call returned: on the caller's UI thread if it has one.</summary>
        private void Answer(List<Action> a_answers)
        {
            int generation = m_generation;
            SynchronizationContext ctx = SynchronizationContext.Current;
            SendOrPostCallback run = _ =>
            {
                foreach (var a in a_answers)
                    if (generation == m_generation) a();
            };
            if (ctx != null) ctx.Post(run, null);
            else ThreadPool.QueueUserWorkItem(_ => { Thread.Sleep(1); run(null); });
        }
    }
}
