using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using System.IO;
using JALDETO.GUI;
using IKS.DTM.PrivateFunctions;

namespace NE107Controls
{
    public class GroupMapRow : UserControl, IJaldetoCtrl
    {
        /// <summary>
        /// indicates if this group is expanded
        /// </summary>
        private bool m_groupExpanded;

        /// <summary>
        /// indicates if there are multiple category buttons
        /// </summary>
        private bool m_multipleCategories;

        /// <summary>
        /// indicates that the mask is vsibible per single event
        /// </summary>
        private bool m_maskSingleEvents;

        /// <summary>
        /// indicates that category 1 (normal only) is disabled for category buttons
        /// </summary>
        private bool m_disableICategory;
                
        /// <summary>
        /// stores the product generic action buttons
        /// </summary>
        private ArrayList m_categoryButtons;

        /// <summary>
        /// stores the action buttons
        /// </summary>
        private ArrayList m_categories;

        /// <summary>
        /// stores the image for the closed group
        /// </summary>
        private Image m_imagePlus;

        /// <summary>
        /// stores the image for the open group
        /// </summary>
        private Image m_imageMinus;

        /// <summary>
        /// stores the nominal height of the group control
        /// </summary>
        private int m_heightCollapsed;

        /// <summary>
        /// stores the expanded height of the group control
        /// </summary>
        private int m_heightExpanded;

        /// <summary>
        /// stores the corresponding event group
        /// </summary>
        private NE107Info.EventGroup m_eventGroup;

        /// <summary>
        /// current status info state
        /// </summary>
        private NE107Info.InformationSet m_statusInfo;

        /// <summary>
        /// group name label
        /// </summary>
        private Label m_groupNameLabel;

        /// <summary>
        /// template for the category buttons
        /// </summary>
        private CheckBox m_checkBox;

        /// <summary>
        /// events grid
        /// </summary>
        private C1FlexGrid m_flexGrid;

        /// <summary>
        /// expand / collapse button
        /// </summary>
        private PictureBox m_expandButton;
        
        /// <summary>
        /// get control height collapsed
        /// </summary>
        public int collapsedHeight
        {
            get { return m_heightCollapsed; }
        }

        /// <summary>
        /// construction
        /// </summary>
        /// <param name="a_env">App environemnt</param>
        /// <param name="a_eventGroup">corresponding event group</param>
        /// <param name="a_categories">categories info</param>
        /// <param name="a_multipleCategories">indicates that there are multiple categories to display</param>
        /// <param name="a_maskSingleEvents">indicates that single events can be masked</param>
        /// <param name="a_disableICategory">indicates that category 1 (nornal only) is disabled for category buttons</param>
        /// <param name="groupIndex">group index</param>
        public GroupMapRow(IAppEnvironment a_env, 
                            NE107Info.InformationSet a_statusInfo,
                            NE107Info.EventGroup a_eventGroup, 
                            ArrayList a_categories, 
                            bool a_multipleCategories, 
                            bool a_maskSingleEvents,
                            bool a_disableICategory,
                            int groupIndex)
        {
            this.InitializeComponent();

            // assign group
            m_eventGroup = a_eventGroup;

            // assign categories
            m_categories = a_categories;

            // mupliple category display
            m_multipleCategories = a_multipleCategories;

            // sinple event masking
            m_maskSingleEvents = a_maskSingleEvents;

            // disable category 1 buttons
            m_disableICategory = a_disableICategory;

            // load images
            m_imagePlus = Image.FromFile(Path.Combine(a_env.AppPath, "Resources", "NE107_Plus.bmp"));
            m_imageMinus = Image.FromFile(Path.Combine(a_env.AppPath, "Resources", "NE107_Minus.bmp"));

            // set state
            m_checkBox.Visible = false;

            // allocate buttons
            m_categoryButtons = new ArrayList();

            // loop through all categories
            Control everb;

            NE107Info.Category ecat;

            bool isSet;

            CheckBox c;

            RadioButton r;

            Point p;            

            for (int idx = 0; idx < m_categories.Count; idx++)
            {
                // get category
                ecat = (NE107Info.Category)m_categories[idx];

                // get value of mask for category
                isSet = (m_eventGroup.categoryMask & ecat.mask) != 0;

                // create control
                if (m_multipleCategories)
                {
                    c = new CheckBox();
                    c.Checked = isSet;
                    everb = c;
                }
                else
                {
                    r = new RadioButton();
                    r.Checked = isSet;
                    everb = r;
                }

                // set anchors
                everb.Anchor = AnchorStyles.Top | AnchorStyles.Right;

                // mapping enable status
                everb.Enabled = !m_eventGroup.mappingFixed;
                
                // category 1 (normal only) is disabled if requested
                if(m_disableICategory && ecat.mask == 0x0000000000000001)
                {
                    // latch
                    everb.Enabled = false;
                }

                // set position
                p = m_checkBox.Location;
                p.X -= (m_categories.Count - idx - 1) * 30;
                everb.Location = p;

                // set size
                everb.Size = m_checkBox.Size;

                // cache
                m_categoryButtons.Add(everb);

                // parent
                this.Controls.Add(everb);

                // add event handler
                everb.Click += new EventHandler(m_categoryButtons_Click);
            }

            // fit to number of buttons
            if (m_categoryButtons.Count > 0)
            {
                m_flexGrid.Width = ((Control)m_categoryButtons[0]).Left - 15 - m_flexGrid.Left;
                m_groupNameLabel.Width = ((Control)m_categoryButtons[0]).Left - 15 - m_flexGrid.Left;
            }

            // grid colors
            if (groupIndex % 2 != 0)
            {
                this.BackColor = Color.White;
            }
            else
            {
                this.BackColor = Color.FromArgb(230, 230, 230);
            }

            // cell style
            CellStyle s = m_flexGrid.Styles.Normal;
            s.BackColor = this.BackColor;

            // set anchors
            this.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;

            // store info
            this.m_statusInfo = a_statusInfo;

            // indicates event group is expanded
            m_groupExpanded = false;

            // init button
            m_expandButton.Image = m_imagePlus;

            // calculate heights
            m_heightCollapsed = m_flexGrid.Top;
            m_heightExpanded = m_flexGrid.Bottom + 2;

            // check for single masking
            if (m_maskSingleEvents)
            {
                // append another column
                m_flexGrid.Cols.Count = 4;

                m_flexGrid.Cols[3].DataType = typeof(Boolean);

                // event handler
                m_flexGrid.AfterEdit += new RowColEventHandler(c1FlexGrid_AfterEdit);
            }

            m_flexGrid.AllowEditing = !m_eventGroup.mappingFixed;
        }

        /// <summary>
        /// Update mapping control
        /// </summary>
        public void UpdateControl()
        {
            // set buttons
            if (m_multipleCategories)
            {
                // check or uncheck
                for (int idx = 0; idx < m_categories.Count; idx++)
                {
                    CheckBox c = (CheckBox)m_categoryButtons[idx];
                    NE107Info.Category ecat = (NE107Info.Category)m_categories[idx];
                    c.Checked = (m_eventGroup.categoryMask & ecat.mask) != 0;
                }
            }
            else
            {
                // check or uncheck
                for (int idx = 0; idx < m_categories.Count; idx++)
                {
                    RadioButton r = (RadioButton)m_categoryButtons[idx];
                    NE107Info.Category ecat = (NE107Info.Category)m_categories[idx];
                    r.Checked = (m_eventGroup.categoryMask & ecat.mask) != 0;
                }
            }

            // set single events
            if (m_maskSingleEvents)
            {
                // single event
                NE107Info.Event ev;

                foreach (Row r in m_flexGrid.Rows)
                {
                    // get event reference
                    ev = (NE107Info.Event)r.UserData;

                    if (ev != null)
                    {
                        // display event enabled status
                        m_flexGrid.SetCellCheck(r.Index, 3, ev.enabled ? CheckEnum.Checked : CheckEnum.Unchecked);
                    }
                }
            }
        }

        /// <summary>
        /// Align control in dependency of parent width.  Size is adjusted in dependency of control collapsed/epanded and single masking state
        /// </summary>
        /// <param name="pos"></param>
        /// <returns></returns>
        public Point Align(Point pos)
        {
            // align dependent to size of parent
            Size newSize = this.Parent.Size;

            // check that group is expanded
            if (m_groupExpanded)
            {
                // set width of cols
                int w;

                if (m_categoryButtons.Count > 0)
                {
                    w = ((Control)m_categoryButtons[0]).Left - 18 - m_flexGrid.Left - (m_maskSingleEvents ? 100 : 0);

                    // ensure min width
                    if (w < 0)
                    {
                        w = 0;
                    }

                    for (int i = 0; i <= 2; ++i)
                    {
                        m_flexGrid.Cols[i].Width = w / 3;
                    }

                    // check if events can be masked
                    if (m_maskSingleEvents)
                    {
                        m_flexGrid.Cols[3].Width = 100;
                    }
                }

                // adjust height according to row heights
                m_flexGrid.AutoSizeRows();

                // accomulate heights
                int bottom = 0;
                foreach (Row r in m_flexGrid.Rows)
                {
                    bottom += r.HeightDisplay;
                }

                m_flexGrid.Height = bottom + 5;

                // update altered expanded height
                m_heightExpanded = m_heightCollapsed + bottom + 7;
                
                // set height
                newSize.Height = m_heightExpanded;
            }
            else
            {
                // set height
                newSize.Height = m_heightCollapsed;
            }

            // set this control
            this.Location = pos;
            this.Size = newSize;

            // calculate
            pos.Y += newSize.Height;

            // return the position for the next control
            return pos;
        }

        // get or set language
        #region IJaldetoCtrl Member

        /// <summary>
        /// c1FlexGrid_AfterEdit, event handler after editig
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void c1FlexGrid_AfterEdit(object sender, RowColEventArgs e)
        {
            // changed
            bool changed = false;
            CheckEnum en;

            // check column
            if (e.Col == 3)
            {
                // check if enabled
                en = m_flexGrid.GetCellCheck(e.Row, e.Col);

                bool curEnabled = en == CheckEnum.Checked;

                NE107Info.Event ev = (NE107Info.Event)m_flexGrid.Rows[e.Row].UserData;

                // check if anything happened
                changed = (ev.enabled != curEnabled);

                // update data
                ev.enabled = curEnabled;
            }

            if (changed)
            {
                this.OnCategoryButtonsClicked();
            }
        }

        /// <summary>
        /// m_categoryButtons_Click, event handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void m_categoryButtons_Click(object sender, EventArgs e)
        {
            // category mask
            UInt64 mask = 0;

            if (m_multipleCategories)
            {
                for (int idx = 0; idx < m_categories.Count; idx++)
                {
                    CheckBox c = (CheckBox)m_categoryButtons[idx];

                    if (c.Checked)
                    {
                        mask |= ((NE107Info.Category)m_categories[idx]).mask;
                    }
                }
            }
            else
            {
                for (int idx = 0; idx < m_categories.Count; idx++)
                {
                    RadioButton r = (RadioButton)m_categoryButtons[idx];
                    if(r.Checked)
                    {
                        mask |= ((NE107Info.Category)m_categories[idx]).mask;
                    }
                }
            }

            // update data
            m_eventGroup.categoryMask = mask;

            this.OnCategoryButtonsClicked();
        }

        /// <summary>
        /// m_expandButton_Click, event handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void m_expandButton_Click(object sender, EventArgs e)
        {
            // invert expansion
            m_groupExpanded = !m_groupExpanded;

            // update image
            m_expandButton.Image = m_groupExpanded ? m_imageMinus : m_imagePlus;

            // align tyhis control
            this.OnAlignGroupMapRows();
        }

        /// <summary>
        /// definition an event which can be use from outside
        /// </summary>
        public event AlignGroupMapRowsEventHandler AlignGroupMapRows;

        /// <summary>
        /// OnAlignGroupMapRows, call the align group map rows event
        /// </summary>
        protected virtual void OnAlignGroupMapRows()
        {
            if (AlignGroupMapRows != null)
            {
                AlignGroupMapRows();
            }
        }

        /// <summary>
        /// definition an event which can be use from outside
        /// </summary>
        public event CategoryButtonsClickedEventHandler CategoryButtonsClicked;

        /// <summary>
        /// OnCategoryButtonsClicked, call the genericButtonClicked Event
        /// </summary>
        protected virtual void OnCategoryButtonsClicked()
        {
            if (CategoryButtonsClicked != null)
            {
                CategoryButtonsClicked();
            }
        }

        /// <summary>
        /// SetLanguage, set the translatable strings
        /// </summary>
        /// <param name="a_translator"></param>
        void IJaldetoCtrl.SetLanguage(CJaldetoPrivateGUITranslator a_translator)
        {
            // set group name
            m_groupNameLabel.Text = Language.Translator.Translate(a_translator, m_eventGroup.labelRef);

            // set caption strings
            m_flexGrid.Rows.Count = 1;
            m_flexGrid[0, 0] = Language.Translator.Translate(a_translator, Constants.TEXTREF_MAPPING_STATUSLABEL);
            m_flexGrid[0, 1] = Language.Translator.Translate(a_translator, Constants.TEXTREF_MAPPING_DESCLABEL);
            m_flexGrid[0, 2] = Language.Translator.Translate(a_translator, Constants.TEXTREF_MAPPING_MEASLABEL);

            if (m_maskSingleEvents)
            {
                m_flexGrid[0, 3] = Language.Translator.Translate(a_translator, m_eventGroup.mappingFixed ? Constants.TEXTREF_EVENTMASKFIXED : Constants.TEXTREF_EVENTMASK);
            }

            // get events
            ArrayList tmpEvents = m_statusInfo.GetAllEvents(m_eventGroup.ID);

            if (tmpEvents != null)
            {
                // Append events to lists, start with index 1 due to caption row
                int r = 1;
                m_flexGrid.Rows.Count = tmpEvents.Count + 1;

                string name;
                string descr;
                string measures;

                foreach (NE107Info.Event ev in tmpEvents)
                {
                    // set strings
                    name = Language.Translator.Translate(a_translator, ev.labelRef);
                    descr = Language.Translator.Translate(a_translator, ev.descriptionRef);
                    measures = Language.Translator.Translate(a_translator, ev.measuresRef);

                    // set grid
                    m_flexGrid[r, 0] = name;
                    m_flexGrid[r, 1] = descr;
                    m_flexGrid[r, 2] = measures;

                    // set user data reference
                    m_flexGrid.Rows[r].UserData = ev;

                    // masking supported
                    if (m_maskSingleEvents)
                    {
                        // display event enabled status
                        m_flexGrid.SetCellCheck(r, 3, ev.enabled ? CheckEnum.Checked : CheckEnum.Unchecked);
                    }

                    r++;
                }
            }

            // remove selection
            m_flexGrid.Row = -1;

        }
        string IJaldetoCtrl.TranslatorKey
        {
            get
            {
                return "";
            }
            set
            {
            }
        }

        #endregion

        /// <summary>
        /// create and lay out the child controls
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(GroupMapRow));
            this.m_groupNameLabel = new Label();
            this.m_checkBox = new CheckBox();
            this.m_expandButton = new PictureBox();
            this.m_flexGrid = new C1FlexGrid();
            ((ISupportInitialize)(this.m_expandButton)).BeginInit();
            ((ISupportInitialize)(this.m_flexGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // m_groupNameLabel
            // 
            this.m_groupNameLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.m_groupNameLabel.AutoEllipsis = true;
            this.m_groupNameLabel.Location = new Point(32, 2);
            this.m_groupNameLabel.Name = "m_groupNameLabel";
            this.m_groupNameLabel.Size = new Size(240, 16);
            this.m_groupNameLabel.TabIndex = 1;
            this.m_groupNameLabel.Text = "label1";
            // 
            // m_checkBox
            // 
            this.m_checkBox.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.m_checkBox.Location = new Point(448, 0);
            this.m_checkBox.Name = "m_checkBox";
            this.m_checkBox.Size = new Size(16, 24);
            this.m_checkBox.TabIndex = 2;
            // 
            // m_expandButton
            // 
            this.m_expandButton.Location = new Point(8, 6);
            this.m_expandButton.Name = "m_expandButton";
            this.m_expandButton.Size = new Size(9, 9);
            this.m_expandButton.TabIndex = 3;
            this.m_expandButton.TabStop = false;
            this.m_expandButton.Click += new EventHandler(this.m_expandButton_Click);
            // 
            // m_flexGrid
            // 
            this.m_flexGrid.AllowResizing = AllowResizingEnum.Both;
            this.m_flexGrid.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.m_flexGrid.AutoResize = false;
            this.m_flexGrid.ColumnInfo = resources.GetString("m_flexGrid.ColumnInfo");
            this.m_flexGrid.FocusRect = FocusRectEnum.None;
            this.m_flexGrid.Location = new Point(32, 22);
            this.m_flexGrid.Name = "m_flexGrid";
            this.m_flexGrid.Rows.Count = 1;
            this.m_flexGrid.Rows.DefaultSize = 17;
            this.m_flexGrid.ScrollBars = ScrollBars.None;
            this.m_flexGrid.Size = new Size(431, 148);
            this.m_flexGrid.StyleInfo = resources.GetString("m_flexGrid.StyleInfo");
            this.m_flexGrid.TabIndex = 4;
            // 
            // GroupMapRow
            // 
            this.Controls.Add(this.m_flexGrid);
            this.Controls.Add(this.m_expandButton);
            this.Controls.Add(this.m_checkBox);
            this.Controls.Add(this.m_groupNameLabel);
            this.Name = "GroupMapRow";
            this.Size = new Size(472, 176);
            ((ISupportInitialize)(this.m_expandButton)).EndInit();
            ((ISupportInitialize)(this.m_flexGrid)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
