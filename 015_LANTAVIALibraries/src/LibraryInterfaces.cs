using System.Data;

namespace LANTAVIA.Libraries.EventLog
{
    /// <summary>
    /// The event log that an application environment hands to its functions.
    /// </summary>
    public interface IEventLog
    {
    }
}

namespace LANTAVIA.Libraries.VirtDatabase
{
    /// <summary>
    /// A read-only table of the virtual database, read by row and column index.
    /// </summary>
    public class CDatabaseTable
    {
        private readonly DataTable m_Table;

        public CDatabaseTable(DataTable aTable)
        {
            m_Table = aTable;
        }

        public int RowCount
        {
            get { return m_Table.Rows.Count; }
        }

        public int ColCount
        {
            get { return m_Table.Columns.Count; }
        }

        public string GetColName(int anCol)
        {
            return m_Table.Columns[anCol].ColumnName;
        }

        public string GetItemString(int anRow, int anCol)
        {
            return m_Table.Rows[anRow][anCol].ToString();
        }
    }
}
