// Stand-in for the DTM framework's wizard base (JALDETO.GUI.CJaldetoAuxGUIMethod), its controls
// (JALDETO.GUI.Controls: label, button, wizard progress bar) and two helpers of the private dialogs
// (CMyFunctionArguments, CTransactionCounter). Written from the callers in this project; only the members they call.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using IKS.DTM.PrivateFunctions;
using JALDETO.GUI.Controls;

namespace JALDETO.GUI.Controls
{
    /// <summary>A label whose text is its translator key's entry.</summary>
    public class CJaldetoLabel : Label, IJaldetoCtrl
    {
        public CJaldetoLabel() { AutoSize = false; }
        public string Caption { get { return Text; } set { Text = value; } }
        public string TranslatorKey { get; set; }
        public void SetLanguage(CJaldetoPrivateGUITranslator a_translator)
        {
            if (!string.IsNullOrEmpty(TranslatorKey)) Text = a_translator.GetEntry(TranslatorKey);
        }
    }

    /// <summary>A button whose text is its translator key's entry.</summary>
    public class CJaldetoButton : Button, IJaldetoCtrl
    {
        public string TranslatorKey { get; set; }
        public bool ParentBackColorWhite { get; set; }
        public void SetLanguage(CJaldetoPrivateGUITranslator a_translator)
        {
            if (!string.IsNullOrEmpty(TranslatorKey)) Text = a_translator.GetEntry(TranslatorKey);
        }
    }

    /// <summary>The wizard's step bar: Back, the step shown as "n / Steps", Next (Finish on the last step).</summary>
    public class CJaldetoProgressBar : UserControl
    {
        public delegate void StepRequestedEventHandler(CJaldetoButton a_sender, bool a_forward);
        public event StepRequestedEventHandler StepRequested;

        private readonly Label m_step = new Label { Location = new Point(110, 12), Size = new Size(100, 20), TextAlign = ContentAlignment.MiddleCenter };
        private int m_steps = 3;

        public CJaldetoProgressBar()
        {
            Size = new Size(600, 44);
            BackButton = new CJaldetoButton { Text = "< Back", Location = new Point(10, 10), Size = new Size(90, 24), Enabled = false };
            NextButton = new CJaldetoButton { Text = "Next >", Location = new Point(220, 10), Size = new Size(90, 24) };
            BackButton.Click += (s, e) => { var h = StepRequested; if (h != null) h(BackButton, false); };
            NextButton.Click += (s, e) => { var h = StepRequested; if (h != null) h(NextButton, true); };
            Controls.AddRange(new Control[] { BackButton, m_step, NextButton });
        }

        public CJaldetoButton BackButton { get; private set; }
        public CJaldetoButton NextButton { get; private set; }
        public int Steps { get { return m_steps; } set { m_steps = value; ShowStep(0); } }

        public void ShowStep(int a_state)
        {
            m_step.Text = a_state + " / " + m_steps;
            NextButton.Text = a_state >= m_steps ? "Finish" : "Next >";
        }
    }
}

namespace JALDETO.GUI
{
    /// <summary>A wizard: a caption, numbered steps 0..Steps moved by the progress bar's Back/Next, StateChanged per step.</summary>
    public class CJaldetoAuxGUIMethod : CJaldetoAuxPrivateGUIComm, IJaldetoCtrl
    {
        protected CJaldetoProgressBar CJaldetoProgressBar1;
        private readonly Label m_caption = new Label { Location = new Point(8, 8), Size = new Size(560, 24), Font = new Font("Arial", 12, FontStyle.Bold) };
        private int m_state;
        private int m_steps = 3;

        public CJaldetoAuxGUIMethod() { Build(); }
        public CJaldetoAuxGUIMethod(IFunctionArgument[] a_args, IAppEnvironment a_env) : base(a_args, a_env) { Build(); }

        private void Build()
        {
            CJaldetoProgressBar1 = new CJaldetoProgressBar();
            CJaldetoProgressBar1.StepRequested += (b, forward) =>
            {
                if (forward) GoTo(b, m_state >= m_steps ? 0 : m_state + 1);
                else if (m_state > 0) GoTo(b, m_state - 1);
            };
            Controls.Add(CJaldetoProgressBar1);
            Controls.Add(m_caption);
        }

        public string Caption { get { return m_caption.Text; } set { m_caption.Text = value; } }
        public string TranslatorKey { get; set; }
        public int Steps { get { return m_steps; } set { m_steps = value; } }

        /// <summary>The current step; setting it runs StateChanged for it.</summary>
        public int State { get { return m_state; } set { GoTo(null, value); } }

        private void GoTo(CJaldetoButton a_sender, int a_state)
        {
            m_state = a_state;
            CJaldetoProgressBar1.ShowStep(a_state);
            // Back is closed at the start and opened on the first step; a lock the method sets later lasts until then.
            if (a_state <= 1) CJaldetoProgressBar1.BackButton.Enabled = a_state == 1;
            StateChanged(a_sender, a_state);
        }

        protected virtual void StateChanged(CJaldetoButton Sender, int NewState) { }

        public void SetLanguage(CJaldetoPrivateGUITranslator a_translator)
        {
            if (!string.IsNullOrEmpty(TranslatorKey)) Caption = a_translator.GetEntry(TranslatorKey);
        }

        public override void SetLanguage(string a_strLanguage)
        {
            base.SetLanguage(a_strLanguage);
            SetLanguage(Translator);
        }
    }

    /// <summary>A dialog's own copy of a host argument.</summary>
    public class CMyFunctionArguments : DtmMainLib.CFunctionArgument
    {
        public CMyFunctionArguments(IFunctionArgument a_arg) : base(a_arg.Name, a_arg.Value) { UpdateToMyArg(a_arg); }

        /// <summary>Gives my value to the host's argument.</summary>
        public void UpdateFromMyArg(IFunctionArgument a_arg)
        {
            a_arg.Value = Value;
            a_arg.ParameterFlags = ParameterFlags;
        }

        /// <summary>Takes the host argument's value and description.</summary>
        public void UpdateToMyArg(IFunctionArgument a_arg)
        {
            Value = a_arg.Value;
            ID = a_arg.ID;
            Unit = a_arg.Unit;
            Range = a_arg.Range;
            CommunicationItem = a_arg.CommunicationItem;
            ParameterFlags = a_arg.ParameterFlags;
        }
    }

    /// <summary>The communication items still awaited.</summary>
    public class CTransactionCounter
    {
        public enum eTransactionType { each = 0 }
        private readonly List<string> m_items = new List<string>();

        public void Add(string[] a_items, eTransactionType a_type) { m_items.AddRange(a_items); }
        public void Remove(string a_item, eTransactionType a_type) { m_items.Remove(a_item); }
        public bool CommItemExists(string a_item, eTransactionType a_type) { return m_items.Contains(a_item); }
        public void Reset() { m_items.Clear(); }
        public int Count { get { return m_items.Count; } }
    }
}
