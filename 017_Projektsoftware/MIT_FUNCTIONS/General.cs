// The maker's helper library: conversions and the Excel files of the data set export and the calibration import.
using System;
using System.Drawing;
using System.Globalization;
using System.Text;
using ClosedXML.Excel;

namespace MIT_FUNCTIONS
{
    public enum HAlign { HAlign_Left, HAlign_Center, HAlign_Right }
    public enum VAlign { VAlign_Top, VAlign_Center, VAlign_Bottom }

    /// <summary>Conversions that accept "," and "." as decimal separator. A text that is no number gives the type's MaxValue (0 for double).</summary>
    public class General
    {
        private static double? ToDouble(object Value)
        {
            double d;
            if (Value is IConvertible && !(Value is string)) return Convert.ToDouble(Value, CultureInfo.InvariantCulture);
            if (Value != null && double.TryParse(Value.ToString().Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
            return null;
        }

        public static double convertToDouble(object Value)
        {
            return ToDouble(Value) ?? 0;
        }

        public static int convertToInt32(object Value)
        {
            double? d = ToDouble(Value);
            return d.HasValue && d >= int.MinValue && d <= int.MaxValue ? (int)Math.Round(d.Value) : int.MaxValue;
        }

        public static short convertToInt16(object Value)
        {
            double? d = ToDouble(Value);
            return d.HasValue && d >= short.MinValue && d <= short.MaxValue ? (short)Math.Round(d.Value) : short.MaxValue;
        }

        public static UInt16 convertToUInt16(object Value)
        {
            double? d = ToDouble(Value);
            return d.HasValue && d >= 0 && d <= UInt16.MaxValue ? (UInt16)Math.Round(d.Value) : UInt16.MaxValue;
        }

        /// <summary>"dd.MM.yyyy" (as the table shows dates) or any date the current culture reads.</summary>
        public static DateTime convertToDateTime(string Value)
        {
            DateTime d;
            if (DateTime.TryParseExact(Value.Trim(), new[] { "dd.MM.yyyy", "dd.MM.yyyy HH:mm:ss" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) return d;
            return DateTime.Parse(Value);
        }

        public static byte[] convertStringToBytes(string Value)
        {
            return Encoding.GetEncoding(1252).GetBytes(Value);
        }

        /// <summary>Low byte first.</summary>
        public static byte[] convertUInt16ToBytes(UInt16 Value)
        {
            return BitConverter.GetBytes(Value);
        }
    }

    /// <summary>Writes a sheet into a new .xlsx file; close() saves it.</summary>
    public class ExcelExport
    {
        private string Filepath;
        private XLWorkbook Book = new XLWorkbook();
        private IXLWorksheet Sheet;

        public ExcelExport(string InFilepath)
        {
            Filepath = InFilepath;
            Sheet = Book.AddWorksheet("Sheet1");
        }

        /// <summary>Address of a cell, both counted from 1: getCell(2, 3) is "C2".</summary>
        public string getCell(int Row, int Col)
        {
            return Sheet.Cell(Row, Col).Address.ToString();
        }

        public void setColWidth(string Cell, float Width)
        {
            Sheet.Cell(Cell).WorksheetColumn().Width = Width;
        }

        public void setCellStyle(string From, string To, Font InFont, bool Bold, bool Italic, bool Underline, bool Border)
        {
            IXLRange r = Sheet.Range(From, To);
            r.Style.Font.FontName = InFont.Name;
            r.Style.Font.FontSize = InFont.Size;
            r.Style.Font.Bold = Bold;
            r.Style.Font.Italic = Italic;
            r.Style.Font.Underline = Underline ? XLFontUnderlineValues.Single : XLFontUnderlineValues.None;
            if (Border) r.Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
        }

        public void setHAlign(string From, string To, HAlign Align)
        {
            Sheet.Range(From, To).Style.Alignment.Horizontal = Align == HAlign.HAlign_Left ? XLAlignmentHorizontalValues.Left
                : Align == HAlign.HAlign_Center ? XLAlignmentHorizontalValues.Center : XLAlignmentHorizontalValues.Right;
        }

        public void setVAlign(string From, string To, VAlign Align)
        {
            Sheet.Range(From, To).Style.Alignment.Vertical = Align == VAlign.VAlign_Top ? XLAlignmentVerticalValues.Top
                : Align == VAlign.VAlign_Center ? XLAlignmentVerticalValues.Center : XLAlignmentVerticalValues.Bottom;
        }

        /// <summary>Writes Data[FromRow..ToRow, FromCol..ToCol] as text from the cell Start, moved by RowOffset and ColOffset.</summary>
        public void fillExcelSheet(string Start, int RowOffset, int ColOffset, string[,] Data, int FromRow, int ToRow, int FromCol, int ToCol)
        {
            IXLCell s = Sheet.Cell(Start);
            for (int r = FromRow; r <= ToRow; r++)
                for (int c = FromCol; c <= ToCol; c++)
                    s.CellBelow(RowOffset + r - FromRow).CellRight(ColOffset + c - FromCol).SetValue(Data[r, c] ?? "");
        }

        public void close()
        {
            Book.SaveAs(Filepath);
            Book.Dispose();
        }
    }

    /// <summary>Reads a sheet of an .xlsx file.</summary>
    public class ExcelImport
    {
        private XLWorkbook Book;
        private IXLWorksheet Sheet;

        public ExcelImport(string Filepath)
        {
            Book = new XLWorkbook(Filepath);
            Sheet = Book.Worksheet(1);
        }

        /// <summary>
        /// Reads rows from the cell Start (moved by RowOffset and ColOffset) into Data from row FromRow on, columns FromCol
        /// up to ToCol or the array's last column, until an empty first cell or the array's end. EndNo is the number of rows read.
        /// </summary>
        public void readExcelSheet(string Start, int RowOffset, int ColOffset, string[,] Data, int FromRow, ref int EndNo, int FromCol, int ToCol)
        {
            IXLCell s = Sheet.Cell(Start).CellBelow(RowOffset).CellRight(ColOffset);
            int last = Math.Min(ToCol, Data.GetLength(1) - 1);
            EndNo = 0;
            for (int r = FromRow; r < Data.GetLength(0) && !s.CellBelow(r - FromRow).IsEmpty(); r++, EndNo++)
                for (int c = FromCol; c <= last; c++)
                    Data[r, c] = s.CellBelow(r - FromRow).CellRight(c - FromCol).GetFormattedString();
        }

        public void close()
        {
            Book.Dispose();
        }
    }
}

namespace DALVITIX_FUNCTIONS
{
    /// <summary>The library's older name: the same conversions.</summary>
    public class General : MIT_FUNCTIONS.General { }
}
