/*
 * Shows a device's NE107 status in a small panel: a category icon, state, category and detail
 * labels, and the selected measurement value. It builds on NE107CommControl with timer and
 * measurement reading enabled; each state arrives in StateChanged, is cached, and is drawn by
 * UpdateStatusInfo, which picks texts, icons, cursors and visible labels. SetLanguage retranslates
 * and redraws from the cached state, and ChangeTexts rebuilds the measurement menu only when the
 * language id changes. Clicking the icon opens the diagnosis window; choosing a menu item selects
 * another measurement value and rereads at once.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Collections.Generic;

using Language;
using JALDETO.GUI;
using DTM_LIB;
using IKS.DTM.PrivateFunctions;
using NE107Communication;

namespace NE107Controls
{
    public class NE107IdentAreaControl : NE107Communication.NE107CommControl
    {
        private string m_appPath;
        /// <summary>
        /// Fore color from ManufacturerInfo, applied to all labels and restored on the state label
        /// after blocked or updated states.
        /// </summary>
        private Color standardForeColor;
        /// <summary>
        /// Kept between calls: when no event group is raised and the state is not UPDATED, the
        /// previous value stays in force.
        /// </summary>
        private bool deviceOK;
        /// <summary>
        /// Set true only by an UPDATED state and false by OFFLINE or FAILED; READING and other
        /// states keep the last value, so the status view stays up during a read.
        /// </summary>
        private bool showStatus;
        /// <summary>
        /// True when offline or blocked; it disables the click handlers and menu items, shows the
        /// no-connection tooltip and the No cursor.
        /// </summary>
        private bool offline;
        /// <summary>
        /// Translated language id last used to build the context menu; null forces the first build.
        /// </summary>
        protected string m_lastLangId;
        /// <summary>
        /// Last values passed to StateChanged, kept so SetLanguage can redraw them in a new
        /// language.
        /// </summary>
        protected NE107Communication.StatusState m_lastStatusState;
        protected NE107Info.InformationSet m_lastStatusInfo;
        protected NE107Communication.MeasurementValueInfo m_lastMeasValueInfo;
        protected bool m_lastBlockCyclicUpdate;
        protected CJaldetoPrivateGUITranslator m_translator;
        /// <summary>
        /// No-connection text, loaded in SetLanguage and shown only while offline.
        /// </summary>
        protected string m_toolTipText;

        #region Control elements
        private System.Windows.Forms.Label m_measurementValueLabel;
        private System.Windows.Forms.Label m_categoryLabel;
        private System.Windows.Forms.Label m_detailsLabel;
        private System.Windows.Forms.Label m_stateLabel;
        private System.Windows.Forms.PictureBox m_borderPictureBox;
        private System.Windows.Forms.PictureBox m_selectPictureBox;
        private System.Windows.Forms.PictureBox m_statusIcon;
        private System.Windows.Forms.ContextMenu m_selectContextMenu;
        private ToolTip m_toolTip;
        private System.ComponentModel.Container components = null;
        #endregion
        #region constructor, destructor, methods for initialisation and cleanup

        public NE107IdentAreaControl()
        {
            InitializeComponent();
        }

        public NE107IdentAreaControl(NE107Communication.ICommStateMachine a_csm, IFunctionArgument[] a_args, IAppEnvironment a_env) :
            base(a_csm, a_args, a_env, FLAG_TIMER_ENABLED | FLAG_READ_MEASUREMENT_VALUE)
        {
            InitializeComponent();
            m_appPath = a_env.AppPath;
            deviceOK = false;
            showStatus = false;
            offline = true;
            m_lastLangId = null;
            m_toolTipText = "";

            // use programmed foreground color of this site (if any)
            standardForeColor = ManufacturerInfo.IdentificationAreaForeColor;
            m_stateLabel.ForeColor = standardForeColor;
            m_measurementValueLabel.ForeColor = standardForeColor;
            m_categoryLabel.ForeColor = standardForeColor;
            m_detailsLabel.ForeColor = standardForeColor;

            // initialize ident area background images
            string fileName = Path.Combine(m_appPath, "Resources", "NE107_Background.png");
            // Image.FromFile throws when a file is missing, so these images must exist in the
            // Resources folder under the application path.
            m_borderPictureBox.Image = Image.FromFile(fileName);
            fileName = Path.Combine(m_appPath, "Resources", "NE107_Select.png");
            m_selectPictureBox.Image = Image.FromFile(fileName);

            m_toolTip = new ToolTip();
            //set up the delays for the ToolTip
            m_toolTip.InitialDelay = 0;
            m_toolTip.ReshowDelay = 0;
            //Force the ToolTip text to be displayed whether or not the form is active.
            m_toolTip.ShowAlways = true;

            // translation
            m_translator = new CJaldetoPrivateGUITranslator(a_env, "DTMDataModel", false);
            m_translator.AddDictionaryFile(Constants.NE107_DICTIONARY);
            m_translator.AddDictionaryFile("DTMLibDictionary");
            m_translator.RunTranslation(a_env.Language);

            // ChangeTexts builds the menu; SetLanguage then redraws from the cached state and
            // loads the tooltip text.
            ChangeTexts();
            SetLanguage(AppEnvironment.Language);
        }

        private void SetToolTip()
        {
            if (offline)
            {
                m_toolTip.SetToolTip(m_statusIcon, m_toolTipText);
            }
            else
            {
                m_toolTip.SetToolTip(m_statusIcon, "");
            }
        }

        protected void ChangeTexts()
        {
            // The translated language-id entry serves as a marker: if it is unchanged since the
            // last build, the existing menu is kept.
            string langId = Language.Translator.Translate(m_translator, Constants.TEXTREF_LANGID);
            if (m_lastLangId == langId)
                // no need to translate
                return;
            m_lastLangId = langId;

            // Context menu
            int id = 0;
            m_selectContextMenu = new ContextMenu();
            List<IFunctionArgument> MeasurementValues = csm.MeasurementValues;
            MenuItem i = m_selectContextMenu.MenuItems.Add(Language.Translator.Translate(m_translator, Constants.TEXTREF_IDENT_MEASUREMENT));
            // The first item is a disabled heading tagged -1; each measurement value follows with
            // its list index as tag, e.g. three values get tags 0, 1 and 2 at menu positions 1 to
            // 3.
            i.Tag = -1;
            i.Enabled = false;
            foreach (IFunctionArgument fa in MeasurementValues)
            {
                i = m_selectContextMenu.MenuItems.Add(fa.Name);
                i.Tag = id++;
                i.Click += new EventHandler(contextItem_Click);
            }
        }

        protected override void StateChanged(NE107Info.InformationSet a_statusInfo, StatusState a_statusState, 
                                             NE107Communication.MeasurementValueInfo a_measValueInfo, bool a_blockCyclicUpdate)
        {
            // Marshals to the UI thread, since labels and images are changed below.
            if (this.InvokeRequired)
            {
                NE107Communication.StateChangedEventHandler d = new NE107Communication.StateChangedEventHandler(StateChanged);
                this.Invoke(d, new object[] { a_statusInfo, a_statusState, a_measValueInfo, a_blockCyclicUpdate });
            }
            else
            {
                // The values are cached before the null check: while the base constructor runs,
                // this class's InitializeComponent has not yet created the labels, so only the
                // cache is filled and the later SetLanguage call draws it.
                m_lastStatusInfo = a_statusInfo;
                m_lastStatusState = a_statusState;
                m_lastMeasValueInfo = a_measValueInfo;
                m_lastBlockCyclicUpdate = a_blockCyclicUpdate;
                if (m_stateLabel == null)
                    return;

                // The language may have changed since the menu was built.
                ChangeTexts();
                UpdateStatusInfo(a_statusInfo, a_statusState, a_measValueInfo, a_blockCyclicUpdate);
            }
        }

        private void UpdateStatusInfo(NE107Info.InformationSet a_statusInfo, StatusState a_statusState, 
                                      NE107Communication.MeasurementValueInfo a_measValueInfo, bool a_blockCyclicUpdate)
        {
            // A blocked cyclic update overrides the state: the block text and inactive icon are
            // shown and the panel counts as offline.
            if (a_blockCyclicUpdate)
            {
                m_stateLabel.ForeColor = standardForeColor;
                m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_IDENT_BLOCKUPDATE);
                m_measurementValueLabel.Text = "";
                m_statusIcon.Image = Image.FromFile(Path.Combine(m_appPath, "Resources", "NE107_Inactive.png"));
                offline = true;
            }
            else
            {
                offline = false;
                switch (a_statusState)
                {
                    case StatusState.OFFLINE:
                        // The OFFLINE text depends on whether communication is enabled.
                        if ((Flags & FLAG_COMM_ENABLED) != 0)
                        {
                            m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_IDENT_INACTIVE);
                            m_measurementValueLabel.Text = "";
                        }
                        else
                        {
                            m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_IDENT_DISABLED);
                            m_measurementValueLabel.Text = " ";
                        }
                        showStatus = false;
                        offline = true;
                        break;
                    case StatusState.READING:
                        // READING only replaces the measurement line, so the last status stays on
                        // screen during the read.
                        m_measurementValueLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_IDENT_STATREADING);
                        break;
                    case StatusState.FAILED:
                        m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_IDENT_INACTIVE);
                        m_measurementValueLabel.Text = "";
                        showStatus = false;
                        break;
                    case StatusState.UPDATED:
                        m_stateLabel.Text = "";
                        m_measurementValueLabel.Text = "";
                        showStatus = true;
                        break;
                    default:
                        m_stateLabel.Text = "";
                        m_measurementValueLabel.Text = "";
                        break;
                }
            }

            // The cursor shows whether a click will open the diagnosis window.
            if (offline)
            {
                m_borderPictureBox.Cursor = Cursors.No;
                m_statusIcon.Cursor = Cursors.No;
            }
            else
            {
                m_borderPictureBox.Cursor = Cursors.Hand;
                m_statusIcon.Cursor = Cursors.Hand;

            }

            SetToolTip();

            // With updates blocked nothing further is drawn.
            if (a_blockCyclicUpdate)
                return;

            // Only the first raised group is shown; a category ID of 0 for it counts as device OK,
            // while any other ID loads the icon from the category's symbol file under the
            // application path and fills the category and details labels.
            ArrayList raisedGroups = a_statusInfo.GetRaisedGroups();
            if (raisedGroups.Count > 0)
            {
                NE107Info.EventGroup firstGroup = (NE107Info.EventGroup)raisedGroups[0];
                NE107Info.Category cat = a_statusInfo.GetHighestPriorityCategory(firstGroup.ID);
                if (cat.ID != 0)
                {
                    deviceOK = false;
                    m_statusIcon.Image = Image.FromFile(Path.Combine(m_appPath, cat.symbolName));
                    m_categoryLabel.Text = Language.Translator.Translate(m_translator, cat.labelRef);
                    m_detailsLabel.Text = Language.Translator.Translate(m_translator, firstGroup.labelRef);
                }
                else
                {
                    deviceOK = true;
                }
                if (a_statusState == StatusState.UPDATED)
                {
                    a_statusInfo.GetRaisedEventCount();
                    m_stateLabel.ForeColor = standardForeColor;
                }
            }
            else
            {
                // With nothing raised, only an UPDATED state marks the device as OK.
                if (a_statusState == StatusState.UPDATED)
                {
                    deviceOK = true;
                }
            }

            // determine whether the last retrieved measurement value can be displayed at all
            bool showMeasValue = false;
            // A measurement value is shown when one exists and the device is OK, or when
            // MeasurementValueMeaningful is true for the first group's category.
            if (a_measValueInfo != null)
            {
                if (deviceOK)
                {
                    // status is ok, so measurement value can be displayed
                    showMeasValue = true;
                }
                else
                {
                    // some event is raised => determine the type of the event group which is of highest priority
                    // show measurement value only if device is likely to be operational
                    if (raisedGroups.Count > 0)
                    {
                        NE107Info.EventGroup firstGroup = (NE107Info.EventGroup)raisedGroups[0];
                        NE107Info.Category cat = a_statusInfo.GetHighestPriorityCategory(firstGroup.ID);
                        showMeasValue = a_statusInfo.MeasurementValueMeaningful(cat.ID);
                    }
                }
            }

            // hide showStatusInfo controls if they are not meaningful for current status
            if (showStatus)
            {
                // Only an empty line is filled, so the READING text is kept; e.g. name Flow, val
                // 12.5 and unit l/s give "Flow: 12.5 l/s".
                if (showMeasValue && (m_measurementValueLabel.Text == ""))
                {
                    m_measurementValueLabel.Text = a_measValueInfo.name + ": " +
                                                   a_measValueInfo.val + " " +
                                                   a_measValueInfo.unit;
                }
            }
            if (showStatus)
            {
                // Device OK shows the OK icon and state text; otherwise the category and details
                // set above take the state label's place.
                if (deviceOK)
                {
                    m_statusIcon.Image = Image.FromFile(Path.Combine(m_appPath, "Resources", "NE107_OK.bmp"));
                    m_statusIcon.Visible = true;
                    m_borderPictureBox.Visible = true;
                    m_stateLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_IDENT_DEVICEOK);
                    m_stateLabel.Visible = true;
                    m_categoryLabel.Visible = false;
                    m_detailsLabel.Visible = false;
                    m_selectPictureBox.Visible = true;
                }
                else
                {
                    m_statusIcon.Visible = true;
                    m_borderPictureBox.Visible = true;
                    m_stateLabel.Visible = false;
                    m_categoryLabel.Visible = true;
                    m_detailsLabel.Visible = true;
                    m_selectPictureBox.Visible = true;
                }
            }
            else
            {
                // Without status shown, FAILED and OFFLINE switch to the inactive icon, other
                // states keep the current icon, and the state label replaces category and details.
                if( a_statusState == NE107Communication.StatusState.FAILED )
                {
                    m_statusIcon.Image = Image.FromFile(Path.Combine(m_appPath, "Resources", "NE107_Inactive.png"));
                }

                if( a_statusState == NE107Communication.StatusState.OFFLINE )
                {
                    m_statusIcon.Image = Image.FromFile(Path.Combine(m_appPath, "Resources", "NE107_Inactive.png"));
                }
                m_borderPictureBox.Visible = true;
                m_categoryLabel.Visible = false;
                m_detailsLabel.Visible = false;
                m_stateLabel.Visible = true;
                m_selectPictureBox.Visible = true;
            }
        }

        /// <summary>
        /// Retranslates, redraws from the cached state and reloads the tooltip text; while a status
        /// is on screen it also forces a reread with a status notification afterwards.
        /// </summary>
        public override void SetLanguage(string a_strLanguage)
        {
            base.SetLanguage(a_strLanguage);
            m_translator.RunTranslation(a_strLanguage);
            UpdateStatusInfo(m_lastStatusInfo, m_lastStatusState, m_lastMeasValueInfo, m_lastBlockCyclicUpdate);
            m_toolTipText = m_translator.GetEntry("MsgNoConnection");
            SetToolTip();
            if (showStatus)
                ForceUpdateData(true);
        }
        #endregion

        #region Event Handlers

        /// <summary>
        /// Opens the state machine's diagnosis function window, but only while not offline.
        /// </summary>
        private void m_statusIcon_Click(object sender, EventArgs e)
        {
            if( !offline )
                this.RaiseOpenDtmFunctionWindowEvent(csm.DiagnosisFunctionId.ToString(), 
                                                     csm.DiagnosisNodeId.ToString());
        }

        private void m_borderPictureBox_Click(object sender, EventArgs e)
        {
            if( !offline )
                this.RaiseOpenDtmFunctionWindowEvent(csm.DiagnosisFunctionId.ToString(), 
                                                     csm.DiagnosisNodeId.ToString());
        }

        private void m_selectPictureBox_Click(object sender, EventArgs e)
        {
            // Position 0 is the heading and is skipped; the item whose tag equals
            // csm.MeasurementValue is checked, all items are disabled while offline, and the menu
            // opens just below the select picture box.
            if (m_selectContextMenu != null)
            {
                for (int i = 1; i < m_selectContextMenu.MenuItems.Count; i++)
                {
                    m_selectContextMenu.MenuItems[i].Checked = (int)m_selectContextMenu.MenuItems[i].Tag == csm.MeasurementValue;
                    m_selectContextMenu.MenuItems[i].Enabled = !offline;
                }
                m_selectContextMenu.Show(this, new Point(m_selectPictureBox.Left, m_selectPictureBox.Bottom));
            }

        }

        /// <summary>
        /// Stores the tag as the selected measurement value and starts a read at once through
        /// Reread, subject to the usual guards against a running read or blocked updates.
        /// </summary>
        private void contextItem_Click(object sender, EventArgs e)
        {
            MenuItem item = sender as MenuItem;
            if (item != null)
            {
                csm.MeasurementValue = (int)item.Tag;
                Reread();
            }
        }
        #endregion

        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes this class's container, then the base stops the watchdog and closes the
            // connection.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary> 
        /// Required method for "Designer"-Support - 
        /// don't change the content of this method per editor!
        /// </summary>

        private void InitializeComponent()
        {
            this.m_measurementValueLabel = new System.Windows.Forms.Label();
            this.m_categoryLabel = new System.Windows.Forms.Label();
            this.m_detailsLabel = new System.Windows.Forms.Label();
            this.m_stateLabel = new System.Windows.Forms.Label();
            this.m_statusIcon = new System.Windows.Forms.PictureBox();
            this.m_borderPictureBox = new System.Windows.Forms.PictureBox();
            this.m_selectPictureBox = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.m_statusIcon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_borderPictureBox)).BeginInit();
            this.m_borderPictureBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_selectPictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // m_measurementValueLabel
            // 
            this.m_measurementValueLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.m_measurementValueLabel.AutoEllipsis = true;
            this.m_measurementValueLabel.Location = new System.Drawing.Point(52, 54);
            this.m_measurementValueLabel.Name = "m_measurementValueLabel";
            this.m_measurementValueLabel.Size = new System.Drawing.Size(222, 19);
            this.m_measurementValueLabel.TabIndex = 0;
            this.m_measurementValueLabel.Text = "Measurement value label";
            // 
            // m_categoryLabel
            // 
            this.m_categoryLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.m_categoryLabel.AutoSize = true;
            this.m_categoryLabel.Location = new System.Drawing.Point(52, 14);
            this.m_categoryLabel.Name = "m_categoryLabel";
            this.m_categoryLabel.Size = new System.Drawing.Size(49, 13);
            this.m_categoryLabel.TabIndex = 2;
            this.m_categoryLabel.Text = "Category";
            this.m_categoryLabel.Visible = false;
            // 
            // m_detailsLabel
            // 
            this.m_detailsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.m_detailsLabel.Location = new System.Drawing.Point(52, 34);
            this.m_detailsLabel.Name = "m_detailsLabel";
            this.m_detailsLabel.Size = new System.Drawing.Size(229, 16);
            this.m_detailsLabel.TabIndex = 3;
            this.m_detailsLabel.Text = "Event Group Details";
            this.m_detailsLabel.Visible = false;
            // 
            // m_stateLabel
            // 
            this.m_stateLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.m_stateLabel.Location = new System.Drawing.Point(52, 22);
            this.m_stateLabel.Name = "m_stateLabel";
            this.m_stateLabel.Size = new System.Drawing.Size(229, 20);
            this.m_stateLabel.TabIndex = 4;
            this.m_stateLabel.Text = "Device OK";
            this.m_stateLabel.Visible = false;
            // 
            // m_statusIcon
            // 
            this.m_statusIcon.Cursor = System.Windows.Forms.Cursors.Hand;
            this.m_statusIcon.Location = new System.Drawing.Point(2, 2);
            this.m_statusIcon.Name = "m_statusIcon";
            this.m_statusIcon.Size = new System.Drawing.Size(30, 30);
            this.m_statusIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.m_statusIcon.TabIndex = 7;
            this.m_statusIcon.TabStop = false;
            this.m_statusIcon.Click += new System.EventHandler(this.m_statusIcon_Click);
            // 
            // m_borderPictureBox
            // 
            this.m_borderPictureBox.Controls.Add(this.m_statusIcon);
            this.m_borderPictureBox.Cursor = System.Windows.Forms.Cursors.Hand;
            this.m_borderPictureBox.Location = new System.Drawing.Point(6, 13);
            this.m_borderPictureBox.Name = "m_borderPictureBox";
            this.m_borderPictureBox.Size = new System.Drawing.Size(36, 36);
            this.m_borderPictureBox.TabIndex = 8;
            this.m_borderPictureBox.TabStop = false;
            this.m_borderPictureBox.Click += new System.EventHandler(this.m_borderPictureBox_Click);
            // 
            // m_selectPictureBox
            // 
            this.m_selectPictureBox.Cursor = System.Windows.Forms.Cursors.Hand;
            this.m_selectPictureBox.Location = new System.Drawing.Point(6, 55);
            this.m_selectPictureBox.Name = "m_selectPictureBox";
            this.m_selectPictureBox.Size = new System.Drawing.Size(36, 14);
            this.m_selectPictureBox.TabIndex = 10;
            this.m_selectPictureBox.TabStop = false;
            this.m_selectPictureBox.Click += new System.EventHandler(this.m_selectPictureBox_Click);
            // 
            // NE107IdentAreaControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.m_selectPictureBox);
            this.Controls.Add(this.m_stateLabel);
            this.Controls.Add(this.m_measurementValueLabel);
            this.Controls.Add(this.m_categoryLabel);
            this.Controls.Add(this.m_detailsLabel);
            this.Controls.Add(this.m_borderPictureBox);
            this.Name = "NE107IdentAreaControl";
            this.Size = new System.Drawing.Size(277, 94);
            ((System.ComponentModel.ISupportInitialize)(this.m_statusIcon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_borderPictureBox)).EndInit();
            this.m_borderPictureBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_selectPictureBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
        #endregion
    }
}
