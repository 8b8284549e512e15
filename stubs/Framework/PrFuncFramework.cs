// Stand-in for the framework classes the device functions (part 005) build on: the quick-setup and wizard dialog
// bases (JALDETO.GUI.CJaldetoAuxPrivateGUICommWizardQuickSetup, CWizardCtrl), the parameter controls
// (JALDETO.GUI.Controls.CParameterControl, IKS.DTM.GUI.ParameterControl.ParameterControl), the measured-value view
// (JALDETO.Methods.CMeasurementValue) and the factor/offset unit conversion (JALDETO.Conversion).
// Written from the callers; only the members they call.
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;
using JALDETO.GUI.Controls;

namespace JALDETO.GUI.Controls
{
    public class CWizardProgessBar
    {
        /// <summary>What moved the wizard to its new step.</summary>
        public enum StateChangeTrigger { Program = 0, NextButton = 1, BackButton = 2, CancelButton = 3 }
    }

    /// <summary>One function argument as caption, value box and unit; the user edits the value.</summary>
    public class CParameterControl : UserControl
    {
        public enum e_ParamType { pt_FunctionArgument = 0, pt_FunctionArgumentWithFixedRange = 1 }
        public enum e_DataState { ds_OK = 0, ds_Updating = 1, ds_CommError = 2 }

        public delegate void DataChangedByUserEventHandler(CParameterControl Sender);
        public event DataChangedByUserEventHandler DataChangedByUser;

        private readonly Label m_caption = new Label { AutoEllipsis = true };
        private readonly TextBox m_value = new TextBox { TextAlign = HorizontalAlignment.Right };
        private readonly Label m_unit = new Label();
        private e_DataState m_state;
        private int m_split1 = 30, m_split2 = 0;

        public CParameterControl(e_ParamType a_type, IFunctionArgument a_arg, IAppEnvironment a_env, string a_step, string a_format)
        {
            FuncArg = a_arg;
            Controls.AddRange(new Control[] { m_caption, m_value, m_unit });
            m_value.Leave += (s, e) => Changed();
            m_value.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) Changed(); };
            Layout += (s, e) => Arrange();
        }

        private string m_lastText = "";

        private void Changed()
        {
            if (m_value.Text == m_lastText) return;
            m_lastText = m_value.Text;
            var h = DataChangedByUser;
            if (h != null) h(this);
        }

        /// <summary>Splitter1Pos: the caption's share of the width in percent; Splitter2Pos: the status column's share of the rest.</summary>
        private void Arrange()
        {
            int caption = Width * m_split1 / 100, value = caption + (Width - caption) * m_split2 / 100;
            m_caption.SetBounds(0, 3, caption, Height);
            m_value.SetBounds(value, 0, 100, Height);
            m_unit.SetBounds(value + 104, 3, Math.Max(0, Width - value - 104), Height);
        }

        public IFunctionArgument FuncArg { get; set; }
        public string Caption { get { return m_caption.Text; } set { m_caption.Text = value; } }
        public int Splitter1Pos { get { return m_split1; } set { m_split1 = value; Arrange(); } }
        public int Splitter2Pos { get { return m_split2; } set { m_split2 = value; Arrange(); } }
        public int StringLength { get { return m_value.MaxLength; } set { m_value.MaxLength = value; } }
        public string Unit { get { return m_unit.Text; } set { m_unit.Text = value; } }
        /// <summary>The allowed range, shown as the value box's tooltip text.</summary>
        public string Range { get; set; }
        public string Value { get { return m_value.Text; } set { m_value.Text = value; m_lastText = value; } }

        public int IntValue
        {
            get { int i; return int.TryParse(Value, out i) ? i : 0; }
            set { Value = value.ToString(CultureInfo.CurrentCulture); }
        }

        /// <summary>The value's state: OK white, updating grey, communication error red.</summary>
        public e_DataState DataState
        {
            get { return m_state; }
            set
            {
                m_state = value;
                m_value.BackColor = value == e_DataState.ds_OK ? SystemColors.Window : value == e_DataState.ds_Updating ? Color.Gainsboro : Color.MistyRose;
            }
        }
    }
}

namespace JALDETO.GUI
{
    /// <summary>A dialog that runs device functions: while it holds the device (OnLockClosing) the frame cannot close it.</summary>
    public class CJaldetoAuxPrivateGUICommWizardQuickSetup : CJaldetoAuxPrivateGUIComm
    {
        public CJaldetoAuxPrivateGUICommWizardQuickSetup() { }
        public CJaldetoAuxPrivateGUICommWizardQuickSetup(IFunctionArgument[] a_args, IAppEnvironment a_env) : base(a_args, a_env) { }

        public override bool Close() { return !Locked; }
    }

    /// <summary>A step-by-step dialog: a caption bar, the steps' panels (the derived class shows them), Back/Next/Cancel.</summary>
    public class CWizardCtrl : CJaldetoAuxPrivateGUIComm
    {
        private readonly Label m_caption = new Label { Dock = DockStyle.Top, Height = 38, Font = new Font(FontFamily.GenericSansSerif, 10f, FontStyle.Bold), TextAlign = ContentAlignment.MiddleLeft };
        private readonly FlowLayoutPanel m_bar = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
        private readonly Button m_back = new Button { Text = "< Back", Name = "BackButton" };
        private readonly Button m_next = new Button { Text = "Next >", Name = "NextButton" };
        private readonly Button m_cancel = new Button { Text = "Cancel", Name = "CancelButton" };
        private int m_step;

        public CWizardCtrl() { Build(); }
        public CWizardCtrl(IFunctionArgument[] a_args, IAppEnvironment a_env) : base(a_args, a_env) { Build(); }

        private void Build()
        {
            NoOfSteps = 1;
            m_bar.Controls.AddRange(new Control[] { m_cancel, m_next, m_back });
            Controls.Add(m_caption);
            Controls.Add(m_bar);
            m_next.Click += (s, e) => Step(m_step < NoOfSteps ? m_step + 1 : 1, CWizardProgessBar.StateChangeTrigger.NextButton);
            m_back.Click += (s, e) => Step(Math.Max(1, m_step - 1), CWizardProgessBar.StateChangeTrigger.BackButton);
            m_cancel.Click += (s, e) => Step(1, CWizardProgessBar.StateChangeTrigger.CancelButton);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (m_step == 0) Step(1, CWizardProgessBar.StateChangeTrigger.Program);
        }

        private void Step(int a_step, CWizardProgessBar.StateChangeTrigger a_trigger)
        {
            m_step = a_step;
            StateChanged(a_step, a_trigger);
        }

        public int NoOfSteps { get; set; }
        /// <summary>Setting it moves the wizard there at once (StateChanged runs before the setter returns).</summary>
        public int CurrentStep { get { return m_step; } set { Step(value, CWizardProgessBar.StateChangeTrigger.Program); } }
        public string Caption { get { return m_caption.Text; } set { m_caption.Text = value; } }
        public bool NextButtonEnabled { get { return m_next.Enabled; } set { m_next.Enabled = value; } }
        public bool BackButtonEnabled { get { return m_back.Enabled; } set { m_back.Enabled = value; } }
        public bool CancelButtonEnabled { get { return m_cancel.Enabled; } set { m_cancel.Enabled = value; } }

        protected virtual void StateChanged(int a_NewState, CWizardProgessBar.StateChangeTrigger a_Trigger)
        {
            m_back.Text = "< Back";
            m_next.Text = a_NewState >= NoOfSteps ? "Finish" : "Next >";
        }
    }
}

namespace JALDETO.Methods
{
    using JALDETO.GUI;

    /// <summary>The measured values (value, unit) of the given arguments, read from the device once a second while online.</summary>
    public class CMeasurementValue : CJaldetoAuxPrivateGUIComm
    {
        private readonly ListView m_list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
        private readonly Timer m_timer = new Timer { Interval = 1000 };
        private bool m_reading;

        public CMeasurementValue(IFunctionArgument[] a_args, IAppEnvironment a_env) : base(a_args, a_env)
        {
            ShowErrorDlg = false;
            m_list.Columns.Add("Parameter", 220);
            m_list.Columns.Add("Value", 120, HorizontalAlignment.Right);
            m_list.Columns.Add("Unit", 80);
            Controls.Add(m_list);
            m_timer.Tick += (s, e) => Read();
            CommTransactionsFinished += () => { m_reading = false; Show(); RaiseUpdateDataEvent(); };
            CommTransactionsFinishedWithError += a => m_reading = false;
        }

        private void Read()
        {
            var items = FunctionArguments.Where(a => !string.IsNullOrEmpty(a.CommunicationItem)).ToArray();
            if (m_reading || ICommunication == null || items.Length == 0) return;
            m_reading = true;
            ReadFromDevice(items);
        }

        private void Show()
        {
            m_list.BeginUpdate();
            m_list.Items.Clear();
            foreach (IFunctionArgument a in FunctionArguments)
                m_list.Items.Add(new ListViewItem(new[] { Translator.GetEntry(a.Name), a.DisplayValue, a.Unit }));
            m_list.EndUpdate();
        }

        public override void UpdateDataToExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env)
        {
            base.UpdateDataToExternalControl(a_parameters, a_env);
            Show();
            if (!m_timer.Enabled) { m_timer.Start(); Read(); }
        }

        public override bool Close() { m_timer.Stop(); return true; }
    }
}

namespace JALDETO.Conversion
{
    /// <summary>Unit conversion by factor and offset: value in basic unit = value in unit * factor + offset.</summary>
    public class CUnitConversionFactorOffset
    {
        /// <summary>Converts a value in the basic unit into the work unit. a_args(0) is the work unit (its unit code);
        /// a_args(1..) are the unit group's units, each "code;factor;offset" (empty ones are skipped).</summary>
        public static double DoSetUnitFromBasic(IFunctionArgument[] a_args, IAppEnvironment a_env, double a_value)
        {
            string unit = a_args[0].Value.Trim();
            foreach (IFunctionArgument a in a_args.Skip(1))
            {
                string[] p = (a == null ? "" : a.Value).Split(';');
                if (p.Length < 3 || p[0].Trim() != unit) continue;
                double factor = double.Parse(p[1], CultureInfo.InvariantCulture), offset = double.Parse(p[2], CultureInfo.InvariantCulture);
                return (a_value - offset) / factor;
            }
            throw new ArgumentException("Unit " + unit + " is not in the unit group of " + a_args[0].Name);
        }
    }
}

namespace IKS.DTM.GUI.ParameterControl
{
    using JALDETO.GUI;

    /// <summary>Shows a parameter of the dialog it sits in (by its ID): label, value, unit; an edited value goes to the DTM.</summary>
    public class ParameterControl : UserControl
    {
        private readonly Label m_label = new Label { AutoEllipsis = true };
        private readonly TextBox m_value = new TextBox();
        private CJaldetoAuxPrivateGUI m_dialog;

        public ParameterControl()
        {
            LabelWidth = 150;
            Controls.Add(m_label);
            Controls.Add(m_value);
            Layout += (s, e) => { m_label.SetBounds(0, 3, LabelWidth, Height); m_value.SetBounds(LabelWidth, 0, Math.Max(0, Width - LabelWidth), Height); };
            m_value.Leave += (s, e) => Store();
            m_value.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) Store(); };
        }

        public string ParameterId { get; set; }
        public int LabelWidth { get; set; }

        private IFunctionArgument Argument
        {
            get { return m_dialog == null || m_dialog.FunctionArguments == null ? null : m_dialog.FunctionArguments.FirstOrDefault(a => a.ID == ParameterId); }
        }

        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (m_dialog != null) m_dialog.UpdateDataToExternalControlFinished -= Show;
            Control c = Parent;
            while (c != null && !(c is CJaldetoAuxPrivateGUI)) c = c.Parent;
            m_dialog = c as CJaldetoAuxPrivateGUI;
            if (m_dialog != null) m_dialog.UpdateDataToExternalControlFinished += Show;
            Show();
        }

        private void Show()
        {
            IFunctionArgument a = Argument;
            if (a == null) return;
            m_label.Text = m_dialog.Translator.GetEntry(a.Name) + (a.Unit == "" ? "" : " [" + a.Unit + "]");
            m_value.Text = a.DisplayValue;
        }

        private void Store()
        {
            IFunctionArgument a = Argument;
            if (a == null || a.Value == m_value.Text) return;
            a.Value = m_value.Text;
            m_dialog.RaiseUpdateDataEvent();
        }
    }
}
