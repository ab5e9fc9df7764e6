// Stand-in for Microsoft.Office.Interop.Excel: Application, Workbooks.Open, Workbook, Sheets, Worksheet, Range.
// A workbook is a plain text file a person can write by hand: CSV, UTF-8, fields separated by ';' (a ',' is
// taken when the first line has no ';'), fields with ';' or '"' in double quotes ("" for a quote), one
// worksheet per file. Cell values are strings; an empty field is an empty cell (Value2 = Nothing).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Excel
{
    public class Application
    {
        public Application() { Workbooks = new Workbooks(this); }
        public Workbooks Workbooks { get; }
        public void Quit() { foreach (var wb in Workbooks.Cast<Workbook>().ToList()) wb.Close(false); }
    }

    public class Workbooks : IEnumerable
    {
        private readonly Application _app;
        private readonly List<Workbook> _list = new List<Workbook>();
        internal Workbooks(Application app) { _app = app; }
        public int Count => _list.Count;
        public Workbook this[object Index] => _list[Convert.ToInt32(Index) - 1];

        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null,
            object WriteResPassword = null, object IgnoreReadOnlyRecommended = null, object Origin = null, object Delimiter = null,
            object Editable = null, object Notify = null, object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null)
        {
            // Every optional argument, ReadOnly, Password and Delimiter among them, is ignored,
            // unlike in Excel. The separator always comes from the first line, and a file that
            // starts with either byte pair checked next is refused with a COMException instead of
            // being opened.
            var bytes = File.ReadAllBytes(Filename);
            if (bytes.Length > 1 && bytes[0] == 'P' && bytes[1] == 'K' || bytes.Length > 3 && bytes[0] == 0xD0 && bytes[1] == 0xCF)
                throw new COMException("Die Datei ist keine Textarbeitsmappe (CSV mit ';'): " + Filename);
            var wb = new Workbook(this, Filename, Csv.Parse(Encoding.UTF8.GetString(bytes).TrimStart('\uFEFF')));
            _list.Add(wb);
            return wb;
        }

        internal void Remove(Workbook wb) => _list.Remove(wb);
        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }

    public class Workbook
    {
        private readonly Workbooks _owner;
        internal Workbook(Workbooks owner, string path, List<string[]> rows)
        {
            _owner = owner;
            FullName = Path.GetFullPath(path);
            Worksheets = new Sheets(new Worksheet(this, Path.GetFileNameWithoutExtension(path), rows));
        }
        public string FullName { get; }
        public string Name => Path.GetFileName(FullName);
        public Sheets Worksheets { get; }
        /// <summary>
        /// SaveChanges and Filename are ignored and nothing is ever written. The workbook only
        /// leaves Workbooks, whereas Excel saves the file when SaveChanges is true.
        /// </summary>
        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null) => _owner.Remove(this);
    }

    public class Sheets : IEnumerable
    {
        private readonly List<Worksheet> _list;
        internal Sheets(params Worksheet[] sheets) { _list = sheets.ToList(); }
        public int Count => _list.Count;
        /// <summary>
        /// A sheet name must match exactly, and an unknown one throws InvalidOperationException
        /// from First. Excel matches sheet names regardless of case and throws a COMException.
        /// </summary>
        public object this[object Index] => Index is string s ? _list.First(w => w.Name == s) : _list[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    public class Worksheet
    {
        private readonly List<string[]> _rows;
        internal Worksheet(Workbook wb, string name, List<string[]> rows) { Parent = wb; Name = name; _rows = rows; }
        public object Parent { get; }
        public string Name { get; }
        internal int RowCount => _rows.Count;
        internal int ColCount => _rows.Count == 0 ? 0 : _rows.Max(r => r.Length);

        internal string Cell(int row, int col)
        {
            if (row < 1 || row > _rows.Count) return null;
            var r = _rows[row - 1];
            return col >= 1 && col <= r.Length && r[col - 1].Length > 0 ? r[col - 1] : null;
        }

        /// <summary>A1 up to the last row and column that hold data.</summary>
        public Range UsedRange => new Range(this, 1, 1, Math.Max(1, RowCount), Math.Max(1, ColCount));

        /// <summary>A cell or an area by address ("B8", "A1:C4").</summary>
        [System.Runtime.CompilerServices.IndexerName("Range")]
        public Range this[object Cell1, object Cell2 = null]
        {
            get
            {
            // Only A1-style addresses, with or without '$', are understood. A defined name, which
            // Excel resolves, reaches Parse and throws a COMException.
            var a = Convert.ToString(Cell1).Split(':');
            var (r1, c1) = Parse(a[0]);
            var (r2, c2) = Parse(Cell2 != null ? Convert.ToString(Cell2) : a.Length > 1 ? a[1] : a[0]);
            return new Range(this, r1, c1, r2, c2);
            }
        }

        public Range Cells => new Range(this, 1, 1, 1048576, 16384);

        private static (int, int) Parse(string address)
        {
            address = address.Replace("$", "").Trim().ToUpperInvariant();
            int i = 0, col = 0;
            while (i < address.Length && char.IsLetter(address[i])) col = col * 26 + (address[i++] - 'A' + 1);
            if (col == 0 || i == address.Length || !int.TryParse(address.Substring(i), out int row))
                throw new COMException("Ungültiger Bezug: " + address);
            return (row, col);
        }
    }

    public class Range : IEnumerable
    {
        private readonly Worksheet _sheet;
        private readonly int _r1, _c1, _r2, _c2;
        private readonly bool _rows, _cols;

        internal Range(Worksheet sheet, int r1, int c1, int r2, int c2, bool rows = false, bool cols = false)
        {
            _sheet = sheet; _r1 = r1; _c1 = c1; _r2 = r2; _c2 = c2; _rows = rows; _cols = cols;
        }

        public Range Rows => new Range(_sheet, _r1, _c1, _r2, _c2, rows: true);
        public Range Columns => new Range(_sheet, _r1, _c1, _r2, _c2, cols: true);
        /// <summary>Cells of the area; for Rows/Columns the number of rows/columns.</summary>
        public int Count => _rows ? _r2 - _r1 + 1 : _cols ? _c2 - _c1 + 1 : (_r2 - _r1 + 1) * (_c2 - _c1 + 1);

        public Range Cells => new Range(_sheet, _r1, _c1, _r2, _c2);
        /// <summary>Cell (row, column) relative to the area's top left, 1-based.</summary>
        public Range this[object RowIndex, object ColumnIndex = null]
        {
            get
            {
                int r = Convert.ToInt32(RowIndex);
                if (ColumnIndex == null)
                {
                    if (_rows) return new Range(_sheet, _r1 + r - 1, _c1, _r1 + r - 1, _c2);
                    if (_cols) return new Range(_sheet, _r1, _c1 + r - 1, _r2, _c1 + r - 1);
                    int w = _c2 - _c1 + 1;
                    return Cell(_r1 + (r - 1) / w, _c1 + (r - 1) % w);
                }
                return Cell(_r1 + r - 1, _c1 + Convert.ToInt32(ColumnIndex) - 1);
            }
        }

        private Range Cell(int r, int c) => new Range(_sheet, r, c, r, c);

        /// <summary>A single cell's text (Nothing when empty); an area gives a 1-based object(,) array.</summary>
        public object Value2
        {
            get
            {
                if (_r1 == _r2 && _c1 == _c2) return _sheet.Cell(_r1, _c1);
                var arr = Array.CreateInstance(typeof(object), new[] { _r2 - _r1 + 1, _c2 - _c1 + 1 }, new[] { 1, 1 });
                for (int r = _r1; r <= _r2; r++)
                    for (int c = _c1; c <= _c2; c++) arr.SetValue(_sheet.Cell(r, c), r - _r1 + 1, c - _c1 + 1);
                return arr;
            }
        }


        public IEnumerator GetEnumerator()
        {
            for (int i = 1; i <= Count; i++) yield return this[i];
        }
    }

    internal static class Csv
    {
        internal static List<string[]> Parse(string text)
        {
            var rows = new List<string[]>();
            var firstLine = text.Split('\n')[0];
            char sep = firstLine.Contains(';') || !firstLine.Contains(',') ? ';' : ',';
            var fields = new List<string>();
            var cur = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < text.Length; i++)
            {
                char ch = text[i];
                if (quoted)
                {
                    if (ch == '"' && i + 1 < text.Length && text[i + 1] == '"') { cur.Append('"'); i++; }
                    else if (ch == '"') quoted = false;
                    else cur.Append(ch);
                }
                else if (ch == '"') quoted = true;
                else if (ch == sep) { fields.Add(cur.ToString()); cur.Clear(); }
                else if (ch == '\r') { }
                else if (ch == '\n') { fields.Add(cur.ToString()); cur.Clear(); rows.Add(fields.ToArray()); fields.Clear(); }
                else cur.Append(ch);
            }
            if (cur.Length > 0 || fields.Count > 0) { fields.Add(cur.ToString()); rows.Add(fields.ToArray()); }
            while (rows.Count > 0 && rows[rows.Count - 1].All(f => f.Length == 0)) rows.RemoveAt(rows.Count - 1);
            return rows;
        }
    }
}
