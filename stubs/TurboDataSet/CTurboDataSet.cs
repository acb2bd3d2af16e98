// Stand-in for the vendor TurboDataSet library (IXRIRIO.TurboDataSet): only the members that the project's code uses.
using System;
using System.Data;

namespace IXRIRIO.TurboDataSet
{
    /// <summary>The tables of an XML data file.</summary>
    public class CTurboDataSet
    {
        private readonly DataSet m_DataSet = new DataSet();

        public void readXml(string aFileName)
        {
            m_DataSet.ReadXml(aFileName);
        }

        /// <summary>The table of that name, or null.</summary>
        public CTurboDataTable getTable(string aName)
        {
            DataTable lTable = m_DataSet.Tables[aName];
            return lTable == null ? null : new CTurboDataTable(lTable);
        }
    }

    /// <summary>A table whose cells are read as strings; an empty cell reads as "".</summary>
    public class CTurboDataTable
    {
        private readonly DataTable m_Table;

        public CTurboDataTable(DataTable aTable)
        {
            m_Table = aTable;
        }

        public int rowCount
        {
            get { return m_Table.Rows.Count; }
        }

        public int getRowCount()
        {
            return m_Table.Rows.Count;
        }

        public bool containsColumn(string aColumn)
        {
            return m_Table.Columns.Contains(aColumn);
        }

        /// <summary>The index of the column, or -1.</summary>
        public int indexOfColumn(string aColumn)
        {
            return m_Table.Columns.IndexOf(aColumn);
        }

        public string getItem(int aColumn, int aRow)
        {
            return Convert.ToString(m_Table.Rows[aRow][aColumn]);
        }

        public string getItem(string aColumn, int aRow)
        {
            return Convert.ToString(m_Table.Rows[aRow][aColumn]);
        }

        public string[] getRow(int aRow)
        {
            return Array.ConvertAll(m_Table.Rows[aRow].ItemArray, Convert.ToString);
        }

        /// <summary>The index of the first row whose cell in the column equals the value, or -1.</summary>
        public int findRowIndex(int aColumn, string aValue)
        {
            for (int i = 0; i < m_Table.Rows.Count; i++)
            {
                if (getItem(aColumn, i) == aValue)
                    return i;
            }
            return -1;
        }

        /// <summary>The first row whose cell in the column equals the value, or null.</summary>
        public string[] findRow(string aColumn, string aValue)
        {
            int lColumn = indexOfColumn(aColumn);
            int lRow = lColumn < 0 ? -1 : findRowIndex(lColumn, aValue);
            return lRow < 0 ? null : getRow(lRow);
        }
    }
}
