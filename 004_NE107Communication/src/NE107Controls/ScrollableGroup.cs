/*
 * Wraps a group box around a clipping panel and a vertical scroll bar, and puts an inner panel
 * inside the clipping panel to hold the content. SetVScrollBarBounds takes the union of the inner
 * panel's children to get the content extent. It then sets the scroll range and sizes the inner
 * panel to that extent. It runs on resize and through the group box's custom size callback.
 * Scrolling by the bar or the mouse wheel moves the inner panel up by the scroll value, so the
 * clipping panel shows one window of it.
 */
namespace NE107Controls
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;


	public class ScrollableGroup : System.Windows.Forms.UserControl
	{
		public bool NestingBugWorkaround
		{
			// Reads false while the group box does not exist, and the setter then drops the value.
			get	{ return m_groupBox == null ? false : m_groupBox.NestingBugWorkaround ; }
			set { if ( m_groupBox != null ) m_groupBox.NestingBugWorkaround = value ; }
		}

		/// <summary>
		/// Step copied into the bar's SmallChange each time SetVScrollBarBounds runs; the
		/// constructor sets it to 10.
		/// </summary>
		int m_vScrollQuantity;

		public int vScrollQuantity
		{
			get { return m_vScrollQuantity; }
			set { m_vScrollQuantity = value; }
		}

		public override string Text
		{
			get { return m_groupBox.Text; }
			set { m_groupBox.Text = value; }
		}

		public Panel scrollableControl
		{
			get { return m_innerPanel ; }
		}

		NestingGroupBox m_groupBox;
		Panel m_panel;
		Panel m_innerPanel;

		public VScrollBar vScrollBar
		{
			get { return m_vScrollBar; }
		}
		VScrollBar m_vScrollBar;

		public int vScrollBarWidth
		{
			get { return m_groupBox.Right - 2 - m_innerPanel.Right ; }
		}


		public ScrollableGroup()
		{
			InitializeComponent();

			// The inner panel copies the outer panel's location, size and anchor, then is added
			// inside it so the outer panel clips it.
			m_innerPanel = new Panel();
			m_innerPanel.Location = m_panel.Location;
			m_innerPanel.Size	  = m_panel.Size;
			m_innerPanel.Anchor   = m_panel.Anchor;

			m_panel.Controls.Add( m_innerPanel );

			this.SizeChanged      += new EventHandler( ScrollableGroup_SizeChanged );
			m_vScrollBar.Scroll	  += new ScrollEventHandler( ScrollableGroup_Scroll );

			this.m_vScrollBar.MouseWheel += new MouseEventHandler( ScrollableGroup_MouseWheel );
			this.m_panel.MouseWheel      += new MouseEventHandler( ScrollableGroup_MouseWheel );
			m_innerPanel.MouseWheel      += new MouseEventHandler( ScrollableGroup_MouseWheel );

			m_vScrollQuantity    = 10;
			m_vScrollBar.SmallChange = 1;

			// Lets the group box trigger a bounds recalculation from its own size handling.
			m_groupBox.CustomSizeChangedEvent = new MethodInvoker( SetVScrollBarBounds );
		}


		public void SetVScrollBarBounds()
		{
			Rectangle innerBounds;

			// Content extent is the union of all child bounds in inner-panel coordinates; with no
			// children, the outer panel's own bounds stand in.
			if ( m_innerPanel.Controls.Count > 0 )
			{
				innerBounds = m_innerPanel.Controls[ 0 ].Bounds;

				foreach ( Control ctrl in m_innerPanel.Controls )
				{
					innerBounds = Rectangle.Union( innerBounds, ctrl.Bounds );
				}
			}
			else
			{
				innerBounds = m_panel.Bounds;
			}

			// Scroll distance needed: content bottom 500 with panel height 192 gives 308; zero or
			// less disables the bar.
			int maxvalue	  = innerBounds.Bottom - m_panel.Height;

			if ( maxvalue > 0 )
			{
				m_vScrollBar.Enabled		 = true;
				m_vScrollBar.Minimum	 	 = 0;
				m_vScrollBar.Maximum	 	 = maxvalue;
			}
			else
			{
				m_vScrollBar.Enabled		 = false;
				m_vScrollBar.Minimum	 	 = 0;
				m_vScrollBar.Maximum	 	 = 0;
			}

			m_vScrollBar.LargeChange = m_panel.Height;

			int largeChange = m_vScrollBar.LargeChange;

			if ( largeChange < 1 )
				largeChange = 1;

			// The bar's highest reachable value is Maximum minus LargeChange plus one, so this
			// lifts Maximum to 308 + 191 = 499, making 308 reachable.
			m_vScrollBar.Maximum += largeChange - 1 ;
			m_vScrollBar.LargeChange = largeChange;
			m_vScrollBar.SmallChange = m_vScrollQuantity;

			// The inner panel is never smaller than the visible panel, and its top is realigned to
			// the current bar value.
			m_innerPanel.Width		 = innerBounds.Right	< m_panel.Width  ? m_panel.Width : innerBounds.Right;
			m_innerPanel.Height		 = innerBounds.Bottom	< m_panel.Height ? m_panel.Height : innerBounds.Bottom;
			m_innerPanel.Top		 = -m_vScrollBar.Value;
		}


		private void ScrollableGroup_MouseWheel( object a_sender, MouseEventArgs a_args )
		{
			m_vScrollBar.Focus();

			// Wheel up gives a positive Delta and lowers the value; the result is clamped between
			// Minimum and Maximum minus LargeChange, floored at zero.
			int newValue = m_vScrollBar.Value - a_args.Delta;
			int largest	 = m_vScrollBar.Maximum - m_vScrollBar.LargeChange;

			if ( largest < 0 )
				largest = 0;

			if ( largest < newValue )
				newValue = largest;
			if ( m_vScrollBar.Minimum > newValue )
				newValue = m_vScrollBar.Minimum;

			m_vScrollBar.Value = newValue;

			m_innerPanel.Top	 = -newValue;
		}

		private void ScrollableGroup_Scroll( object a_sender, ScrollEventArgs a_args )
		{
			// Keeps the content in step with drags and clicks on the bar itself.
			m_innerPanel.Top	 = -a_args.NewValue;
		}


		private void ScrollableGroup_SizeChanged( object a_sender, EventArgs a_args)
		{
			SetVScrollBarBounds();
		}



		protected override void Dispose( bool disposing )
		{
			if ( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_groupBox = new NestingGroupBox();
			this.m_panel = new System.Windows.Forms.Panel();
			this.m_vScrollBar = new System.Windows.Forms.VScrollBar();
			this.m_groupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_groupBox
			// 
			this.m_groupBox.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.m_groupBox.Controls.Add(this.m_vScrollBar);
			this.m_groupBox.Controls.Add(this.m_panel);
			this.m_groupBox.Location = new System.Drawing.Point(0, 0);
			this.m_groupBox.Name = "m_groupBox";
			this.m_groupBox.Size = new System.Drawing.Size(360, 216);
			this.m_groupBox.TabIndex = 0;
			this.m_groupBox.TabStop = false;
			// 
			// m_panel
			// 
			this.m_panel.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.m_panel.Location = new System.Drawing.Point(3, 16);
			this.m_panel.Name = "m_panel";
			this.m_panel.Size = new System.Drawing.Size(325, 192);
			this.m_panel.TabIndex = 0;
			// 
			// m_vScrollBar
			// 
			this.m_vScrollBar.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.m_vScrollBar.Location = new System.Drawing.Point(336, 16);
			this.m_vScrollBar.Name = "m_vScrollBar";
			this.m_vScrollBar.Size = new System.Drawing.Size(17, 192);
			this.m_vScrollBar.TabIndex = 1;
			// 
			// ScrollableGroup
			// 
			this.Controls.Add(this.m_groupBox);
			this.Name = "ScrollableGroup";
			this.Size = new System.Drawing.Size(368, 224);
			this.m_groupBox.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion

		private System.ComponentModel.Container components = null;
	}
}
