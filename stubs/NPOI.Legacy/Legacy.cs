// A thin layer that keeps the NPOI 1.x names this project's code uses (Sheet, Row, Cell, CellStyle, Font, the
// upper-case enum members, HSSFColor.X.index) and hands on to the served NPOI 2.x package (ISheet, IRow, ...),
// which renamed them. Only the members the callers use. A part that uses these names references this assembly
// instead of the NPOI package (NPOI's own assemblies come along at run time).
extern alias npoi;
using System.IO;
using R = npoi::NPOI.SS.UserModel;
using RH = npoi::NPOI.HSSF.UserModel;
using RC = npoi::NPOI.HSSF.Util.HSSFColor;

namespace NPOI.SS.UserModel
{
    /// <summary>
    /// CellBorderType has only these seven members, while the served NPOI also has hair and
    /// dash-dot styles; a border set on the underlying style in one of those reads back as NONE
    /// through BorderBottom and BorderRight.
    /// </summary>
    public enum CellBorderType { NONE, THIN, MEDIUM, DASHED, DOTTED, THICK, DOUBLE }

    /// <summary>
    /// Only two patterns are kept. Any other fill pattern on the underlying style reads back as
    /// NO_FILL, and setting goes only to SolidForeground or NoFill.
    /// </summary>
    public enum FillPatternType { NO_FILL, SOLID_FOREGROUND }

    /// <summary>
    /// The served NPOI's CenterSelection and Distributed alignments have no member here and read
    /// back as GENERAL.
    /// </summary>
    public enum HorizontalAlignment { GENERAL, LEFT, CENTER, RIGHT, FILL, JUSTIFY }

    public enum FontBoldWeight : short { NONE = 0, NORMAL = 400, BOLD = 700 }

    public enum CellType { NUMERIC, STRING, FORMULA, BLANK, BOOLEAN, ERROR }

    public class Font
    {
        internal readonly R.IFont Real;
        internal Font(R.IFont real) { Real = real; }

        public short Boldweight { get { return Real.Boldweight; } set { Real.Boldweight = value; } }
        // In twentieths of a point.
        public short FontHeight { get { return (short)Real.FontHeight; } set { Real.FontHeight = value; } }
        public short Color { get { return Real.Color; } set { Real.Color = value; } }
    }

    public class CellStyle
    {
        internal readonly R.ICellStyle Real;
        internal CellStyle(R.ICellStyle real) { Real = real; }

        private static R.BorderStyle Border(CellBorderType t)
        {
            switch (t)
            {
                case CellBorderType.THIN: return R.BorderStyle.Thin;
                case CellBorderType.MEDIUM: return R.BorderStyle.Medium;
                case CellBorderType.DASHED: return R.BorderStyle.Dashed;
                case CellBorderType.DOTTED: return R.BorderStyle.Dotted;
                case CellBorderType.THICK: return R.BorderStyle.Thick;
                case CellBorderType.DOUBLE: return R.BorderStyle.Double;
                default: return R.BorderStyle.None;
            }
        }

        private static CellBorderType Border(R.BorderStyle s)
        {
            switch (s)
            {
                case R.BorderStyle.Thin: return CellBorderType.THIN;
                case R.BorderStyle.Medium: return CellBorderType.MEDIUM;
                case R.BorderStyle.Dashed: return CellBorderType.DASHED;
                case R.BorderStyle.Dotted: return CellBorderType.DOTTED;
                case R.BorderStyle.Thick: return CellBorderType.THICK;
                case R.BorderStyle.Double: return CellBorderType.DOUBLE;
                default: return CellBorderType.NONE;
            }
        }

        public CellBorderType BorderBottom { get { return Border(Real.BorderBottom); } set { Real.BorderBottom = Border(value); } }
        public CellBorderType BorderRight { get { return Border(Real.BorderRight); } set { Real.BorderRight = Border(value); } }

        public HorizontalAlignment Alignment
        {
            get
            {
                switch (Real.Alignment)
                {
                    case R.HorizontalAlignment.Left: return HorizontalAlignment.LEFT;
                    case R.HorizontalAlignment.Center: return HorizontalAlignment.CENTER;
                    case R.HorizontalAlignment.Right: return HorizontalAlignment.RIGHT;
                    case R.HorizontalAlignment.Fill: return HorizontalAlignment.FILL;
                    case R.HorizontalAlignment.Justify: return HorizontalAlignment.JUSTIFY;
                    default: return HorizontalAlignment.GENERAL;
                }
            }
            set
            {
                switch (value)
                {
                    case HorizontalAlignment.LEFT: Real.Alignment = R.HorizontalAlignment.Left; break;
                    case HorizontalAlignment.CENTER: Real.Alignment = R.HorizontalAlignment.Center; break;
                    case HorizontalAlignment.RIGHT: Real.Alignment = R.HorizontalAlignment.Right; break;
                    case HorizontalAlignment.FILL: Real.Alignment = R.HorizontalAlignment.Fill; break;
                    case HorizontalAlignment.JUSTIFY: Real.Alignment = R.HorizontalAlignment.Justify; break;
                    default: Real.Alignment = R.HorizontalAlignment.General; break;
                }
            }
        }

        public short FillForegroundColor { get { return Real.FillForegroundColor; } set { Real.FillForegroundColor = value; } }

        public FillPatternType FillPattern
        {
            get { return Real.FillPattern == R.FillPattern.SolidForeground ? FillPatternType.SOLID_FOREGROUND : FillPatternType.NO_FILL; }
            set { Real.FillPattern = value == FillPatternType.SOLID_FOREGROUND ? R.FillPattern.SolidForeground : R.FillPattern.NoFill; }
        }

        public bool WrapText { get { return Real.WrapText; } set { Real.WrapText = value; } }

        public void SetFont(Font font) { Real.SetFont(font.Real); }
    }

    public class Cell
    {
        internal readonly R.ICell Real;
        internal Cell(R.ICell real) { Real = real; }

        internal static R.CellType Type(CellType t)
        {
            switch (t)
            {
                case CellType.NUMERIC: return R.CellType.Numeric;
                case CellType.FORMULA: return R.CellType.Formula;
                case CellType.BLANK: return R.CellType.Blank;
                case CellType.BOOLEAN: return R.CellType.Boolean;
                case CellType.ERROR: return R.CellType.Error;
                default: return R.CellType.String;
            }
        }

        public void SetCellValue(string value) { Real.SetCellValue(value); }
        public void SetCellValue(double value) { Real.SetCellValue(value); }
        public void SetCellType(CellType cellType) { Real.SetCellType(Type(cellType)); }

        public CellStyle CellStyle
        {
            get { return Real.CellStyle == null ? null : new CellStyle(Real.CellStyle); }
            set { Real.CellStyle = value == null ? null : value.Real; }
        }
    }

    public class Row
    {
        internal readonly R.IRow Real;
        internal Row(R.IRow real) { Real = real; }

        public Cell CreateCell(int column) { return new Cell(Real.CreateCell(column)); }
        public Cell CreateCell(int column, CellType type) { return new Cell(Real.CreateCell(column, Cell.Type(type))); }

        public CellStyle RowStyle
        {
            get { return Real.RowStyle == null ? null : new CellStyle(Real.RowStyle); }
            set { Real.RowStyle = value == null ? null : value.Real; }
        }
    }

    public class Sheet
    {
        internal readonly R.ISheet Real;
        internal Sheet(R.ISheet real) { Real = real; }

        public Row CreateRow(int rownum) { return new Row(Real.CreateRow(rownum)); }
        // NPOI 1.x took any width; the served NPOI refuses more than 255 characters.
        public void SetColumnWidth(int columnIndex, int width) { Real.SetColumnWidth(columnIndex, System.Math.Min(width, 255 * 256)); }
        public void SetDefaultColumnStyle(int column, CellStyle style) { Real.SetDefaultColumnStyle(column, style.Real); }
        public void CreateFreezePane(int colSplit, int rowSplit) { Real.CreateFreezePane(colSplit, rowSplit); }
    }
}

namespace NPOI.HSSF.UserModel
{
    using NPOI.SS.UserModel;

    // An Excel 97-2003 workbook.
    public class HSSFWorkbook
    {
        private readonly RH.HSSFWorkbook real = new RH.HSSFWorkbook();

        public Sheet CreateSheet(string sheetname) { return new Sheet(real.CreateSheet(sheetname)); }
        public CellStyle CreateCellStyle() { return new CellStyle(real.CreateCellStyle()); }
        public Font CreateFont() { return new Font(real.CreateFont()); }
        public void Write(Stream stream) { real.Write(stream); }
    }
}

namespace NPOI.HSSF.Util
{
    // The palette indexes by their 1.x names.
    public class HSSFColor
    {
        public class GREY_25_PERCENT { public const short index = RC.Grey25Percent.Index; }
        public class OLIVE_GREEN { public const short index = RC.OliveGreen.Index; }
        public class AQUA { public const short index = RC.Aqua.Index; }
    }
}

namespace NPOI.SS.Util
{
    // Imported by callers that use nothing from it.
    internal static class NamespaceHolder { }
}

namespace NPOI.SS.Formula
{
    // Imported by callers that use nothing from it.
    internal static class NamespaceHolder { }
}
