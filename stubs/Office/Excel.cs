// Stand-in for Microsoft Excel's automation object "Excel.Application" (Office and COM are not
// available under Mono). Mono's CreateObject("Excel.Application") makes the class below that
// carries this ProgId. It holds only the members the suite calls through late binding, and does
// the work on real workbooks with ClosedXML. A workbook file holds Open XML (.xlsx) content
// whatever its name says (.xls templates included); a .csv file is read and written as text.
// Making Excel visible writes each open workbook back to the file it was opened from or saved as.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using ClosedXML.Excel;

namespace OfficeStandIn.Excel
{
    [ComVisible(true)]
    [ProgId("Excel.Application")]
    public class ExcelApplication
    {
        private bool _visible;
        internal readonly List<Workbook> OpenBooks = new List<Workbook>();

        public ExcelApplication() { Workbooks = new Workbooks(this); }

        public Workbooks Workbooks { get; private set; }
        public Workbook ActiveWorkbook { get; internal set; }
        public Range Selection { get; internal set; }
        public bool ScreenUpdating { get; set; } = true;

        public Worksheet ActiveSheet
        {
            get { return ActiveWorkbook == null ? null : ActiveWorkbook.ActiveSheet; }
        }

        public Window ActiveWindow
        {
            // Each call gives a new Window object.
            get { return new Window(this); }
        }

        /// <summary>Sheets(name) or Sheets(position, 1-based) of the active workbook.</summary>
        public Worksheet Sheets(object Index)
        {
            return ActiveWorkbook.Sheet(Index);
        }

        /// <summary>Showing Excel writes every open workbook to its file for the user to read.</summary>
        public bool Visible
        {
            get { return _visible; }
            set
            {
                _visible = value;
                // Excel only shows its window when made visible and saves nothing; here each open
                // workbook with a file name is written to that file, while books from Add that
                // were never saved as a file are skipped.
                if (value)
                    foreach (Workbook book in OpenBooks)
                        if (book.FullName != null) book.WriteTo(book.FullName);
            }
        }

        public void Quit()
        {
            // Open workbooks are dropped without being written and without any prompt, whereas
            // Excel asks about unsaved changes.
            OpenBooks.Clear();
            ActiveWorkbook = null;
            Selection = null;
        }
    }

    public class Workbooks
    {
        private readonly ExcelApplication _app;
        internal Workbooks(ExcelApplication app) { _app = app; }

        public Workbook Open(string Filename)
        {
            var book = new Workbook(_app, Workbook.Read(Filename), Filename);
            return Activate(book);
        }

        public Workbook Add()
        {
            var wb = new XLWorkbook();
            wb.AddWorksheet("Sheet1");
            // FullName stays null until SaveAs, whereas Excel gives a new workbook a name such as
            // Book1.
            return Activate(new Workbook(_app, wb, null));
        }

        private Workbook Activate(Workbook book)
        {
            _app.OpenBooks.Add(book);
            _app.ActiveWorkbook = book;
            _app.Selection = null;
            return book;
        }
    }

    public class Workbook
    {
        internal readonly ExcelApplication App;
        internal readonly XLWorkbook Book;
        internal Worksheet ActiveSheet;

        internal Workbook(ExcelApplication app, XLWorkbook book, string fullName)
        {
            App = app;
            Book = book;
            FullName = fullName;
            IXLWorksheet first = book.Worksheets.FirstOrDefault(w => w.TabActive) ?? book.Worksheets.First();
            ActiveSheet = new Worksheet(this, first);
        }

        internal string FullName { get; private set; }

        public void SaveAs(string Filename)
        {
            WriteTo(Filename);
            FullName = Filename;
        }

        internal Worksheet Sheet(object index)
        {
            IXLWorksheet ws;
            if (index is string)
                ws = Book.Worksheet((string)index);
            else
                ws = Book.Worksheet(Convert.ToInt32(index));
            return new Worksheet(this, ws);
        }

        internal static XLWorkbook Read(string path)
        {
            if (IsCsv(path))
            {
                var wb = new XLWorkbook();
                string name = Path.GetFileNameWithoutExtension(path);
                IXLWorksheet ws = wb.AddWorksheet(name.Length > 31 ? name.Substring(0, 31) : name);
                string[] lines = File.ReadAllLines(path);
                for (int r = 0; r < lines.Length; r++)
                {
                    List<string> fields = SplitCsv(lines[r]);
                    for (int c = 0; c < fields.Count; c++)
                        Range.Store(ws.Cell(r + 1, c + 1), fields[c]);
                }
                return wb;
            }
            return new XLWorkbook(new MemoryStream(File.ReadAllBytes(path)));
        }

        /// <summary>Writes the workbook (as .xlsx content, or as text for a .csv name), also over a read-only copy.</summary>
        internal void WriteTo(string path)
        {
            byte[] bytes;
            if (IsCsv(path))
            {
                bytes = Encoding.UTF8.GetBytes(ToCsv(ActiveSheet.Sheet));
            }
            else
            {
                foreach (IXLWorksheet ws in Book.Worksheets) { ws.TabActive = false; ws.TabSelected = false; }
                IXLWorksheet shown = ActiveSheet.Sheet.Visibility == XLWorksheetVisibility.Visible
                    ? ActiveSheet.Sheet
                    : Book.Worksheets.First(w => w.Visibility == XLWorksheetVisibility.Visible);
                shown.SetTabActive();
                shown.TabSelected = true;
                var ms = new MemoryStream();
                Book.SaveAs(ms);
                bytes = ms.ToArray();
            }
            // Excel fails to save over a read-only file; here the read-only flag is cleared for
            // the write and then set again.
            bool readOnly = File.Exists(path) && (File.GetAttributes(path) & FileAttributes.ReadOnly) != 0;
            if (readOnly) File.SetAttributes(path, File.GetAttributes(path) & ~FileAttributes.ReadOnly);
            File.WriteAllBytes(path, bytes);
            if (readOnly) File.SetAttributes(path, File.GetAttributes(path) | FileAttributes.ReadOnly);
        }

        private static bool IsCsv(string path)
        {
            return string.Equals(Path.GetExtension(path), ".csv", StringComparison.OrdinalIgnoreCase);
        }

        private static List<string> SplitCsv(string line)
        {
            var fields = new List<string>();
            var sb = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char ch = line[i];
                if (quoted)
                {
                    if (ch == '"' && i + 1 < line.Length && line[i + 1] == '"') { sb.Append('"'); i++; }
                    else if (ch == '"') quoted = false;
                    else sb.Append(ch);
                }
                else if (ch == '"') quoted = true;
                else if (ch == ',') { fields.Add(sb.ToString()); sb.Clear(); }
                else sb.Append(ch);
            }
            fields.Add(sb.ToString());
            return fields;
        }

        private static string ToCsv(IXLWorksheet ws)
        {
            var sb = new StringBuilder();
            IXLRange used = ws.RangeUsed();
            if (used == null) return string.Empty;
            int lastCol = used.LastColumn().ColumnNumber();
            for (int r = 1; r <= used.LastRow().RowNumber(); r++)
            {
                for (int c = 1; c <= lastCol; c++)
                {
                    if (c > 1) sb.Append(',');
                    string text = ws.Cell(r, c).GetFormattedString();
                    if (text.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0)
                        text = "\"" + text.Replace("\"", "\"\"") + "\"";
                    sb.Append(text);
                }
                sb.Append("\r\n");
            }
            return sb.ToString();
        }
    }

    public class Worksheet
    {
        internal readonly Workbook Book;
        internal readonly IXLWorksheet Sheet;

        internal Worksheet(Workbook book, IXLWorksheet sheet)
        {
            Book = book;
            Sheet = sheet;
        }

        /// <summary>Cells(row, column): reads give the cell's Range, writes set its value.</summary>
        [IndexerName("Cells")]
        public object this[object RowIndex, object ColumnIndex]
        {
            get { return OfficeStandIn.Excel.Range.ForCells(this, Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex), Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex)); }
            set { OfficeStandIn.Excel.Range.Store(Sheet.Cell(Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex)), value); }
        }

        public string Name
        {
            get { return Sheet.Name; }
            set { Sheet.Name = Convert.ToString(value); }
        }

        /// <summary>False or xlSheetHidden (0) hides the sheet, True or xlSheetVisible (-1) shows it.</summary>
        public object Visible
        {
            // Reads give true or false, and a very hidden sheet reads as false, whereas Excel
            // gives -1, 0 or 2.
            get { return Sheet.Visibility == XLWorksheetVisibility.Visible; }
            set
            {
                int v = value is bool ? ((bool)value ? -1 : 0) : Convert.ToInt32(value);
                Sheet.Visibility = v == -1 ? XLWorksheetVisibility.Visible : v == 2 ? XLWorksheetVisibility.VeryHidden : XLWorksheetVisibility.Hidden;
            }
        }

        public void Select()
        {
            Book.ActiveSheet = this;
            // Selection becomes null, whereas in Excel it would be the sheet's selected cells.
            Book.App.Selection = null;
        }

        /// <summary>Rows(5), Rows("2:2") or Rows("5:4").</summary>
        public OfficeStandIn.Excel.Range Rows(object RowIndex)
        {
            int first, last;
            Span(RowIndex, out first, out last);
            return new OfficeStandIn.Excel.Range(this, OfficeStandIn.Excel.Range.Kind.Rows, first, 1, last, XLHelper.MaxColumnNumber);
        }

        /// <summary>Columns(4), Columns("A:A") or Columns("T:U").</summary>
        public OfficeStandIn.Excel.Range Columns(object ColumnIndex)
        {
            int first, last;
            Span(ColumnIndex, out first, out last);
            return new OfficeStandIn.Excel.Range(this, OfficeStandIn.Excel.Range.Kind.Columns, 1, first, XLHelper.MaxRowNumber, last);
        }

        /// <summary>Range("A2") or Range("A2", "C5").</summary>
        public OfficeStandIn.Excel.Range Range(object Cell1, object Cell2 = null)
        {
            // Each argument is converted to text and taken as the address of one cell, whereas
            // Excel also takes a Range object or an area such as "A2:C5".
            IXLCell a = Sheet.Cell(Convert.ToString(Cell1));
            IXLCell b = Cell2 == null || Cell2 is Missing ? a : Sheet.Cell(Convert.ToString(Cell2));
            return OfficeStandIn.Excel.Range.ForCells(this, a.Address.RowNumber, a.Address.ColumnNumber, b.Address.RowNumber, b.Address.ColumnNumber);
        }

        /// <summary>Copies the sheet before (or after) another one; the copy becomes the active sheet.</summary>
        public void Copy(object Before = null, object After = null)
        {
            int position;
            if (Before is Worksheet) position = ((Worksheet)Before).Sheet.Position;
            else if (After is Worksheet) position = ((Worksheet)After).Sheet.Position + 1;
            else position = Book.Book.Worksheets.Count + 1;
            string name = Sheet.Name;
            for (int n = 2; Book.Book.Worksheets.Contains(name); n++)
                name = Sheet.Name + " (" + n + ")";
            IXLWorksheet copy = Sheet.CopyTo(name, position);
            copy.Visibility = XLWorksheetVisibility.Visible;
            new Worksheet(Book, copy).Select();
        }

        private static void Span(object index, out int first, out int last)
        {
            string text = Convert.ToString(index, CultureInfo.InvariantCulture);
            string[] parts = text.Split(':');
            first = ToNumber(parts[0]);
            last = parts.Length > 1 ? ToNumber(parts[1]) : first;
            if (last < first) { int t = first; first = last; last = t; }
        }

        private static int ToNumber(string part)
        {
            int n;
            return int.TryParse(part, out n) ? n : XLHelper.GetColumnNumberFromLetter(part.Trim());
        }
    }

    /// <summary>Cells, whole rows or whole columns of one sheet.</summary>
    public class Range
    {
        internal enum Kind { Cells, Rows, Columns }

        private readonly Worksheet _sheet;
        private readonly Kind _kind;
        private readonly int _r1, _c1, _r2, _c2;

        internal Range(Worksheet sheet, Kind kind, int r1, int c1, int r2, int c2)
        {
            _sheet = sheet; _kind = kind; _r1 = r1; _c1 = c1; _r2 = r2; _c2 = c2;
        }

        internal static Range ForCells(Worksheet sheet, int r1, int c1, int r2, int c2)
        {
            return new Range(sheet, Kind.Cells, r1, c1, r2, c2);
        }

        private IXLRange Cells
        {
            get { return _sheet.Sheet.Range(_r1, _c1, _r2, _c2); }
        }

        /// <summary>The value of the first cell; setting it fills every cell of the range.</summary>
        public object Value
        {
            // Only the first cell is read, whereas Excel gives a two-dimensional array for a range
            // of several cells.
            get { return Load(_sheet.Sheet.Cell(_r1, _c1)); }
            set
            {
                if (_kind == Kind.Cells)
                    foreach (IXLCell cell in Cells.Cells(false)) Store(cell, value);
                else
                    Store(_sheet.Sheet.Cell(_r1, _c1), value);
            }
        }

        public void Select()
        {
            _sheet.Book.App.Selection = this;
        }

        /// <summary>Deletes the rows or columns, or the cells shifting others up (xlUp -4162) or left.</summary>
        public void Delete(object Shift = null)
        {
            if (_kind == Kind.Rows) _sheet.Sheet.Rows(_r1, _r2).Delete();
            else if (_kind == Kind.Columns) _sheet.Sheet.Columns(_c1, _c2).Delete();
            else Cells.Delete(Shift != null && Convert.ToInt32(Shift) == -4162 ? XLShiftDeletedCells.ShiftCellsUp : XLShiftDeletedCells.ShiftCellsLeft);
        }

        /// <summary>Inserts rows or columns before the range, or cells shifting others down (xlDown -4121) or right.</summary>
        public void Insert(object Shift = null)
        {
            if (_kind == Kind.Rows) _sheet.Sheet.Row(_r1).InsertRowsAbove(_r2 - _r1 + 1);
            else if (_kind == Kind.Columns) _sheet.Sheet.Column(_c1).InsertColumnsBefore(_c2 - _c1 + 1);
            else if (Shift == null || Convert.ToInt32(Shift) == -4121) Cells.InsertRowsAbove(_r2 - _r1 + 1);
            else Cells.InsertColumnsBefore(_c2 - _c1 + 1);
        }

        /// <summary>Puts filter buttons on the range's top row over the data below it, or takes the sheet's off again.</summary>
        public void AutoFilter()
        {
            if (_sheet.Sheet.AutoFilter.IsEnabled) { _sheet.Sheet.AutoFilter.Clear(); return; }
            IXLRange used = _sheet.Sheet.RangeUsed();
            int lastRow = used == null ? _r1 : Math.Max(_r1, used.LastRow().RowNumber());
            int c1 = _kind == Kind.Rows ? (used == null ? 1 : used.FirstColumn().ColumnNumber()) : _c1;
            int c2 = _kind == Kind.Rows ? (used == null ? 1 : used.LastColumn().ColumnNumber()) : _c2;
            _sheet.Sheet.Range(_r1, c1, _kind == Kind.Cells && _r2 > _r1 ? _r2 : lastRow, c2).SetAutoFilter();
        }

        public Range Resize(object RowSize, object ColumnSize)
        {
            return ForCells(_sheet, _r1, _c1, _r1 + Convert.ToInt32(RowSize) - 1, _c1 + Convert.ToInt32(ColumnSize) - 1);
        }

        public Range EntireColumn
        {
            get { return new Range(_sheet, Kind.Columns, 1, _c1, XLHelper.MaxRowNumber, _c2); }
        }

        public void AutoFit()
        {
            if (_kind == Kind.Rows) _sheet.Sheet.Rows(_r1, _r2).AdjustToContents();
            else _sheet.Sheet.Columns(_c1, _c2).AdjustToContents();
        }

        public Font Font
        {
            get { return new Font(Style); }
        }

        public Interior Interior
        {
            get { return new Interior(Style); }
        }

        /// <summary>Borders(xlDiagonalDown 5 ... xlInsideHorizontal 12).</summary>
        public Border Borders(object Index)
        {
            return new Border(this, Convert.ToInt32(Index));
        }

        public bool MergeCells
        {
            get { return _sheet.Sheet.Cell(_r1, _c1).IsMerged(); }
            set { if (value) Cells.Merge(); else Cells.Unmerge(); }
        }

        public bool WrapText
        {
            get { return Style.Alignment.WrapText; }
            set { Style.Alignment.WrapText = value; }
        }

        public double ColumnWidth
        {
            get { return _sheet.Sheet.Column(_c1).Width; }
            set { _sheet.Sheet.Columns(_c1, _c2).Width = value; }
        }

        /// <summary>xlCenter -4108, xlLeft -4131, xlRight -4152, xlGeneral 1.</summary>
        public int HorizontalAlignment
        {
            set
            {
                // The property can only be set, and any other constant, such as xlJustify (-4130),
                // gives General alignment.
                Style.Alignment.Horizontal = value == -4108 ? XLAlignmentHorizontalValues.Center
                    : value == -4131 ? XLAlignmentHorizontalValues.Left
                    : value == -4152 ? XLAlignmentHorizontalValues.Right
                    : XLAlignmentHorizontalValues.General;
            }
        }

        private IXLStyle Style
        {
            get
            {
                if (_kind == Kind.Rows) return _sheet.Sheet.Rows(_r1, _r2).Style;
                if (_kind == Kind.Columns) return _sheet.Sheet.Columns(_c1, _c2).Style;
                return Cells.Style;
            }
        }

        internal void SetEdge(int index, XLBorderStyleValues style)
        {
            IXLRange cells = Cells;
            switch (index)
            {
                case 5:
                // Both diagonals set the same diagonal style with no up or down direction chosen,
                // whereas Excel keeps the two apart.
                case 6: cells.Style.Border.DiagonalBorder = style; break;
                case 7: cells.FirstColumn().Style.Border.LeftBorder = style; break;
                case 8: cells.FirstRow().Style.Border.TopBorder = style; break;
                case 9: cells.LastRow().Style.Border.BottomBorder = style; break;
                case 10: cells.LastColumn().Style.Border.RightBorder = style; break;
                case 11: foreach (var col in cells.Columns().Where(c => c.ColumnNumber() < _c2)) col.Style.Border.RightBorder = style; break;
                case 12: foreach (var row in cells.Rows().Where(r => r.RowNumber() < _r2)) row.Style.Border.BottomBorder = style; break;
            }
        }

        /// <summary>Excel's reading of a value: Empty (Nothing), Double, String, Boolean or Date.</summary>
        internal static object Load(IXLCell cell)
        {
            XLCellValue v = cell.Value;
            switch (v.Type)
            {
                case XLDataType.Blank: return null;
                case XLDataType.Boolean: return v.GetBoolean();
                case XLDataType.Number: return v.GetNumber();
                case XLDataType.DateTime: return v.GetDateTime();
                case XLDataType.TimeSpan: return v.GetTimeSpan().TotalDays;
                // Error cells come back as their text, whereas Excel gives an error value.
                default: return v.ToString();
            }
        }

        private static readonly Regex R1C1 = new Regex(@"(^|[^A-Za-z])R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?([^A-Za-z0-9]|$)");

        /// <summary>Excel's writing of a value: "=..." is a formula (A1 or R1C1), numeric text becomes a number.</summary>
        internal static void Store(IXLCell cell, object value)
        {
            if (value == null || value is DBNull) { cell.Value = Blank.Value; return; }
            if (value is string)
            {
                string s = (string)value;
                double d;
                if (s.Length > 1 && s[0] == '=')
                {
                    if (R1C1.IsMatch(s)) cell.FormulaR1C1 = s.Substring(1);
                    else cell.FormulaA1 = s.Substring(1);
                }
                else if (s.Trim().Length > 0 && double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out d) && !double.IsNaN(d) && !double.IsInfinity(d))
                    cell.Value = d;
                else
                    cell.Value = s;
                return;
            }
            if (value is bool) cell.Value = (bool)value;
            else if (value is DateTime) cell.Value = (DateTime)value;
            else if (value is TimeSpan) cell.Value = (TimeSpan)value;
            else if (value is IConvertible && ((IConvertible)value).GetTypeCode() >= TypeCode.SByte && ((IConvertible)value).GetTypeCode() <= TypeCode.Decimal)
                cell.Value = Convert.ToDouble(value, CultureInfo.InvariantCulture);
            else cell.Value = Convert.ToString(value);
        }
    }

    public class Font
    {
        private readonly IXLStyle _style;
        internal Font(IXLStyle style) { _style = style; }

        public bool Bold
        {
            get { return _style.Font.Bold; }
            set { _style.Font.Bold = value; }
        }
    }

    public class Interior
    {
        private readonly IXLStyle _style;
        internal Interior(IXLStyle style) { _style = style; }

        /// <summary>A colour of Excel's 56-colour palette (the file's indexed colours, offset by 7).</summary>
        public int ColorIndex
        {
            set { _style.Fill.BackgroundColor = value > 0 ? XLColor.FromIndex(value + 7) : XLColor.NoColor; }
        }
    }

    /// <summary>One edge of a range: LineStyle xlNone (-4142) or a line, Weight xlHairline 1, xlThin 2, xlMedium -4138, xlThick 4.</summary>
    public class Border
    {
        private readonly Range _range;
        private readonly int _index;
        /// <summary>
        /// Each Borders call makes a new Border, so these getters give the values last set on this
        /// object or the defaults, not what the sheet holds.
        /// </summary>
        private int _lineStyle = 1, _weight = 2;

        internal Border(Range range, int index) { _range = range; _index = index; }

        public int LineStyle
        {
            get { return _lineStyle; }
            set { _lineStyle = value; Apply(); }
        }

        public int Weight
        {
            get { return _weight; }
            set { _weight = value; Apply(); }
        }

        /// <summary>xlColorIndexAutomatic (-4105) keeps the default line colour.</summary>
        public int ColorIndex { get; set; }

        private void Apply()
        {
            XLBorderStyleValues style;
            if (_lineStyle == -4142) style = XLBorderStyleValues.None;
            else if (_lineStyle == -4115) style = XLBorderStyleValues.Dashed;
            else if (_lineStyle == -4118) style = XLBorderStyleValues.Dotted;
            else if (_lineStyle == -4119) style = XLBorderStyleValues.Double;
            else style = _weight == 1 ? XLBorderStyleValues.Hair : _weight == -4138 ? XLBorderStyleValues.Medium : _weight == 4 ? XLBorderStyleValues.Thick : XLBorderStyleValues.Thin;
            _range.SetEdge(_index, style);
        }
    }

    /// <summary>ActiveWindow: only its SelectedSheets (the active sheet) are used.</summary>
    public class Window
    {
        private readonly ExcelApplication _app;
        internal Window(ExcelApplication app) { _app = app; }

        public Worksheet SelectedSheets
        {
            // Only the active sheet itself is returned, whereas Excel gives a Sheets collection.
            get { return _app.ActiveSheet; }
        }
    }
}
