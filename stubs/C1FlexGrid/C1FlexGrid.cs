// Stand-in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid), built on WinForms' DataGridView: the members that 021's
// CMaintenanceWnd calls. SaveExcel/LoadExcel write and read no Excel workbook but a UTF-8 text file of named sheets:
// a line "[sheet name]" starts a sheet, each following line is one row with its cells separated by tabs (backslash,
// tab, CR, LF and '[' in a cell are written as \\, \t, \r, \n, \[).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    [Flags]
    public enum FileFlags
    {
        None = 0,
        IncludeFixedCells = 1
    }

    /// <summary>
    /// A grid whose row 0 is the fixed header row (the column captions) and whose rows 1 to Rows.Count - 1 hold the
    /// data.
    /// </summary>
    public class C1FlexGrid : DataGridView
    {
        private string columnInfo;
        private bool extendLastCol;

        public C1FlexGrid()
        {
            AllowUserToAddRows = false;
            RowHeadersVisible = false;
            Rows = new RowCollection(this);
        }

        public new RowCollection Rows { get; }

        public bool AllowEditing
        {
            get { return !ReadOnly; }
            set { ReadOnly = !value; }
        }

        /// <summary>The last column fills the width that the others leave.</summary>
        public bool ExtendLastCol
        {
            get { return extendLastCol; }
            set
            {
                extendLastCol = value;
                ApplyExtendLastCol();
            }
        }

        /// <summary>
        /// "count,…,defaultWidth,Columns:0{Width:w;Name:"n";Caption:"c";}&lt;TAB&gt;1{…}…": the number of columns, the
        /// default width as the sixth number, and per column its name, caption and width.
        /// </summary>
        public string ColumnInfo
        {
            get { return columnInfo; }
            set
            {
                columnInfo = value;
                int columnsAt = value.IndexOf("Columns:", StringComparison.Ordinal);
                string[] numbers = (columnsAt < 0 ? value : value.Substring(0, columnsAt)).Split(',');
                ColumnCount = int.Parse(numbers[0]);
                int defaultWidth;
                if (numbers.Length > 5 && int.TryParse(numbers[5], out defaultWidth) && defaultWidth > 0)
                {
                    foreach (DataGridViewColumn column in Columns)
                        column.Width = defaultWidth;
                }
                if (columnsAt >= 0)
                {
                    foreach (Match entry in Regex.Matches(value.Substring(columnsAt + 8), @"(\d+)\{([^\t]*)\}"))
                    {
                        DataGridViewColumn column = Columns[int.Parse(entry.Groups[1].Value)];
                        foreach (Match setting in Regex.Matches(entry.Groups[2].Value, "(\\w+):(?:\"([^\"]*)\"|([^;\"]*));"))
                        {
                            string text = setting.Groups[2].Success ? setting.Groups[2].Value : setting.Groups[3].Value;
                            switch (setting.Groups[1].Value)
                            {
                                case "Width":
                                    column.Width = int.Parse(text);
                                    break;
                                case "Name":
                                    column.Name = text;
                                    break;
                                case "Caption":
                                    column.HeaderText = text;
                                    break;
                            }
                        }
                    }
                }
                ApplyExtendLastCol();
            }
        }

        /// <summary>Adds a data row holding the items, one per column.</summary>
        public void AddItem(object[] items)
        {
            base.Rows.Add(items);
        }

        public void AutoSizeRows()
        {
            AutoResizeRows();
        }

        public void AutoSizeCols()
        {
            foreach (DataGridViewColumn column in Columns)
            {
                if (column.AutoSizeMode != DataGridViewAutoSizeColumnMode.Fill)
                    AutoResizeColumn(column.Index);
            }
        }

        /// <summary>Writes the grid as the named sheet of the file, keeping the file's other sheets.</summary>
        public void SaveExcel(string fileName, string sheetName, FileFlags flags)
        {
            var lines = new List<string>();
            if ((flags & FileFlags.IncludeFixedCells) != 0)
                lines.Add(string.Join("\t", Columns.Cast<DataGridViewColumn>().Select(c => Escape(c.HeaderText))));
            foreach (DataGridViewRow row in base.Rows)
                lines.Add(string.Join("\t", row.Cells.Cast<DataGridViewCell>().Select(c => Escape(Convert.ToString(c.Value)))));

            List<KeyValuePair<string, List<string>>> sheets = ReadSheets(fileName);
            sheets.RemoveAll(s => s.Key == sheetName);
            sheets.Add(new KeyValuePair<string, List<string>>(sheetName, lines));
            File.WriteAllLines(fileName, sheets.SelectMany(s => new[] { "[" + s.Key + "]" }.Concat(s.Value)), Encoding.UTF8);
        }

        /// <summary>Fills the grid from the named sheet of the file.</summary>
        public void LoadExcel(string fileName, string sheetName, FileFlags flags)
        {
            List<string> lines = ReadSheets(fileName).FirstOrDefault(s => s.Key == sheetName).Value;
            if (lines == null)
                throw new ArgumentException("The file holds no sheet \"" + sheetName + "\".", nameof(sheetName));
            base.Rows.Clear();
            bool header = (flags & FileFlags.IncludeFixedCells) != 0;
            foreach (string line in lines)
            {
                string[] cells = line.Split('\t').Select(Unescape).ToArray();
                if (cells.Length > ColumnCount)
                {
                    ColumnCount = cells.Length;
                    ApplyExtendLastCol();
                }
                if (header)
                {
                    for (int i = 0; i < cells.Length; i++)
                        Columns[i].HeaderText = cells[i];
                    header = false;
                }
                else
                {
                    AddItem(cells);
                }
            }
        }

        private void ApplyExtendLastCol()
        {
            foreach (DataGridViewColumn column in Columns)
            {
                column.AutoSizeMode = extendLastCol && column.Index == ColumnCount - 1
                    ? DataGridViewAutoSizeColumnMode.Fill : DataGridViewAutoSizeColumnMode.NotSet;
            }
        }

        private static List<KeyValuePair<string, List<string>>> ReadSheets(string fileName)
        {
            var sheets = new List<KeyValuePair<string, List<string>>>();
            if (!File.Exists(fileName))
                return sheets;
            foreach (string line in File.ReadAllLines(fileName, Encoding.UTF8))
            {
                if (line.StartsWith("[") && line.EndsWith("]"))
                    sheets.Add(new KeyValuePair<string, List<string>>(line.Substring(1, line.Length - 2), new List<string>()));
                else if (sheets.Count > 0)
                    sheets[sheets.Count - 1].Value.Add(line);
            }
            return sheets;
        }

        private static string Escape(string text)
        {
            return text.Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\r", "\\r").Replace("\n", "\\n").Replace("[", "\\[");
        }

        private static string Unescape(string text)
        {
            var result = new StringBuilder();
            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] == '\\' && i + 1 < text.Length)
                {
                    i++;
                    result.Append(text[i] == 't' ? '\t' : text[i] == 'r' ? '\r' : text[i] == 'n' ? '\n' : text[i]);
                }
                else
                {
                    result.Append(text[i]);
                }
            }
            return result.ToString();
        }
    }

    /// <summary>The grid's rows, counted with the fixed header row 0.</summary>
    public class RowCollection
    {
        private readonly C1FlexGrid grid;

        internal RowCollection(C1FlexGrid grid)
        {
            this.grid = grid;
        }

        private DataGridViewRowCollection DataRows
        {
            get { return ((DataGridView)grid).Rows; }
        }

        public int Count
        {
            get { return DataRows.Count + 1; }
            set
            {
                while (DataRows.Count > value - 1)
                    DataRows.RemoveAt(DataRows.Count - 1);
                if (DataRows.Count < value - 1)
                    DataRows.Add(value - 1 - DataRows.Count);
            }
        }

        /// <summary>The height of new rows, at least what the grid's font needs to show its text.</summary>
        public int DefaultSize
        {
            get { return grid.RowTemplate.Height; }
            set { grid.RowTemplate.Height = Math.Max(value, grid.Font.Height + 5); }
        }

        public void RemoveRange(int index, int count)
        {
            for (int i = 0; i < count; i++)
                DataRows.RemoveAt(index - 1);
        }
    }
}
