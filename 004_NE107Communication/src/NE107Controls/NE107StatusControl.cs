using System.Windows.Forms;

using Language;
using JALDETO.GUI;
using IKS.DTM.PrivateFunctions;
using NE107Communication;
using NE107Info;

namespace NE107Controls
{
    /// <summary>
    /// The NE107 status screen: the raised categories with their icons, below each its raised groups and their raised
    /// events; the description and measures of the selected entry; the state of the last read and a button that
    /// reads the status from the device again.
    /// </summary>
    public class NE107StatusControl : NE107CommControl
    {
        protected CJaldetoPrivateGUITranslator m_translator;
        protected StatusState m_lastStatusState;
        protected InformationSet m_lastStatusInfo;
        protected bool m_lastBlockCyclicUpdate;

        private Label m_currentStatusLabel;
        private Label m_stateLabel;
        private Button m_readButton;
        private TreeView m_tree;
        private Label m_detailsLabel;
        private TextBox m_detailsBox;
        private Label m_hintLabel;

        public NE107StatusControl(ICommStateMachine a_csm, IFunctionArgument[] a_args, IAppEnvironment a_env) :
            base(a_csm, a_args, a_env, FLAG_TIMER_ENABLED)
        {
            InitializeComponent();
            m_tree.ImageList = m_imageList;

            m_translator = new CJaldetoPrivateGUITranslator(a_env, "DTMDataModel", false);
            m_translator.AddDictionaryFile(Constants.NE107_DICTIONARY);
            m_translator.RunTranslation(a_env.Language);

            SetLanguage(AppEnvironment.Language);
        }

        protected override void StateChanged(InformationSet a_statusInfo, StatusState a_statusState, MeasurementValueInfo a_measValueInfo, bool a_blockCyclicUpdate)
        {
            if (InvokeRequired)
            {
                Invoke(new StateChangedEventHandler(StateChanged), new object[] { a_statusInfo, a_statusState, a_measValueInfo, a_blockCyclicUpdate });
                return;
            }
            // The base constructor reports the first state before this control is built: keep it for later.
            m_lastStatusInfo = a_statusInfo;
            m_lastStatusState = a_statusState;
            m_lastBlockCyclicUpdate = a_blockCyclicUpdate;
            ShowStatus();
        }

        public override void SetLanguage(string a_strLanguage)
        {
            base.SetLanguage(a_strLanguage);
            if (m_translator == null)
                return;
            m_translator.RunTranslation(a_strLanguage);
            m_currentStatusLabel.Text = T(Constants.TEXTREF_CURRENTSTATUS);
            m_readButton.Text = T(Constants.TEXTREF_READFROMDEVICE);
            m_detailsLabel.Text = T(Constants.TEXTREF_DETAILEDINFO);
            m_hintLabel.Text = T(Constants.TEXTREF_GROUPMAPPINGHINT);
            ShowStatus();
        }

        private string T(string a_key)
        {
            return Language.Translator.Translate(m_translator, a_key);
        }

        private void ShowStatus()
        {
            if (m_translator == null)
                return;
            string state;
            switch (m_lastStatusState)
            {
                case StatusState.OFFLINE: state = ICommunication == null ? Constants.TEXTREF_OFFLINEERR : Constants.TEXTREF_STATE_NOT_READ; break;
                case StatusState.READING: state = Constants.TEXTREF_STATE_READING; break;
                case StatusState.UPDATED: state = Constants.TEXTREF_STATE_UPDATED; break;
                default: state = Constants.TEXTREF_STATE_FAILED; break;
            }
            m_stateLabel.Text = T(state);
            m_readButton.Enabled = m_lastStatusState != StatusState.READING && !m_lastBlockCyclicUpdate;

            m_tree.BeginUpdate();
            m_tree.Nodes.Clear();
            TreeNode first = null;
            if (m_lastStatusInfo != null)
            {
                foreach (Category category in m_lastStatusInfo.GetRaisedCategories())
                {
                    TreeNode categoryNode = AddNode(m_tree.Nodes, category, category.iconIndex);
                    foreach (EventGroup group in m_lastStatusInfo.GetRaisedGroups(category.ID))
                    {
                        TreeNode groupNode = AddNode(categoryNode.Nodes, group, category.iconIndex);
                        foreach (Event ev in m_lastStatusInfo.GetRaisedEvents(group.ID))
                        {
                            TreeNode eventNode = AddNode(groupNode.Nodes, ev, category.iconIndex);
                            if (first == null)
                                first = eventNode;
                        }
                    }
                }
            }
            m_tree.ExpandAll();
            m_tree.EndUpdate();
            m_tree.SelectedNode = first;
            ShowDetails(first);
        }

        private TreeNode AddNode(TreeNodeCollection a_nodes, Entry a_entry, int a_iconIndex)
        {
            TreeNode node = a_nodes.Add(T(a_entry.labelRef));
            node.Tag = a_entry;
            node.ImageIndex = a_iconIndex;
            node.SelectedImageIndex = a_iconIndex;
            return node;
        }

        private void ShowDetails(TreeNode a_node)
        {
            Entry entry = a_node == null ? null : a_node.Tag as Entry;
            if (entry == null || entry is Category)
            {
                m_detailsBox.Text = entry == null ? "" : T(entry.descriptionRef);
                return;
            }
            string descKey = entry is EventGroup ? Constants.TEXTREF_GROUPDESC : Constants.TEXTREF_EVENTDESC;
            m_detailsBox.Text = T(entry.labelRef) + "\r\n" + T(descKey) + ": " + T(entry.descriptionRef) + "\r\n" +
                                T(Constants.TEXTREF_EVENTMEAS) + ": " + T(entry.measuresRef);
        }

        private void InitializeComponent()
        {
            m_currentStatusLabel = new Label { AutoSize = true, Margin = new Padding(3, 8, 3, 3) };
            m_stateLabel = new Label { AutoSize = true, Margin = new Padding(3, 8, 20, 3) };
            m_readButton = new Button { AutoSize = true };
            m_readButton.Click += delegate { UpdateStatusManually(); };
            FlowLayoutPanel top = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 34 };
            top.Controls.AddRange(new Control[] { m_currentStatusLabel, m_stateLabel, m_readButton });

            m_tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
            m_tree.AfterSelect += delegate(object sender, TreeViewEventArgs e) { ShowDetails(e.Node); };
            m_detailsLabel = new Label { Dock = DockStyle.Bottom, Height = 20, TextAlign = System.Drawing.ContentAlignment.BottomLeft };
            m_detailsBox = new TextBox { Dock = DockStyle.Bottom, Height = 90, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };
            m_hintLabel = new Label { Dock = DockStyle.Bottom, Height = 22 };

            SuspendLayout();
            Controls.Add(m_tree);
            Controls.Add(m_detailsLabel);
            Controls.Add(m_detailsBox);
            Controls.Add(m_hintLabel);
            Controls.Add(top);
            Name = "NE107StatusControl";
            Size = new System.Drawing.Size(500, 400);
            ResumeLayout(false);
        }
    }
}
