// Stand-in for the framework's drawing-only controls (CommonCtrls: the flow pipe, the thermometer, the
// current-output chart) and the one ComponentOne chart name they use (C1.Win.C1Chart.LabelCompassEnum).
// Plain controls that show the values they are given.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
    public enum LabelCompassEnum { Auto = 0, North, South, East, West }
}

namespace CommonCtrls
{
    /// <summary>A pipe with an arrow showing the flow direction and speed (percent) while animated.</summary>
    public class CSimPipe : Control
    {
        public enum eAnimationDirection { RTL = 0, LTR = 1 }
        private eAnimationDirection m_direction;
        private double m_velocity;
        private bool m_running;

        public CSimPipe() { DoubleBuffered = true; }
        public eAnimationDirection AnimationDirection { get { return m_direction; } set { m_direction = value; Invalidate(); } }
        public double AnimationVelocity { get { return m_velocity; } set { m_velocity = value; Invalidate(); } }
        public bool Animated { get { return m_running; } }
        public void StartAnimation() { m_running = true; Invalidate(); }
        public void StopAnimation() { m_running = false; Invalidate(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            int h = Height / 3;
            var pipe = new Rectangle(0, h, Width - 1, h);
            e.Graphics.FillRectangle(Brushes.LightSteelBlue, pipe);
            e.Graphics.DrawRectangle(Pens.SteelBlue, pipe);
            if (!m_running) return;
            string arrow = m_direction == eAnimationDirection.LTR ? "--->" : "<---";
            TextRenderer.DrawText(e.Graphics, arrow + "  " + m_velocity.ToString("0.#") + " %", Font, pipe, Color.Black);
        }
    }

    /// <summary>A thermometer filled to Value (0..100).</summary>
    public class CTempCtrl : Control
    {
        private int m_value;
        private Color m_valueColor = Color.Red;

        public CTempCtrl() { DoubleBuffered = true; }
        public int Value { get { return m_value; } set { m_value = Math.Max(0, Math.Min(100, value)); Invalidate(); } }
        public Color ValueColor { get { return m_valueColor; } set { m_valueColor = value; Invalidate(); } }

        protected override void OnPaint(PaintEventArgs e)
        {
            int w = 16, x = 2 + w / 2, top = 10, len = Height - 2 * w - 16;
            e.Graphics.DrawRectangle(Pens.Gray, x, top, w, len);
            int fill = len * m_value / 100;
            using (var b = new SolidBrush(m_valueColor))
            {
                e.Graphics.FillRectangle(b, x + 1, top + len - fill, w - 1, fill);
                e.Graphics.FillEllipse(b, x - w / 2, top + len - 2, w * 2, w * 2);
            }
        }
    }
}

namespace CommonCtrls.Controls
{
    /// <summary>The current output chart: current over the range, with the actual and the error current as values.</summary>
    public class CCurrentOutputSettings : Control
    {
        private double m_actualCurrent, m_errorCurrent;
        private bool m_actualCurrentVisible, m_errorCurrentVisible, m_errorCurrentActive;

        public CCurrentOutputSettings() { DoubleBuffered = true; }
        public double ActualCurrent { get { return m_actualCurrent; } set { m_actualCurrent = value; Invalidate(); } }
        public double CurrentMin { get; set; }
        public double CurrentMax { get; set; }
        public double ErrorCurrent { get { return m_errorCurrent; } set { m_errorCurrent = value; Invalidate(); } }
        public double RangeMin { get; set; }
        public double RangeMax { get; set; }
        public double ScaleMin { get; set; }
        public double ScaleMax { get; set; }
        public bool ActualCurrentVisible { get { return m_actualCurrentVisible; } set { m_actualCurrentVisible = value; Invalidate(); } }
        public bool ErrorCurrentVisible { get { return m_errorCurrentVisible; } set { m_errorCurrentVisible = value; Invalidate(); } }
        public bool ErrorCurrentActive { get { return m_errorCurrentActive; } set { m_errorCurrentActive = value; Invalidate(); } }
        public bool ScaleLabelsVisible { get; set; }
        public bool TextYAxisHorizontal { get; set; }
        public string ErrorCurrentText { get; set; }
        public string ScaleMinText { get; set; }
        public string ScaleMaxText { get; set; }
        public string TextXAxis { get; set; }
        public string TextYAxis { get; set; }
        public StringAlignment TextXAxisAlignment { get; set; }
        public StringAlignment TextYAxisAlignment { get; set; }
        public Func<double, C1.Win.C1Chart.LabelCompassEnum> ActualCurrentLabelCompassMethod { get; set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            Rectangle plot = new Rectangle(50, 20, Width - 80, Height - 60);
            g.DrawRectangle(Pens.Gray, plot);
            double span = CurrentMax - CurrentMin;
            Func<double, int> y = c => plot.Bottom - (int)(span == 0 ? 0 : (c - CurrentMin) / span * plot.Height);
            g.DrawLine(Pens.Blue, plot.Left, plot.Bottom, plot.Right, plot.Top);
            TextRenderer.DrawText(g, CurrentMin.ToString("0.0#"), Font, new Point(5, plot.Bottom - 8), ForeColor);
            TextRenderer.DrawText(g, CurrentMax.ToString("0.0#"), Font, new Point(5, plot.Top - 8), ForeColor);
            TextRenderer.DrawText(g, TextYAxis ?? "", Font, new Point(5, 2), ForeColor);
            TextRenderer.DrawText(g, TextXAxis ?? "", Font, new Point(plot.Right - 20, plot.Bottom + 5), ForeColor);
            if (ScaleLabelsVisible)
                TextRenderer.DrawText(g, (ScaleMinText ?? "") + " " + ScaleMin + " / " + (ScaleMaxText ?? "") + " " + ScaleMax, Font, new Point(plot.Left, plot.Bottom + 20), ForeColor);
            if (ActualCurrentVisible)
            {
                g.DrawLine(Pens.Green, plot.Left, y(ActualCurrent), plot.Right, y(ActualCurrent));
                TextRenderer.DrawText(g, ActualCurrent.ToString("0.0#") + " mA", Font, new Point(plot.Left + 5, y(ActualCurrent) + 2), Color.Green);
            }
            if (ErrorCurrentVisible)
            {
                g.DrawLine(ErrorCurrentActive ? Pens.Red : Pens.Orange, plot.Left, y(ErrorCurrent), plot.Right, y(ErrorCurrent));
                TextRenderer.DrawText(g, (ErrorCurrentText ?? "") + " " + ErrorCurrent.ToString("0.0#") + " mA", Font, new Point(plot.Left + 5, y(ErrorCurrent) - 16), Color.Red);
            }
        }
    }
}
