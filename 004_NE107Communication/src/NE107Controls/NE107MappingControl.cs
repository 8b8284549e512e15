/*
 * Shows a grid in which each NE 107 status group is a row and each status category is a column, so
 * the user can choose which category a group maps to. The constructor loads categories and event
 * groups from the application path, reads the current mapping from the function argument at
 * PIDX_MAPPING, builds one header label and icon per category, and adds one GroupMapRow per
 * non-empty group to a scrollable panel. A click on a row writes the whole mapping back into the
 * same argument and raises a data update event. Host data updates run the other way, reloading the
 * mapping and refreshing each row. Once setup is done, size changes are deferred through
 * BeginInvoke.
 */
namespace NE107Controls
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
	using Language;
	using NE107Info;
	using IKS.DTM.PrivateFunctions;

	public class NE107MappingControl : JALDETO.GUI.CJaldetoAuxPrivateGUIComm
	{
		#region GUI elements

		private System.Windows.Forms.GroupBox m_upperSepGroupBox;
		private System.Windows.Forms.GroupBox m_upperFramegroupBox;

		#endregion

		/// <summary>
		/// Index of the function argument whose string value holds the serialized mapping, read and
		/// written by the two Update methods.
		/// </summary>
		protected int PIDX_MAPPING = 0x00;

		protected JALDETO.GUI.CJaldetoPrivateGUITranslator m_translator;
		protected InformationSet m_statusInfo;
		protected IAppEnvironment m_appEnv;
		bool nestingBugWorkaround = false;
		bool m_maskSingleEvents;
		bool m_multipleCategories;
		bool m_disableICategory;
		/// <summary>
		/// m_categoryLabels and m_categoryIcons hold one entry per category in m_categories order;
		/// SetLanguage indexes all three with the same i.
		/// </summary>
		ArrayList m_categoryLabels;
		ArrayList m_categories;
		ArrayList m_categoryIcons;
		ToolTip m_tooltip;
		ArrayList m_groupMapRows;
		private System.Windows.Forms.PictureBox m_categoryIcon;
		private System.Windows.Forms.Label m_categoryLabel;
		private System.Windows.Forms.Label m_groupNameLabel;
		private System.Windows.Forms.Label m_mappingLabel;
		private ScrollableGroup m_scrollableGroup;
		private System.Windows.Forms.GroupBox m_centerSepGroupBox;

		public NE107MappingControl()
		{
			InitializeComponent();
		}

		public NE107MappingControl ( IFunctionArgument[] a_args , IAppEnvironment a_env , bool a_multipleCategories , bool a_maskSingleEvents , bool a_disableICategory )
			: base(a_args, a_env)
		{
			InitializeComponent();

			m_multipleCategories = a_multipleCategories;
			m_maskSingleEvents = a_maskSingleEvents;
			m_disableICategory = a_disableICategory;

			// add translation
			m_translator = new JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "DTMDataModel", false);
			m_translator.AddDictionaryFile(NE107Controls.Constants.NE107_DICTIONARY);
			m_translator.RunTranslation(a_env.Language);

			// Load Ne107 Information
			m_statusInfo = new InformationSet();
			m_statusInfo.LoadCategories(a_env.AppPath);
			m_statusInfo.LoadGroupsAndEvents(a_env.AppPath);

			m_appEnv = a_env;
			m_categoryLabels = new ArrayList();
			m_categoryIcons = new ArrayList();
			m_categories = m_statusInfo.GetCategories();

			// Called before the header and rows exist; because the method is virtual and runs in
			// the base constructor, a derived override runs before the derived constructor body.
			UpdateMappingToControl();

			m_tooltip = new System.Windows.Forms.ToolTip();
			m_tooltip.AutoPopDelay = 32000;
			m_tooltip.InitialDelay = 0;
			m_tooltip.ReshowDelay = 0;

			// The designer label and icon only serve as position and size templates; copies are
			// made per category and the templates stay hidden.
			m_categoryLabel.Visible = false;
			m_categoryIcon.Visible = false;

			int scrollBarMargin = m_scrollableGroup.vScrollBarWidth + 1;

			for (int i=0; i < m_categories.Count; i++)
			{
				Category category = (Category) m_categories[i];

				Label label = new Label();
				Point location = m_categoryLabel.Location;
				// Columns are laid out right to left from the template at 30-pixel steps, leaving
				// room for the scroll bar. With 3 categories and a 17-pixel scroll bar the margin
				// is 18, so column 0 moves 2*30+18 = 78 left of the template and column 2 moves
				// 18.
				location.X -= (m_categories.Count-i-1) * 30 + scrollBarMargin;
				label.Location = location;
				label.Size = m_categoryLabel.Size;
				label.Text = category.letterSymbol;
				label.Font = m_categoryLabel.Font;
				label.TextAlign = ContentAlignment.TopCenter;
				label.Anchor = m_categoryLabel.Anchor;
				m_categoryLabels.Add(label);
				Controls.Add(label);
				label.BringToFront();

				PictureBox icon = new PictureBox();
				location = m_categoryIcon.Location;
				location.X -= (m_categories.Count-i-1) * 30 + scrollBarMargin;
				icon.Location = location;
				icon.Size = m_categoryIcon.Size;
				icon.Anchor = m_categoryIcon.Anchor;
				icon.SizeMode = PictureBoxSizeMode.StretchImage;

				if ((category.iconName != null) && (category.iconName.Length > 0))
				{
					icon.Image = Image.FromFile(System.IO.Path.Combine(m_appEnv.AppPath, category.iconName));
					Controls.Add(icon);
				}
				else
				{
					// Without an icon the label drops by the gap between the template icon's and
					// label's bottoms, taking the icon's place.
					label.Top += m_categoryIcon.Bottom - m_categoryLabel.Bottom;
				}

				// The icon is stored even when not added to Controls, so the lists stay
				// index-aligned with m_categories.
				m_categoryIcons.Add(icon);
				icon.BringToFront();
			}

			// The separator sits 10 pixels left of the leftmost category column.
			if (m_categoryLabels.Count > 0)
				m_upperSepGroupBox.Left = ((Label) m_categoryLabels[0]).Left-10;

			// create new sep box
			this.m_centerSepGroupBox = new GroupBox();
			this.m_centerSepGroupBox.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.m_centerSepGroupBox.Name = "m_sepGroupBoxPanel";
			// The inner separator uses the same X as the upper one, converted to the scrollable
			// group's coordinates, so the two line up.
			m_centerSepGroupBox.Location = new Point(m_upperSepGroupBox.Left-m_scrollableGroup.Left, 0);
			m_centerSepGroupBox.Size = new Size(2, m_scrollableGroup.Height-8);
			m_centerSepGroupBox.Anchor = m_upperSepGroupBox.Anchor | AnchorStyles.Bottom;

			m_scrollableGroup.Controls.Add( this.m_centerSepGroupBox);
			InitializeGroups();
			m_centerSepGroupBox.BringToFront();

			SetLanguage(base.AppEnvironment.Language);

			ShowErrorDlg = false;

			m_scrollableGroup.vScrollBar.Focus();
			// Only set after construction, so layout during setup runs synchronously and later
			// resizes go through AsyncOnSizeChanged.
			nestingBugWorkaround = true;
			m_scrollableGroup.NestingBugWorkaround = true;

			m_scrollableGroup.SetVScrollBarBounds();

		}

		/// <summary>
		/// Data transfer that must be implemented in child Controls
		/// </summary>
		protected virtual void UpdateMappingToControl()
		{
			m_statusInfo.SetMapping(FunctionArguments[PIDX_MAPPING].Value, true);
		}

		/// <summary>
		/// Data transfer that must be implemented in child Controls
		/// </summary>
		protected virtual void UpdateMappingFromControl()
		{
			FunctionArguments[PIDX_MAPPING].Value = m_statusInfo.GetMapping();
		}

		private void CategoryButtonsClicked()
		{
			// Writes the mapping first so the refresh raised next sees the new value.
			UpdateMappingFromControl();
			// force refresh
			RaiseUpdateDataEvent();
		}

		public override void UpdateDataToExternalControl ( IFunctionArgument[] a_parameters , IAppEnvironment a_env )
		{
			base.UpdateDataToExternalControl(a_parameters, a_env);
			UpdateMappingToControl();
			UpdateCategoryButtons();
		}

		public void InitializeGroups()
		{
			m_groupMapRows = new ArrayList();
			// Groups that are null or have no events get no row, and groupIndex counts only the
			// rows actually created.
			ArrayList eventGroups = m_statusInfo.GetEventGroups(false);
			int groupIndex  = 0;
			foreach (EventGroup eventGroup in eventGroups)
			{
				if (eventGroup == null) 
					continue;
				if (eventGroup.GetAllEvents().Count == 0) 
					continue;

				GroupMapRow groupMapRow = new GroupMapRow(m_appEnv, m_statusInfo, eventGroup, m_categories, this.m_multipleCategories, m_maskSingleEvents, m_disableICategory, groupIndex);
				
				// Add Row to control
				m_groupMapRows.Add(groupMapRow);
				m_scrollableGroup.scrollableControl.Controls.Add(groupMapRow);
				
				// Add translation
				m_translator.RegisterCtrl(groupMapRow);

				// Add event listeners
				groupMapRow.AlignGroupMapRows += new AlignGroupMapRowsEventHandler(AlignGroups);
				groupMapRow.CategoryButtonsClicked += new CategoryButtonsClickedEventHandler(CategoryButtonsClicked);

				groupIndex++;
			}

			// One scroll step equals the collapsed height of the first row.
			if (m_groupMapRows.Count > 0)
				m_scrollableGroup.vScrollQuantity = ((GroupMapRow) m_groupMapRows[0]).collapsedHeight;

			AlignGroups();
		}

		public void UpdateCategoryButtons()
		{
			foreach (GroupMapRow groupMapRow in m_groupMapRows)
			{
				groupMapRow.UpdateControl();
			}
		}

		public void AlignGroups()
		{
			Point locStart = new Point(0,0);
			// Each row places itself at the given point and returns where the next row starts,
			// stacking rows top to bottom from (0,0).
			foreach(GroupMapRow tmp in m_groupMapRows)
			{
				locStart = tmp.Align(locStart);
			}

			m_scrollableGroup.SetVScrollBarBounds();
		}

		public override void SetLanguage(string a_strLanguage)
		{
			base.SetLanguage(a_strLanguage);

			this.m_translator.RunTranslation(a_strLanguage);

			// status category texts
			for (int i=0; i < m_categories.Count; i++)
			{
				Category category = (Category) m_categories[i];
				Label label = (Label) m_categoryLabels[i];
				PictureBox icon = (PictureBox) m_categoryIcons[i];

				// The tooltip reads "label:" then the description on a new line, and is set on
				// both the header label and the icon.
				string tooltipText = Language.Translator.Translate(m_translator, category.labelRef);
				tooltipText = tooltipText + ":" + System.Environment.NewLine;
				tooltipText = tooltipText + Language.Translator.Translate(m_translator, category.descriptionRef);
				
				m_tooltip.SetToolTip(label, tooltipText);
				m_tooltip.SetToolTip(icon, tooltipText);
			}

			m_mappingLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_MAPPING_HEADLINE);
			m_groupNameLabel.Text = Language.Translator.Translate(m_translator, Constants.TEXTREF_MAPPING_GROUPLABEL);

			AlignGroups();
		}

		protected override void Dispose ( bool disposing )
		{
			base.Dispose(disposing);
		}

		/// <summary>
		/// Layout function
		/// </summary>
		protected override void OnSizeChanged ( EventArgs e )
		{
			if (!nestingBugWorkaround) 
			{
				base.OnSizeChanged (e);
				return;
			}

			// The base handler is queued with BeginInvoke rather than called directly, so it runs
			// after the current message is handled.
			if (Handle.ToInt32() >0)
			{
				AsyncOnSizeChangedHandler onSizeChanged = new AsyncOnSizeChangedHandler(AsyncOnSizeChanged);
				object[] parameters = new object[1] {(System.EventArgs) e};
				BeginInvoke(onSizeChanged, parameters);
			}
		}

		public delegate void AsyncOnSizeChangedHandler(System.EventArgs e);
		public void AsyncOnSizeChanged (System.EventArgs e)
		{
			base.OnSizeChanged (e);
		}

		#region GUI control
		
		/// <summary>
		/// Designer layout; m_categoryLabel and m_categoryIcon at X 361 are the templates the
		/// constructor copies and offsets.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_upperSepGroupBox = new System.Windows.Forms.GroupBox();
			this.m_mappingLabel = new System.Windows.Forms.Label();
			this.m_categoryLabel = new System.Windows.Forms.Label();
			this.m_categoryIcon = new System.Windows.Forms.PictureBox();
			this.m_groupNameLabel = new System.Windows.Forms.Label();
			this.m_upperFramegroupBox = new System.Windows.Forms.GroupBox();
			this.m_scrollableGroup = new ScrollableGroup();
			((System.ComponentModel.ISupportInitialize)(this.m_categoryIcon)).BeginInit();
			this.SuspendLayout();
			// 
			// m_upperSepGroupBox
			// 
			this.m_upperSepGroupBox.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.m_upperSepGroupBox.Location = new System.Drawing.Point(257, 80);
			this.m_upperSepGroupBox.Name = "m_upperSepGroupBox";
			this.m_upperSepGroupBox.Size = new System.Drawing.Size(2, 46);
			this.m_upperSepGroupBox.TabIndex = 28;
			this.m_upperSepGroupBox.TabStop = false;
			// 
			// m_mappingLabel
			// 
			this.m_mappingLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.m_mappingLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.m_mappingLabel.Location = new System.Drawing.Point(8, 8);
			this.m_mappingLabel.Name = "m_mappingLabel";
			this.m_mappingLabel.Size = new System.Drawing.Size(377, 64);
			this.m_mappingLabel.TabIndex = 31;
			this.m_mappingLabel.Text = "Mapping of status groups to status categories";
			// 
			// m_categoryLabel
			// 
			this.m_categoryLabel.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.m_categoryLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.m_categoryLabel.Location = new System.Drawing.Point(361, 88);
			this.m_categoryLabel.Name = "m_categoryLabel";
			this.m_categoryLabel.Size = new System.Drawing.Size(16, 16);
			this.m_categoryLabel.TabIndex = 30;
			this.m_categoryLabel.Text = "F";
			this.m_categoryLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// m_categoryIcon
			// 
			this.m_categoryIcon.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.m_categoryIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.m_categoryIcon.Location = new System.Drawing.Point(361, 104);
			this.m_categoryIcon.Name = "m_categoryIcon";
			this.m_categoryIcon.Size = new System.Drawing.Size(16, 16);
			this.m_categoryIcon.TabIndex = 29;
			this.m_categoryIcon.TabStop = false;
			// 
			// m_groupNameLabel
			// 
			this.m_groupNameLabel.Location = new System.Drawing.Point(16, 104);
			this.m_groupNameLabel.Name = "m_groupNameLabel";
			this.m_groupNameLabel.Size = new System.Drawing.Size(240, 16);
			this.m_groupNameLabel.TabIndex = 27;
			this.m_groupNameLabel.Text = "Status groups";
			// 
			// m_upperFramegroupBox
			// 
			this.m_upperFramegroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.m_upperFramegroupBox.Location = new System.Drawing.Point(8, 78);
			this.m_upperFramegroupBox.Name = "m_upperFramegroupBox";
			this.m_upperFramegroupBox.Size = new System.Drawing.Size(377, 50);
			this.m_upperFramegroupBox.TabIndex = 32;
			this.m_upperFramegroupBox.TabStop = false;
			// 
			// m_scrollableGroup
			// 
			this.m_scrollableGroup.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.m_scrollableGroup.Location = new System.Drawing.Point(8, 120);
			this.m_scrollableGroup.Name = "m_scrollableGroup";
			this.m_scrollableGroup.NestingBugWorkaround = false;
			this.m_scrollableGroup.Size = new System.Drawing.Size(385, 73);
			this.m_scrollableGroup.TabIndex = 33;
			this.m_scrollableGroup.vScrollQuantity = 10;
			// 
			// NE107MappingControl
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(400, 200);
			this.Controls.Add(this.m_upperSepGroupBox);
			this.Controls.Add(this.m_categoryLabel);
			this.Controls.Add(this.m_categoryIcon);
			this.Controls.Add(this.m_mappingLabel);
			this.Controls.Add(this.m_groupNameLabel);
			this.Controls.Add(this.m_upperFramegroupBox);
			this.Controls.Add(this.m_scrollableGroup);
			this.Name = "NE107MappingControl";
			this.Size = new System.Drawing.Size(401, 201);
			((System.ComponentModel.ISupportInitialize)(this.m_categoryIcon)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion
	}
}
