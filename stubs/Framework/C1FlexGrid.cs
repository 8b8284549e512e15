// Stand-in for the ComponentOne grid C1.Win.C1FlexGrid (commercial, drawing only): a plain grid that shows its cells
// (row 0 is the caption row) and the check boxes of Boolean columns; a click on such a check box toggles it when
// editing is allowed and raises AfterEdit. ColumnInfo gives the column count (its first number); StyleInfo is kept only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public enum AllowResizingEnum { None, Columns, Rows, Both }
    public enum FocusRectEnum { None, Light, Solid, Heavy, Inset, Raised }
    public enum CheckEnum { None, Checked, Unchecked }

    public class CellStyle
    {
        public Color BackColor { get; set; }
    }

    public class CellStyleCollection
    {
        private readonly CellStyle m_normal = new CellStyle { BackColor = SystemColors.Window };
        public CellStyle Normal { get { return m_normal; } }
    }

    public class Row
    {
        private readonly C1FlexGrid m_grid;
        internal readonly Dictionary<int, object> Cells = new Dictionary<int, object>();
        internal int Height = -1;
        internal Row(C1FlexGrid a_grid) { m_grid = a_grid; }
        public object UserData { get; set; }
        public int Index { get { return m_grid.Rows.IndexOf(this); } }
        public int HeightDisplay { get { return Height < 0 ? m_grid.Rows.DefaultSize : Height; } }
    }

    public class Column
    {
        public Type DataType { get; set; }
        public int Width { get; set; }
    }

    public class RowCollection : IEnumerable
    {
        private readonly C1FlexGrid m_grid;
        private readonly List<Row> m_rows = new List<Row>();
        internal RowCollection(C1FlexGrid a_grid) { m_grid = a_grid; DefaultSize = 17; }
        public int DefaultSize { get; set; }
        public Row this[int a_index] { get { return m_rows[a_index]; } }
        internal int IndexOf(Row a_row) { return m_rows.IndexOf(a_row); }
        public IEnumerator GetEnumerator() { return m_rows.GetEnumerator(); }
        public int Count
        {
            get { return m_rows.Count; }
            set
            {
                while (m_rows.Count > value) m_rows.RemoveAt(m_rows.Count - 1);
                while (m_rows.Count < value) m_rows.Add(new Row(m_grid));
                m_grid.Invalidate();
            }
        }
    }

    public class ColumnCollection
    {
        private readonly List<Column> m_cols = new List<Column>();
        public Column this[int a_index] { get { return m_cols[a_index]; } }
        public int Count
        {
            get { return m_cols.Count; }
            set
            {
                while (m_cols.Count > value) m_cols.RemoveAt(m_cols.Count - 1);
                while (m_cols.Count < value) m_cols.Add(new Column { DataType = typeof(string), Width = 100 });
            }
        }
    }

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int a_row, int a_col) { Row = a_row; Col = a_col; }
        public int Row { get; private set; }
        public int Col { get; private set; }
    }

    public delegate void RowColEventHandler(object sender, RowColEventArgs e);

    public class C1FlexGrid : Control, ISupportInitialize
    {
        private readonly RowCollection m_rows;
        private readonly ColumnCollection m_cols = new ColumnCollection();
        private readonly CellStyleCollection m_styles = new CellStyleCollection();
        private string m_columnInfo = "";

        public event RowColEventHandler AfterEdit;

        public C1FlexGrid()
        {
            m_rows = new RowCollection(this);
            m_cols.Count = 3;
            AllowEditing = true;
            Row = -1;
            DoubleBuffered = true;
        }

        public RowCollection Rows { get { return m_rows; } }
        public ColumnCollection Cols { get { return m_cols; } }
        public CellStyleCollection Styles { get { return m_styles; } }
        public AllowResizingEnum AllowResizing { get; set; }
        public bool AutoResize { get; set; }
        public FocusRectEnum FocusRect { get; set; }
        public ScrollBars ScrollBars { get; set; }
        public bool AllowEditing { get; set; }
        public string StyleInfo { get; set; }
        /// <summary>The selected row, -1 for none.</summary>
        public int Row { get; set; }

        public string ColumnInfo
        {
            get { return m_columnInfo; }
            set
            {
                m_columnInfo = value ?? "";
                int n;
                if (int.TryParse(m_columnInfo.Split(',')[0], out n)) m_cols.Count = n;
            }
        }

        public object this[int a_row, int a_col]
        {
            get { object v; return m_rows[a_row].Cells.TryGetValue(a_col, out v) ? v : null; }
            set { m_rows[a_row].Cells[a_col] = value; Invalidate(); }
        }

        public void SetCellCheck(int a_row, int a_col, CheckEnum a_check) { this[a_row, a_col] = a_check == CheckEnum.Checked; }

        public CheckEnum GetCellCheck(int a_row, int a_col)
        {
            object v = this[a_row, a_col];
            return v is bool ? ((bool)v ? CheckEnum.Checked : CheckEnum.Unchecked) : CheckEnum.None;
        }

        /// <summary>Fits each row's height to its wrapped texts.</summary>
        public void AutoSizeRows()
        {
            foreach (Row r in m_rows)
            {
                int h = m_rows.DefaultSize;
                foreach (var cell in r.Cells)
                    if (cell.Key < m_cols.Count && cell.Value is string)
                        h = Math.Max(h, TextRenderer.MeasureText((string)cell.Value, Font, new Size(Math.Max(m_cols[cell.Key].Width, 1), 0), TextFormatFlags.WordBreak).Height + 2);
                r.Height = h;
            }
            Invalidate();
        }

        public void BeginInit() { }
        public void EndInit() { }

        private Rectangle CellBounds(int a_row, int a_col)
        {
            int x = 0, y = 0;
            for (int c = 0; c < a_col; c++) x += m_cols[c].Width;
            for (int r = 0; r < a_row; r++) y += m_rows[r].HeightDisplay;
            return new Rectangle(x, y, m_cols[a_col].Width, m_rows[a_row].HeightDisplay);
        }

        private bool IsCheckColumn(int a_col) { return m_cols[a_col].DataType == typeof(bool); }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(m_styles.Normal.BackColor);
            for (int r = 0; r < m_rows.Count; r++)
                for (int c = 0; c < m_cols.Count; c++)
                {
                    Rectangle b = CellBounds(r, c);
                    if (r == 0) e.Graphics.FillRectangle(SystemBrushes.Control, b);
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, b);
                    object v = this[r, c];
                    if (r > 0 && IsCheckColumn(c) && v is bool)
                        CheckBoxRenderer.DrawCheckBox(e.Graphics, new Point(b.X + (b.Width - 13) / 2, b.Y + (b.Height - 13) / 2), (bool)v ? System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal : System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal);
                    else if (v != null)
                        TextRenderer.DrawText(e.Graphics, v.ToString(), Font, b, ForeColor, TextFormatFlags.WordBreak | TextFormatFlags.Left);
                }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            for (int r = 1; r < m_rows.Count; r++)
                for (int c = 0; c < m_cols.Count; c++)
                    if (CellBounds(r, c).Contains(e.Location))
                    {
                        Row = r;
                        if (AllowEditing && IsCheckColumn(c)) ToggleCheck(r, c);
                        return;
                    }
        }

        /// <summary>What a click on a check box cell does: toggles it and raises AfterEdit.</summary>
        public void ToggleCheck(int a_row, int a_col)
        {
            SetCellCheck(a_row, a_col, GetCellCheck(a_row, a_col) == CheckEnum.Checked ? CheckEnum.Unchecked : CheckEnum.Checked);
            var h = AfterEdit;
            if (h != null) h(this, new RowColEventArgs(a_row, a_col));
        }
    }
}
