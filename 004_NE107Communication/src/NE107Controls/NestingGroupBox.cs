namespace NE107Controls
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// A group box that, nested in other scrolled controls, handles its size change after the current layout
	/// pass (NestingBugWorkaround) and then calls CustomSizeChangedEvent.
	/// </summary>
	public class NestingGroupBox : GroupBox
	{
		private MethodInvoker m_customSizeChanged;

		public bool NestingBugWorkaround { get; set; }

		public MethodInvoker CustomSizeChangedEvent
		{
			set { m_customSizeChanged = value; }
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			if (NestingBugWorkaround && IsHandleCreated)
				BeginInvoke(new MethodInvoker(delegate { SizeChangedNow(e); }));
			else
				SizeChangedNow(e);
		}

		private void SizeChangedNow(EventArgs e)
		{
			base.OnSizeChanged(e);
			if (m_customSizeChanged != null)
				m_customSizeChanged();
		}
	}
}
