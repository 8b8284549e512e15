// Stand-in for IXRIRIO.TurboDataSet: reads the data model XML into tables (System.Data.DataSet does the work).
using System;
using System.Data;

namespace IXRIRIO.TurboDataSet
{
    public class CTurboDataSet
    {
        private readonly DataSet m_set = new DataSet();

        /// <summary>Reads the XML file; backslashes in the path are taken as separators.</summary>
        public void readXml(string a_fileName)
        {
            m_set.ReadXml(a_fileName.Replace('\\', System.IO.Path.DirectorySeparatorChar));
        }

        /// <summary>The table of that name, or null.</summary>
        public CTurboDataTable getTable(string a_name)
        {
            return m_set.Tables.Contains(a_name) ? new CTurboDataTable(m_set.Tables[a_name]) : null;
        }
    }

    public class CTurboDataTable
    {
        private readonly DataTable m_table;

        public CTurboDataTable() : this(new DataTable()) { }
        internal CTurboDataTable(DataTable a_table) { m_table = a_table; }

        public int getRowCount() { return m_table.Rows.Count; }

        /// <summary>The cell as text; a missing column or empty cell gives "".</summary>
        public string getItem(string a_column, int a_row)
        {
            if (!m_table.Columns.Contains(a_column)) return "";
            object v = m_table.Rows[a_row][a_column];
            return v == null || v == DBNull.Value ? "" : v.ToString();
        }
    }
}
