// Stand-in for the DTM framework's GUI base classes (JALDETO.GUI): the translator, the private-dialog base
// CJaldetoAuxPrivateGUI and its communicating variant CJaldetoAuxPrivateGUIComm, which moves argument values
// between the dialog and the device through ICommunication. Written from the callers in this project.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;

namespace JALDETO.Language
{
}

namespace JALDETO.GUI
{
    /// <summary>A control the translator re-translates.</summary>
    public interface IJaldetoCtrl
    {
        void SetLanguage(CJaldetoPrivateGUITranslator a_translator);
        string TranslatorKey { get; set; }
    }

    /// <summary>Text keys to texts. There are no dictionary files here, so a key is its own text.</summary>
    public class CJaldetoPrivateGUITranslator
    {
        private readonly List<string> m_dictionaries = new List<string>();
        private readonly List<IJaldetoCtrl> m_controls = new List<IJaldetoCtrl>();

        public CJaldetoPrivateGUITranslator(IAppEnvironment a_env) : this(a_env, "DTMDataModel", true) { }

        public CJaldetoPrivateGUITranslator(IAppEnvironment a_env, string a_dictionaryName, bool a_flag)
        {
            Language = a_env == null ? "eng" : a_env.Language;
            AddDictionaryFile(a_dictionaryName);
        }

        public string Language { get; private set; }

        public void AddDictionaryFile(string a_name) { m_dictionaries.Add(a_name); }

        public string GetEntry(string a_key) { return a_key; }

        public void RegisterCtrl(IJaldetoCtrl a_ctrl) { m_controls.Add(a_ctrl); }

        public void RunTranslation(string a_language)
        {
            Language = a_language;
            foreach (IJaldetoCtrl c in m_controls.ToArray()) c.SetLanguage(this);
        }
    }

    public class CStyleGuideColors
    {
        public static readonly Color COLOR_BACK_ORIENTATION = Color.FromArgb(230, 236, 242);
        public static readonly Color COLOR_BACK_APP_AREA = Color.White;
        public static readonly Color COLOR_BACKGROUND = Color.White;
    }

    public class CManufacturerInfo
    {
        public CManufacturerInfo(IAppEnvironment a_env) { }
        public Color IdentificationAreaForeColor { get { return Color.White; } }
        public Color IdentificationAreaBackColor { get { return Color.FromArgb(0, 60, 120); } }
    }

    /// <summary>Base of the private dialogs: the arguments, the environment, the translator, the host's update events.</summary>
    public class CJaldetoAuxPrivateGUI : UserControl, IExternGUIControl
    {
        public enum eUpdateDataToExternalControlRestrictions { eUpdateDataNone = 0, eUpdateDataDontDisableCtrl = 1 }

        public delegate void UpdateDataToExternalControlFinishedEventHandler();
        public delegate void UpdateDataFromExternalControlFinishedEventHandler();

        public event UpdateDataToExternalControlFinishedEventHandler UpdateDataToExternalControlFinished;
        public event UpdateDataFromExternalControlFinishedEventHandler UpdateDataFromExternalControlFinished;
        public event UpdateDataEventHandler updateDataEvent;
        public event OpenDTMFunctionNodeRequestedEventHandler OpenDTMFunctionNodeRequestedEvent;
        public event ReadWriteRequestedEventHandler ReadWriteRequestedEvent;

        public CJaldetoAuxPrivateGUI() { }

        public CJaldetoAuxPrivateGUI(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            FunctionArguments = a_args;
            AppEnvironment = a_env;
            Translator = new CJaldetoPrivateGUITranslator(a_env, "DTMDataModel", true);
            ManufacturerInfo = new CManufacturerInfo(a_env);
        }

        public IFunctionArgument[] FunctionArguments { get; private set; }
        public IAppEnvironment AppEnvironment { get; private set; }
        public CJaldetoPrivateGUITranslator Translator { get; private set; }
        public CManufacturerInfo ManufacturerInfo { get; private set; }
        public eUpdateDataToExternalControlRestrictions UpdateDataToExternalControlRestrictions { get; set; }

        public Control ExternControl { get { return this; } }
        /// <summary>True while the dialog must not be closed by the frame.</summary>
        public bool Locked { get; set; }

        public virtual bool Close() { return true; }

        public virtual void SetLanguage(string a_strLanguage)
        {
            if (Translator != null) Translator.RunTranslation(a_strLanguage);
        }

        public virtual void UpdateDataFromExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env)
        {
            var h = UpdateDataFromExternalControlFinished;
            if (h != null) h();
        }

        public virtual void UpdateDataToExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env)
        {
            if (a_parameters != null) FunctionArguments = a_parameters;
            if (a_env != null) AppEnvironment = a_env;
            var h = UpdateDataToExternalControlFinished;
            if (h != null) h();
        }

        public virtual void OperationCompleted(AsyncOperationResult a_Result) { }

        /// <summary>Asks the host to take the argument values into the DTM's data.</summary>
        protected internal void RaiseUpdateDataEvent()
        {
            var h = updateDataEvent;
            if (h != null) h(this, EventArgs.Empty);
        }

        protected void RaiseOpenDtmFunctionWindowEvent(string a_functionId, string a_nodeId)
        {
            var h = OpenDTMFunctionNodeRequestedEvent;
            if (h != null) h(this, new OpenDTMFunctionNodeRequestedEventArgs(a_functionId, a_nodeId));
        }

        protected void OnLockClosing() { Locked = true; }
        protected void OnUnlockClosing() { Locked = false; }
    }

    /// <summary>A private dialog that reads and writes its arguments from and to the device.</summary>
    public class CJaldetoAuxPrivateGUIComm : CJaldetoAuxPrivateGUI
    {
        public delegate void CommTransactionsFinishedEventHandler();
        public delegate void CommTransactionsFinishedWithErrorEventHandler(ICommunicationItemEventArgs a_args);

        public event CommTransactionsFinishedEventHandler CommTransactionsFinished;
        public event CommTransactionsFinishedWithErrorEventHandler CommTransactionsFinishedWithError;

        private class CPending
        {
            public string Item;
            public bool Write;
            public List<IFunctionArgument> Args = new List<IFunctionArgument>();
        }

        private readonly List<CPending> m_pending = new List<CPending>();
        private ICommunicationItemEventArgs m_firstError;
        private ICommunication m_subscribed;

        public CJaldetoAuxPrivateGUIComm() { ShowErrorDlg = true; }

        public CJaldetoAuxPrivateGUIComm(IFunctionArgument[] a_args, IAppEnvironment a_env) : base(a_args, a_env) { ShowErrorDlg = true; }

        /// <summary>False: no error message of its own when a transaction fails.</summary>
        public bool ShowErrorDlg { get; set; }

        /// <summary>The device channel, Nothing when offline.</summary>
        public ICommunication ICommunication { get { return AppEnvironment == null ? null : AppEnvironment.Communication; } }

        protected virtual void ReadFromDevice(IFunctionArgument a_arg) { ReadFromDevice(new IFunctionArgument[0], new[] { a_arg }); }
        protected virtual void ReadFromDevice(IFunctionArgument[] a_args) { ReadFromDevice(new IFunctionArgument[0], a_args); }
        protected virtual void ReadFromDevice(IFunctionArgument[] a_RequestParameters, IFunctionArgument a_arg) { ReadFromDevice(a_RequestParameters, new[] { a_arg }); }

        protected virtual void ReadFromDevice(IFunctionArgument[] a_RequestParameters, IFunctionArgument[] a_args)
        {
            string[] items = Enqueue(a_args, false);
            ICommunication comm = Subscribe();
            if (comm == null) return;
            comm.readAsyncGroup(items, a_RequestParameters.Select(a => a.CommunicationItem).ToArray(), a_RequestParameters.Select(a => a.Value).ToArray());
        }

        protected virtual void WriteToDevice(IFunctionArgument a_arg) { WriteToDevice(new[] { a_arg }); }

        protected virtual void WriteToDevice(IFunctionArgument[] a_args)
        {
            string[] items = Enqueue(a_args, true);
            ICommunication comm = Subscribe();
            if (comm == null) return;
            var values = new List<string>();
            foreach (string item in items)
                values.Add(m_pending.Last(p => p.Write && p.Item == item).Args.Last().Value);
            comm.writeAsyncGroup(items, values.ToArray());
        }

        /// <summary>Forgets the pending transactions; later ones signal their end as usual.</summary>
        protected void ResetTransactionCounter()
        {
            m_pending.Clear();
            m_firstError = null;
        }

        private string[] Enqueue(IFunctionArgument[] a_args, bool a_write)
        {
            var items = new List<string>();
            foreach (IFunctionArgument a in a_args)
            {
                if (a == null || string.IsNullOrEmpty(a.CommunicationItem)) continue;
                CPending p = items.Contains(a.CommunicationItem) ? m_pending.Last(x => x.Write == a_write && x.Item == a.CommunicationItem) : null;
                if (p == null)
                {
                    p = new CPending { Item = a.CommunicationItem, Write = a_write };
                    m_pending.Add(p);
                    items.Add(p.Item);
                }
                p.Args.Add(a);
            }
            if (items.Count == 0 || ICommunication == null)
            {
                // Nothing to send, or offline: the call still ends in one event, after it returned.
                foreach (string item in items) m_pending.RemoveAll(x => x.Item == item && x.Write == a_write);
                bool offline = items.Count > 0;
                PostEnd(offline ? new DeviceStandIn.CItemEventArgs(items[0], null, 255, "offline") : null);
            }
            return items.ToArray();
        }

        private ICommunication Subscribe()
        {
            ICommunication comm = ICommunication;
            if (comm == m_subscribed) return comm;
            Unsubscribe();
            if (comm == null) return null;
            comm.ReadAsyncEvent += OnRead;
            comm.WriteAsyncEvent += OnWrite;
            comm.ErrorAsyncEvent += OnError;
            m_subscribed = comm;
            return comm;
        }

        private void Unsubscribe()
        {
            if (m_subscribed == null) return;
            m_subscribed.ReadAsyncEvent -= OnRead;
            m_subscribed.WriteAsyncEvent -= OnWrite;
            m_subscribed.ErrorAsyncEvent -= OnError;
            m_subscribed = null;
        }

        private void OnRead(IReadItemEventArgs e) { OnUiThread(() => Done(e.Item, false, e.Value, null)); }
        private void OnWrite(ICommunicationItemEventArgs e) { OnUiThread(() => Done(e.Item, true, null, null)); }
        private void OnError(ICommunicationItemEventArgs e) { OnUiThread(() => { Done(e.Item, false, null, e); Done(e.Item, true, null, e); }); }

        private void OnUiThread(Action a_action)
        {
            if (InvokeRequired && IsHandleCreated) BeginInvoke(a_action);
            else a_action();
        }

        private void Done(string a_item, bool a_write, string a_value, ICommunicationItemEventArgs a_error)
        {
            CPending p = m_pending.FirstOrDefault(x => x.Item == a_item && x.Write == a_write);
            if (p == null) return;
            m_pending.Remove(p);
            if (a_error != null && m_firstError == null) m_firstError = a_error;
            if (a_value != null)
                foreach (IFunctionArgument a in p.Args) a.Value = a_value;
            if (m_pending.Count == 0)
            {
                ICommunicationItemEventArgs err = m_firstError;
                m_firstError = null;
                RaiseEnd(err);
            }
        }

        private void PostEnd(ICommunicationItemEventArgs a_error)
        {
            var ctx = System.Threading.SynchronizationContext.Current;
            if (ctx != null) ctx.Post(_ => RaiseEnd(a_error), null);
            else System.Threading.ThreadPool.QueueUserWorkItem(_ => OnUiThread(() => RaiseEnd(a_error)));
        }

        private void RaiseEnd(ICommunicationItemEventArgs a_error)
        {
            if (a_error == null)
            {
                var h = CommTransactionsFinished;
                if (h != null) h();
                return;
            }
            if (ShowErrorDlg && AppEnvironment != null)
                AppEnvironment.ShowMessage(a_error.ResponseCodeText, "Communication", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            var he = CommTransactionsFinishedWithError;
            if (he != null) he(a_error);
        }

        protected override void Dispose(bool disposing)
        {
            Unsubscribe();
            base.Dispose(disposing);
        }
    }
}
