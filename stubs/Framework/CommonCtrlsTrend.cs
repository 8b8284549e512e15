// Stand-in for the framework's drawing-only trend controls (CommonCtrls.CTrendCurve, CommonCtrls.CErrorTrend) that the
// device functions' trend views (part 005) plot into: plain controls that draw the values they are given.
// Written from the callers; only the members they call.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace CommonCtrls
{
    /// <summary>Common part of the two trend controls: records over time, a position cursor, a visible window.</summary>
    public abstract class CTrendBase<T> : Control
    {
        protected readonly List<DateTime> m_times = new List<DateTime>();
        protected readonly List<T> m_values = new List<T>();
        protected int m_cursor = -1;

        protected CTrendBase() { DoubleBuffered = true; BackColor = Color.White; }

        /// <summary>Records charted.</summary>
        public int Count { get { return m_values.Count; } }
        private int m_noOfVisibleValues;
        public int NoOfVisibleValues { get { return m_noOfVisibleValues; } set { m_noOfVisibleValues = value; Invalidate(); } }
        public void Clear() { m_times.Clear(); m_values.Clear(); m_cursor = -1; Invalidate(); }
        public void ResetPositionCursor() { m_cursor = -1; Invalidate(); }
        public void SetPositionCursor(int a_index) { m_cursor = a_index; Invalidate(); }
        public void SetScrollbarToLastValue() { Invalidate(); }

        protected void Add(DateTime a_time, T a_value) { m_times.Add(a_time); m_values.Add(a_value); Invalidate(); }

        /// <summary>First record shown: the last NoOfVisibleValues records (all when -1 or 0).</summary>
        protected int FirstVisible { get { return NoOfVisibleValues > 0 ? Math.Max(0, Count - NoOfVisibleValues) : 0; } }
    }

    /// <summary>Curves of measured values over time.</summary>
    public class CTrendCurve : CTrendBase<double[]>
    {
        public struct TrendInfo
        {
            public string Name;
            public Color Color;
            public string Unit;
        }

        private readonly TrendInfo[] m_info;
        private readonly bool[] m_visible;
        private double m_min, m_max = 1;

        public CTrendCurve(TrendInfo[] a_info)
        {
            m_info = (TrendInfo[])a_info.Clone();
            m_visible = m_info.Select(i => true).ToArray();
            NoOfVisibleValues = -1;
            LegendVisible = true;
        }

        public string UnitText { get; set; }
        public string YAxisText { get; set; }
        private bool m_showDot, m_legendVisible;
        public bool ShowDot { get { return m_showDot; } set { m_showDot = value; Invalidate(); } }
        public bool LegendVisible { get { return m_legendVisible; } set { m_legendVisible = value; Invalidate(); } }

        [IndexerName("SingleTrendVisible")]
        public bool this[int a_index]
        {
            get { return m_visible[a_index]; }
            set { m_visible[a_index] = value; Invalidate(); }
        }

        public void SetTrendNames(string[] a_names)
        {
            for (int i = 0; i < a_names.Length && i < m_info.Length; i++) m_info[i].Name = a_names[i];
            Invalidate();
        }

        public void AddValues(DateTime a_time, double[] a_values) { Add(a_time, (double[])a_values.Clone()); }

        public void AutoScale()
        {
            var all = m_values.SelectMany(v => v).Where(d => !double.IsNaN(d) && !double.IsInfinity(d)).ToList();
            if (all.Count == 0) return;
            m_min = all.Min();
            m_max = all.Max();
            if (m_max - m_min < 1e-9) { m_min -= 1; m_max += 1; }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            var plot = new Rectangle(60, 10, Math.Max(1, Width - 80), Math.Max(1, Height - 50));
            g.DrawRectangle(Pens.Gray, plot);
            string yText = (YAxisText ?? "").Replace("[UNIT]", "[" + UnitText + "]");
            g.DrawString(yText, Font, Brushes.Black, 2, 2);
            g.DrawString(m_max.ToString("G5"), Font, Brushes.Black, 2, plot.Top + 12);
            g.DrawString(m_min.ToString("G5"), Font, Brushes.Black, 2, plot.Bottom - 14);
            int first = FirstVisible, n = Count - first;
            for (int c = 0; c < m_info.Length; c++)
            {
                if (!m_visible[c] || n <= 0) continue;
                var pts = new List<PointF>();
                for (int i = 0; i < n; i++)
                {
                    double v = m_values[first + i].Length > c ? m_values[first + i][c] : double.NaN;
                    if (double.IsNaN(v) || double.IsInfinity(v)) continue;
                    float x = plot.Left + (n == 1 ? 0 : i * plot.Width / (float)(n - 1));
                    float y = plot.Bottom - (float)((v - m_min) / (m_max - m_min) * plot.Height);
                    pts.Add(new PointF(x, Math.Max(plot.Top, Math.Min(plot.Bottom, y))));
                }
                using (var pen = new Pen(m_info[c].Color.IsEmpty ? Color.Black : m_info[c].Color))
                {
                    if (pts.Count > 1) g.DrawLines(pen, pts.ToArray());
                    if (ShowDot) foreach (var p in pts) g.FillEllipse(pen.Brush, p.X - 2, p.Y - 2, 4, 4);
                }
                if (LegendVisible)
                    g.DrawString(m_info[c].Name, Font, new SolidBrush(m_info[c].Color.IsEmpty ? Color.Black : m_info[c].Color), plot.Left + 4, plot.Bottom + 4 + 14 * c);
            }
            if (m_cursor >= first && m_cursor < Count && n > 1)
            {
                float x = plot.Left + (m_cursor - first) * plot.Width / (float)(n - 1);
                g.DrawLine(Pens.Red, x, plot.Top, x, plot.Bottom);
            }
        }
    }

    /// <summary>On/off flags of diagnosis events over time, one row per event.</summary>
    public class CErrorTrend : CTrendBase<bool[]>
    {
        public enum TErrorType
        {
            ERROR_TYPE_NONE = 0,
            ERROR_TYPE_FAILURE,
            ERROR_TYPE_FUNCTION_CHECK,
            ERROR_TYPE_OUT_OF_SPECIFICATION,
            ERROR_TYPE_MAINTENANCE_REQUIRED,
            ERROR_TYPE_INFORMATION
        }

        public struct TDiagnosisInformation
        {
            public string Text;
            public TErrorType ErrorType;
        }

        private readonly TDiagnosisInformation[] m_info;

        public CErrorTrend(TDiagnosisInformation[] a_info)
        {
            m_info = (TDiagnosisInformation[])a_info.Clone();
            NoOfVisibleValues = 30;
        }

        public void SetLabelTexts(string[] a_texts)
        {
            for (int i = 0; i < a_texts.Length && i < m_info.Length; i++) m_info[i].Text = a_texts[i];
            Invalidate();
        }

        public void AddValues(DateTime a_time, bool[] a_flags, bool a_redraw) { Add(a_time, (bool[])a_flags.Clone()); }

        private static Color ColorOf(TErrorType t)
        {
            switch (t)
            {
                case TErrorType.ERROR_TYPE_FAILURE: return Color.Red;
                case TErrorType.ERROR_TYPE_FUNCTION_CHECK: return Color.Orange;
                case TErrorType.ERROR_TYPE_OUT_OF_SPECIFICATION: return Color.Gold;
                case TErrorType.ERROR_TYPE_MAINTENANCE_REQUIRED: return Color.RoyalBlue;
                default: return Color.Gray;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            const int row = 14, labelWidth = 220;
            int first = FirstVisible, n = Count - first;
            float cell = n > 0 ? Math.Max(2f, (Width - labelWidth) / (float)n) : 0;
            for (int r = 0; r < m_info.Length; r++)
            {
                g.DrawString(m_info[r].Text ?? "", Font, Brushes.Black, 2, r * row);
                using (var b = new SolidBrush(ColorOf(m_info[r].ErrorType)))
                    for (int i = 0; i < n; i++)
                        if (m_values[first + i].Length > r && m_values[first + i][r])
                            g.FillRectangle(b, labelWidth + i * cell, r * row + 2, cell, row - 4);
            }
            if (m_cursor >= first && m_cursor < Count)
                g.DrawLine(Pens.Red, labelWidth + (m_cursor - first) * cell, 0, labelWidth + (m_cursor - first) * cell, m_info.Length * row);
        }
    }
}
