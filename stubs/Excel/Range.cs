// Stand-in for Excel, the spreadsheet program that the VB add-in drives late-bound: a worksheet, its cell
// ranges and their formatting. Only the members the add-in calls; cells and styles are kept in the real
// .xlsx package (EPPlus).
using System;
using System.Drawing;
using System.Linq;
using System.Text;
using OfficeOpenXml;
using OfficeOpenXml.Style;

namespace ExcelStandIn
{
    public class Worksheet
    {
        readonly Workbook book;
        internal readonly ExcelWorksheet Sheet;

        internal Worksheet(Workbook book, ExcelWorksheet sheet)
        {
            this.book = book;
            Sheet = sheet;
        }

        internal Application Application => book.Application;

        public string Name
        {
            get => Sheet.Name;
            set => Sheet.Name = value;
        }

        public void Delete()
        {
            var sheets = book.Package.Workbook.Worksheets;
            sheets.Delete(Sheet);
            if (book.Active == Sheet) book.Active = sheets.First();
        }

        // Every cell of the sheet, or the one cell at a row and column (both 1-based).
        public Range Cells() => new Range(this, Sheet.Cells[1, 1, ExcelPackage.MaxRows, ExcelPackage.MaxColumns]);
        public Range Cells(object RowIndex, object ColumnIndex) =>
            new Range(this, Sheet.Cells[Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex)]);

        // Whole rows or columns given as "1:1" or "A:A", or every column.
        public Range Rows(object address) => new Range(this, Sheet.Cells[(string)address]);
        public Range Columns() => Cells();
        public Range Columns(object address) => new Range(this, Sheet.Cells[(string)address]);

        // The block between two cells.
        public Range Range(Range Cell1, Range Cell2)
        {
            ExcelAddressBase a = Cell1.Cells, b = Cell2.Cells;
            return new Range(this, Sheet.Cells[Math.Min(a.Start.Row, b.Start.Row), Math.Min(a.Start.Column, b.Start.Column),
                Math.Max(a.End.Row, b.End.Row), Math.Max(a.End.Column, b.End.Column)]);
        }
    }

    public class Range
    {
        readonly Worksheet sheet;
        internal readonly ExcelRange Cells;

        internal Range(Worksheet sheet, ExcelRange cells)
        {
            this.sheet = sheet;
            Cells = cells;
        }

        // One cell gives its value (numbers as Double, empty as Nothing); several give a 1-based array.
        public object Value
        {
            get
            {
                if (Cells.Start.Address == Cells.End.Address) return Cells.Value;
                int rows = Cells.End.Row - Cells.Start.Row + 1, columns = Cells.End.Column - Cells.Start.Column + 1;
                var values = Array.CreateInstance(typeof(object), new[] { rows, columns }, new[] { 1, 1 });
                for (int r = 1; r <= rows; r++)
                    for (int c = 1; c <= columns; c++)
                        values.SetValue(sheet.Sheet.Cells[Cells.Start.Row + r - 1, Cells.Start.Column + c - 1].Value, r, c);
                return values;
            }
            set
            {
                // Excel keeps every number as a Double.
                object stored = value is IConvertible n && !(value is string) && !(value is bool) && !(value is DateTime)
                    ? n.ToDouble(null) : value;
                for (int r = Cells.Start.Row; r <= Cells.End.Row; r++)
                    for (int c = Cells.Start.Column; c <= Cells.End.Column; c++)
                        sheet.Sheet.Cells[r, c].Value = stored;
            }
        }

        public object Value2 => Value;

        public Font Font => new Font(Cells.Style.Font);

        public Interior Interior => new Interior(Cells.Style.Fill);

        // 1 left, 2 right, 3 top, 4 bottom edge of each cell.
        public Border Borders(object Index)
        {
            var border = Cells.Style.Border;
            switch (Convert.ToInt32(Index))
            {
                case 1: return new Border(border.Left);
                case 2: return new Border(border.Right);
                case 3: return new Border(border.Top);
                case 4: return new Border(border.Bottom);
                default: throw new ArgumentOutOfRangeException(nameof(Index));
            }
        }

        // 1 general, 2 left, 3 center, 4 right, or the constants -4131 left, -4108 center, -4152 right.
        public int HorizontalAlignment
        {
            set
            {
                switch (value)
                {
                    case 2: case -4131: Cells.Style.HorizontalAlignment = ExcelHorizontalAlignment.Left; break;
                    case 3: case -4108: Cells.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center; break;
                    case 4: case -4152: Cells.Style.HorizontalAlignment = ExcelHorizontalAlignment.Right; break;
                    default: Cells.Style.HorizontalAlignment = ExcelHorizontalAlignment.General; break;
                }
            }
        }

        // The number format written with the user's own decimal and group separators.
        public string NumberFormatLocal
        {
            set
            {
                var local = sheet.Application.LocalCulture.NumberFormat;
                string group = local.NumberGroupSeparator, point = local.NumberDecimalSeparator;
                var format = new StringBuilder();
                foreach (char c in value)
                    format.Append(point.Contains(c) ? '.' : group.Contains(c) || c == ' ' && char.IsWhiteSpace(group, 0) ? ',' : c);
                Cells.Style.Numberformat.Format = format.ToString();
            }
        }

        public bool Locked
        {
            set => Cells.Style.Locked = value;
        }

        // The whole columns that this range crosses.
        public Range EntireColumn => new Range(sheet, sheet.Sheet.Cells[1, Cells.Start.Column, ExcelPackage.MaxRows, Cells.End.Column]);

        // Widens the columns to their contents; columns past the used part of the sheet stay as they are.
        public void AutoFit()
        {
            var used = sheet.Sheet.Dimension;
            if (used == null) return;
            int first = Math.Max(Cells.Start.Column, used.Start.Column), last = Math.Min(Cells.End.Column, used.End.Column);
            if (first <= last) sheet.Sheet.Cells[used.Start.Row, first, used.End.Row, last].AutoFitColumns();
        }

        public void Select() => sheet.Sheet.Select(Cells.Address);
    }

    public class Font
    {
        readonly ExcelFont font;
        internal Font(ExcelFont font) => this.font = font;

        public bool Bold { set => font.Bold = value; }
        public bool Italic { set => font.Italic = value; }
    }

    public class Interior
    {
        readonly ExcelFill fill;
        internal Interior(ExcelFill fill) => this.fill = fill;

        // A colour as RGB() gives it: red + green * 256 + blue * 65536.
        public int Color
        {
            set
            {
                fill.PatternType = ExcelFillStyle.Solid;
                fill.BackgroundColor.SetColor(System.Drawing.Color.FromArgb(value & 255, value >> 8 & 255, value >> 16 & 255));
            }
        }
    }

    public class Border
    {
        readonly ExcelBorderItem edge;
        internal Border(ExcelBorderItem edge) => this.edge = edge;

        // -4142 none, -4119 double, -4118 dotted, -4115 dashed; any other value draws a continuous line of
        // the weight already set.
        public int LineStyle
        {
            set
            {
                switch (value)
                {
                    case -4142: edge.Style = ExcelBorderStyle.None; break;
                    case -4119: edge.Style = ExcelBorderStyle.Double; break;
                    case -4118: edge.Style = ExcelBorderStyle.Dotted; break;
                    case -4115: edge.Style = ExcelBorderStyle.Dashed; break;
                    default: if (edge.Style == ExcelBorderStyle.None) edge.Style = ExcelBorderStyle.Thin; break;
                }
            }
        }

        // 1 hairline, 2 thin, 4 thick; other values medium.
        public int Weight
        {
            set => edge.Style = value == 1 ? ExcelBorderStyle.Hair : value == 2 ? ExcelBorderStyle.Thin
                : value == 4 ? ExcelBorderStyle.Thick : ExcelBorderStyle.Medium;
        }
    }
}
