// Stand-in for the DTM framework's DTM base (DtmMainLib.DtmMain.CDtmMainPrototypeHART), its ActiveX GUI host
// (DtmMainLib.GUI.CJaldetoActiveXInterface) and the FDT registration services (IKS.DTM.FDT.Runtime).
// The DTM reads its data model (<install folder>/XMLData/DTMDataModel.xml), lists its functions, builds each
// function's arguments and environment and calls the function's shared method by reflection.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;
using IXRIRIO.TurboDataSet;

namespace DtmMainLib
{
    /// <summary>An argument of a DTM function: a text key, a constant, or a data-model parameter.</summary>
    public class CFunctionArgument : IFunctionArgument
    {
        public CFunctionArgument(string a_name, string a_value)
        {
            Name = a_name ?? "";
            ID = Name;
            Unit = "";
            Range = "";
            HelpID = "";
            CommunicationItem = "";
            Value = a_value ?? "";
        }

        /// <summary>The data-model parameter this argument stands for, or Nothing.</summary>
        public CFunctionArgument Parameter { get; set; }
        public string Name { get; set; }
        public string ID { get; set; }
        public string Unit { get; set; }
        public string Range { get; set; }
        public string HelpID { get; set; }
        public string CommunicationItem { get; set; }
        public string Value { get; set; }
        public string DisplayValue { get { return Value; } }
        public TParameterFlags ParameterFlags { get; set; }
        public TTreeItemFlags TreeItemFlags { get; set; }
        public string ErrorMessage { get; set; }

        public int IntValue
        {
            get { return ToInt(Value); }
            set { Value = value.ToString(CultureInfo.InvariantCulture); }
        }

        public double DoubleValue
        {
            get
            {
                double d;
                string s = (Value ?? "").Trim();
                if (s.StartsWith("0x", StringComparison.OrdinalIgnoreCase)) return ToInt(s);
                return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0.0;
            }
            set { Value = value.ToString("R", CultureInfo.InvariantCulture); }
        }

        public static int ToInt(string a_value)
        {
            string s = (a_value ?? "").Trim();
            if (s.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
                return unchecked((int)Convert.ToUInt32(s.Substring(2), 16));
            int i;
            if (int.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out i)) return i;
            double d;
            if (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return (int)Math.Round(d);
            return 0;
        }

        public void CopyFrom(CFunctionArgument a_other)
        {
            Value = a_other.Value;
            ParameterFlags = a_other.ParameterFlags;
            TreeItemFlags = a_other.TreeItemFlags;
            ErrorMessage = a_other.ErrorMessage;
        }
    }

    /// <summary>The environment a function gets: install folder, language, messages, the device channel.</summary>
    public class CAppEnvironment : IAppEnvironment
    {
        /// <summary>Answers messages instead of a message box when set (a test's own hook).</summary>
        public static Func<string, string, MessageBoxButtons, DialogResult> MessageHook;

        public CAppEnvironment(string a_appPath, string a_language, ICommunication a_communication)
        {
            AppPath = a_appPath;
            Language = a_language;
            Communication = a_communication;
        }

        public IApplicationRemoteControl ApplicationRemoteControl { get { return null; } }
        public string AppPath { get; private set; }
        public string AppropriateGuiLabel { get { return ""; } }
        public ICommunication Communication { get; private set; }
        public TCurrentAction CurrentAction { get { return Communication == null ? TCurrentAction.Offline : TCurrentAction.Online; } }
        public object GetConfigValue(string astrKey, object aDefaultValue) { return aDefaultValue; }
        public object GetObjectFromToken(string a_strToken) { return null; }
        public IPropertyStore GetPropertyStore(string a_strName, bool a_bPersistent) { return null; }
        public string Language { get; private set; }
        public TOperationPhase OperationPhase { get { return TOperationPhase.Engineering; } }
        public bool PrivateDialogEnabled { get { return true; } }
        public string SystemTag { get { return ""; } }
        public void TraceMessage(string a_strMessage, TSeverity a_severity) { Trace.WriteLine(a_strMessage); }
        public int UserLevel { get { return 0; } }
        public string VersionInformationName { get { return ""; } }
        public string GetDictionaryText(string a_strKey) { return a_strKey; }
        public string[,] GetRawTable(string a_strTableName) { return new string[0, 0]; }

        public DialogResult ShowMessage(string a_strMessage, string a_strCaption, MessageBoxButtons a_buttons, MessageBoxIcon a_Icon, MessageBoxDefaultButton a_defaultButton)
        {
            if (MessageHook != null) return MessageHook(a_strMessage, a_strCaption, a_buttons);
            return MessageBox.Show(a_strMessage, a_strCaption, a_buttons, a_Icon, a_defaultButton);
        }
    }
}

namespace DtmMainLib.DtmMain
{
    using DtmMainLib;

    /// <summary>The DTM: its data model, its functions and the device channel the frame gives it.</summary>
    public class CDtmMainPrototypeHART
    {
        private readonly Dictionary<string, CFunctionArgument> m_parameters = new Dictionary<string, CFunctionArgument>(StringComparer.OrdinalIgnoreCase);

        public CDtmMainPrototypeHART(string a_installationPath, bool a_flag)
        {
            InstallPath = a_installationPath;
            Language = "eng";
            DataModel = new CTurboDataSet();
            DataModel.readXml(Path.Combine(Path.Combine(a_installationPath, "XMLData"), "DTMDataModel.xml"));
            CTurboDataTable t = DataModel.getTable("PARAMETERS");
            for (int i = 0; t != null && i < t.getRowCount(); i++)
            {
                var p = new CFunctionArgument(t.getItem("NAME", i), t.getItem("DEFAULT", i));
                if (t.getItem("ID", i) != "") p.ID = t.getItem("ID", i);
                p.Unit = t.getItem("UNIT", i);
                p.Range = t.getItem("RANGE", i);
                p.HelpID = t.getItem("HELP_ID", i);
                p.CommunicationItem = t.getItem("COMM_ITEM", i);
                p.ParameterFlags = (TParameterFlags)CFunctionArgument.ToInt(t.getItem("FLAGS", i));
                m_parameters[p.Name] = p;
            }
        }

        public string InstallPath { get; private set; }
        public string Language { get; set; }
        public CTurboDataSet DataModel { get; private set; }
        /// <summary>The frame's context; Nothing until the frame has initialised the DTM.</summary>
        public object RTContext { get; private set; }
        private ICommunication m_communication;

        /// <summary>The device channel while the frame is connected, else Nothing (offline). Values read from the
        /// device are taken into the DTM's data.</summary>
        public ICommunication Communication
        {
            get { return m_communication; }
            set
            {
                if (m_communication != null) m_communication.ReadAsyncEvent -= OnDeviceRead;
                m_communication = value;
                if (value != null) value.ReadAsyncEvent += OnDeviceRead;
            }
        }

        private void OnDeviceRead(IReadItemEventArgs a_args)
        {
            foreach (CFunctionArgument p in m_parameters.Values)
                if (string.Equals(p.CommunicationItem, a_args.Item, StringComparison.OrdinalIgnoreCase)) p.Value = a_args.Value;
        }

        public void Initialize(object a_frameContext) { RTContext = a_frameContext; }

        public virtual void AboutDialog() { MessageBox.Show("DTM", "About"); }

        public IEnumerable<CFunctionArgument> Parameters { get { return m_parameters.Values; } }

        public CFunctionArgument GetParameter(string a_name)
        {
            CFunctionArgument p;
            return m_parameters.TryGetValue(a_name, out p) ? p : null;
        }

        /// <summary>The function ids and labels, in the data model's order.</summary>
        public List<KeyValuePair<string, string>> GetFunctions()
        {
            var list = new List<KeyValuePair<string, string>>();
            CTurboDataTable t = DataModel.getTable("FUNCTIONS");
            for (int i = 0; t != null && i < t.getRowCount(); i++)
                list.Add(new KeyValuePair<string, string>(t.getItem("ID", i), t.getItem("LABEL", i)));
            return list;
        }

        public IAppEnvironment CreateEnvironment()
        {
            string path = InstallPath.EndsWith(Path.DirectorySeparatorChar.ToString()) ? InstallPath : InstallPath + Path.DirectorySeparatorChar;
            return new CAppEnvironment(path, Language, Communication);
        }

        /// <summary>The function's arguments in order, parameters filled with the DTM's current values.</summary>
        public IFunctionArgument[] BuildArguments(string a_functionId)
        {
            var args = new List<IFunctionArgument>();
            CTurboDataTable t = DataModel.getTable("FUNCTION_ARGUMENTS");
            for (int i = 0; t != null && i < t.getRowCount(); i++)
            {
                if (!string.Equals(t.getItem("FUNCTION", i), a_functionId, StringComparison.OrdinalIgnoreCase)) continue;
                CFunctionArgument p = GetParameter(t.getItem("PARAMETER", i));
                CFunctionArgument a;
                if (p == null)
                    a = new CFunctionArgument(t.getItem("NAME", i), t.getItem("VALUE", i));
                else
                {
                    a = new CFunctionArgument(p.Name, p.Value) { Parameter = p, ID = p.ID, Unit = p.Unit, Range = p.Range, HelpID = p.HelpID, CommunicationItem = p.CommunicationItem };
                    a.CopyFrom(p);
                }
                args.Add(a);
            }
            return args.ToArray();
        }

        /// <summary>Takes the values a function changed into the DTM's data.</summary>
        public void TakeArguments(IFunctionArgument[] a_args)
        {
            foreach (var a in a_args)
            {
                var fa = a as CFunctionArgument;
                if (fa != null && fa.Parameter != null) fa.Parameter.CopyFrom(fa);
            }
        }

        /// <summary>Puts the DTM's current data into a function's arguments.</summary>
        public void RefreshArguments(IFunctionArgument[] a_args)
        {
            foreach (var a in a_args)
            {
                var fa = a as CFunctionArgument;
                if (fa != null && fa.Parameter != null) fa.CopyFrom(fa.Parameter);
            }
        }

        /// <summary>Calls the function's shared method: a GUI control (IExternGUIControl), a Boolean or a String.</summary>
        public object RunFunction(string a_functionId, IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            CTurboDataTable t = DataModel.getTable("FUNCTIONS");
            for (int i = 0; t != null && i < t.getRowCount(); i++)
            {
                if (!string.Equals(t.getItem("ID", i), a_functionId, StringComparison.OrdinalIgnoreCase)) continue;
                Assembly asm = Assembly.LoadFrom(Path.Combine(InstallPath, t.getItem("ASSEMBLY", i) + ".dll"));
                Type type = asm.GetType(t.getItem("CLASS", i), true);
                MethodInfo m = type.GetMethod(t.getItem("METHOD", i), BindingFlags.Public | BindingFlags.Static);
                try
                {
                    return m.Invoke(null, new object[] { a_args, a_env });
                }
                catch (TargetInvocationException ex)
                {
                    throw ex.InnerException;
                }
            }
            throw new ArgumentException("Unknown function " + a_functionId);
        }
    }
}

namespace DtmMainLib.GUI
{
    using DtmMainLib.DtmMain;

    /// <summary>The DTM's GUI in the frame: shows the function the frame opened in it.</summary>
    public class CJaldetoActiveXInterface : UserControl
    {
        private CDtmMainPrototypeHART m_dtm;
        private IFunctionArgument[] m_args;
        private IAppEnvironment m_env;
        private System.Threading.SynchronizationContext m_uiThread;

        /// <summary>The opened function's control, or Nothing.</summary>
        public IExternGUIControl FunctionControl { get; private set; }

        /// <summary>The opened function asks the frame to open another function (its ID or its NUMBER).</summary>
        public event OpenDTMFunctionNodeRequestedEventHandler OpenFunctionRequested;

        /// <summary>Runs the function; a control result is docked here, any other result is returned.</summary>
        public object OpenFunction(CDtmMainPrototypeHART a_dtm, string a_functionId)
        {
            m_dtm = a_dtm;
            m_args = a_dtm.BuildArguments(a_functionId);
            m_env = a_dtm.CreateEnvironment();
            m_uiThread = System.Threading.SynchronizationContext.Current;
            object result = a_dtm.RunFunction(a_functionId, m_args, m_env);
            var ctrl = result as IExternGUIControl;
            if (ctrl == null)
            {
                a_dtm.TakeArguments(m_args);
                return result;
            }
            FunctionControl = ctrl;
            ctrl.updateDataEvent += OnUpdateData;
            ctrl.OpenDTMFunctionNodeRequestedEvent += (s, e) => { var h = OpenFunctionRequested; if (h != null) h(this, e); };
            ctrl.ExternControl.Dock = DockStyle.Fill;
            Controls.Add(ctrl.ExternControl);
            ctrl.SetLanguage(a_dtm.Language);
            ctrl.UpdateDataToExternalControl(m_args, m_env);
            return ctrl;
        }

        /// <summary>The arguments the open function works on.</summary>
        public IFunctionArgument[] FunctionArguments { get { return m_args; } }

        private void OnUpdateData(object sender, EventArgs e)
        {
            // Posted to the UI thread: a control may ask while it is being opened, before this host has a window.
            m_uiThread.Post(_ =>
            {
                if (FunctionControl == null) return;
                FunctionControl.UpdateDataFromExternalControl(m_args, m_env);
                m_dtm.TakeArguments(m_args);
                m_dtm.RefreshArguments(m_args);
                FunctionControl.UpdateDataToExternalControl(m_args, m_env);
            }, null);
        }

        /// <summary>Asks the function to close; False keeps it open.</summary>
        public bool CloseFunction()
        {
            if (FunctionControl == null) return true;
            if (!FunctionControl.Close()) return false;
            FunctionControl.updateDataEvent -= OnUpdateData;
            Controls.Remove(FunctionControl.ExternControl);
            FunctionControl = null;
            return true;
        }
    }
}

namespace IKS.DTM.FDT.Runtime
{
    /// <summary>Records the DTM's registration where the frame looks for installed DTMs (one file per assembly).</summary>
    public class CRTRegisterServices
    {
        public enum RTCommProtocolId { IKS_DTM = 0, HART = 1 }

        /// <summary>The folder of registrations: FDT_DTM_REGISTRY, else the user's application data.</summary>
        public static string RegistryFolder
        {
            get
            {
                string dir = Environment.GetEnvironmentVariable("FDT_DTM_REGISTRY");
                if (string.IsNullOrEmpty(dir))
                    dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "FdtFrameStandIn");
                return dir;
            }
        }

        private static string EntryFile(Type t)
        {
            return Path.Combine(RegistryFolder, t.Assembly.GetName().Name + ".dtm");
        }

        public static void Register(Type t, RTCommProtocolId id)
        {
            Directory.CreateDirectory(RegistryFolder);
            File.WriteAllLines(EntryFile(t), new[] { t.Assembly.Location, id.ToString() });
        }

        public static void Unregister(Type t)
        {
            if (File.Exists(EntryFile(t))) File.Delete(EntryFile(t));
        }

        /// <summary>The assembly files of all registered DTMs.</summary>
        public static List<string> GetRegisteredAssemblies()
        {
            var list = new List<string>();
            if (!Directory.Exists(RegistryFolder)) return list;
            foreach (string f in Directory.GetFiles(RegistryFolder, "*.dtm"))
                list.Add(File.ReadAllLines(f)[0]);
            return list;
        }
    }
}
