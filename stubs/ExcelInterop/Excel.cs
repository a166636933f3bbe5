// Stand-in for Microsoft Excel's interop (Microsoft.Office.Interop.Excel): the members the form sheet calls, kept in a ClosedXML workbook.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using ClosedXML.Excel;
using ClosedXML.Excel.Drawings;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlHAlign { xlHAlignCenter = -4108, xlHAlignLeft = -4131, xlHAlignRight = -4152 }
    public enum XlVAlign { xlVAlignBottom = -4107, xlVAlignCenter = -4108, xlVAlignTop = -4160 }
    public enum XlBuiltInDialog { xlDialogPrint = 8, xlDialogSaveAs = 5 }
    public enum XlFileFormat { xlWorkbookDefault = 51 }
    public enum XlFixedFormatType { xlTypePDF = 0 }
    public enum XlPageBreak { xlPageBreakNone = -4142 }
    public enum XlPageOrientation { xlPortrait = 1, xlLandscape = 2 }
    public enum XlPaperSize { xlPaperA4 = 9, xlPaperLetter = 1 }
    public enum XlSaveAsAccessMode { xlNoChange = 1 }

    public class Application
    {
        public bool Visible, ScreenUpdating;
        public int Hwnd;
        public Workbooks Workbooks = new Workbooks();
        public Dialogs Dialogs = new Dialogs();

        public void Quit() { }
    }

    public class ApplicationClass : Application { }

    public class Workbooks
    {
        public Workbook Add(object Template)
        {
            return new Workbook(new XLWorkbook(), "Book1");
        }

        public Workbook Open(string Filename, params object[] Options)
        {
            MemoryStream s = new MemoryStream();
            using (FileStream f = File.OpenRead(OnDisk(Filename))) f.CopyTo(s);
            return new Workbook(new XLWorkbook(s), Filename);
        }

        /// <summary>The path with each existing folder and file matched without regard to case, as Windows matches names.</summary>
        internal static string OnDisk(string Filename)
        {
            string path = Path.GetPathRoot(Path.GetFullPath(Filename));
            foreach (string part in Path.GetFullPath(Filename).Substring(path.Length).Split(Path.DirectorySeparatorChar))
            {
                string found = Directory.Exists(path) ? Array.Find(Directory.GetFileSystemEntries(path), e => string.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase)) : null;
                path = found ?? Path.Combine(path, part);
            }
            return path;
        }
    }

    /// <summary>The file dialogs: without Excel's own window none is shown, and the caller is told so.</summary>
    public class Dialogs
    {
        public Dialog this[XlBuiltInDialog Kind] { get { return new Dialog(); } }
    }

    public class Dialog
    {
        public bool Show(params object[] Args) { return false; }
    }

    public class Workbook
    {
        internal XLWorkbook Book;
        public string FullName;
        public Sheets Worksheets;

        internal Workbook(XLWorkbook InBook, string InName)
        {
            Book = InBook;
            FullName = InName;
            if (Book.Worksheets.Count == 0) Book.AddWorksheet("Sheet1");
            Worksheets = new Sheets(this);
        }

        public void SaveAs(object Filename, params object[] Options)
        {
            Book.SaveAs(Workbooks.OnDisk((string)Filename + (Path.HasExtension((string)Filename) ? "" : ".xlsx")));
            FullName = (string)Filename;
        }

        /// <summary>Writes the workbook's first sheet as a PDF (see Pdf.cs).</summary>
        public void ExportAsFixedFormat(XlFixedFormatType Type, object Filename, object Quality, object IncludeDocProperties, object IgnorePrintAreas,
            object From, object To, object OpenAfterPublish, object FixedFormatExtClassPtr)
        {
            Pdf.Write(Worksheets.get_Item(1), (string)Filename);
            // the PDF goes to the desktop's opener; without one it stays unopened, as in Excel without a viewer
            if (OpenAfterPublish is bool && (bool)OpenAfterPublish)
            {
                try { System.Diagnostics.Process.Start("xdg-open", "\"" + Filename + "\""); }
                catch (System.ComponentModel.Win32Exception) { }
            }
        }

        public void Close(params object[] Options)
        {
            Book.Dispose();
        }
    }

    public class Sheets
    {
        private Workbook Doc;
        internal Sheets(Workbook InDoc) { Doc = InDoc; }

        public int Count { get { return Doc.Book.Worksheets.Count; } }
        [System.Runtime.CompilerServices.IndexerName("Sheet")]
        public object this[object Index] { get { return get_Item(Index); } }
        public Worksheet get_Item(object Index) { return new Worksheet(Doc.Book.Worksheet((int)Index)); }
    }

    public class PageSetup
    {
        private IXLPageSetup Setup;
        internal PageSetup(IXLPageSetup InSetup) { Setup = InSetup; }

        public XlPageOrientation Orientation
        {
            get { return Setup.PageOrientation == XLPageOrientation.Landscape ? XlPageOrientation.xlLandscape : XlPageOrientation.xlPortrait; }
            set { Setup.PageOrientation = value == XlPageOrientation.xlLandscape ? XLPageOrientation.Landscape : XLPageOrientation.Portrait; }
        }
        public XlPaperSize PaperSize
        {
            get { return Setup.PaperSize == XLPaperSize.LetterPaper ? XlPaperSize.xlPaperLetter : XlPaperSize.xlPaperA4; }
            set { Setup.PaperSize = value == XlPaperSize.xlPaperLetter ? XLPaperSize.LetterPaper : XLPaperSize.A4Paper; }
        }
        // margins in points, ClosedXML keeps inches
        public double LeftMargin { get { return Setup.Margins.Left * 72; } set { Setup.Margins.Left = value / 72; } }
        public double RightMargin { get { return Setup.Margins.Right * 72; } set { Setup.Margins.Right = value / 72; } }
        public double TopMargin { get { return Setup.Margins.Top * 72; } set { Setup.Margins.Top = value / 72; } }
        public double BottomMargin { get { return Setup.Margins.Bottom * 72; } set { Setup.Margins.Bottom = value / 72; } }
    }

    /// <summary>A picture anchored at a cell; Top and Left are its offset from that cell, in points.</summary>
    public class Picture
    {
        internal IXLPicture Pic;
        private double top, left;
        internal Picture(IXLPicture InPic) { Pic = InPic; }

        public double Top { get { return top; } set { top = value; Move(); } }
        public double Left { get { return left; } set { left = value; Move(); } }
        // ClosedXML keeps pixels at 96 dpi
        public double Height { get { return Pic.Height * 0.75; } set { Pic.Height = (int)Math.Round(value / 0.75); } }
        public double Width { get { return Pic.Width * 0.75; } set { Pic.Width = (int)Math.Round(value / 0.75); } }

        private void Move() { Pic.MoveTo(Pic.TopLeftCell, (int)Math.Round(left / 0.75), (int)Math.Round(top / 0.75)); }
    }

    public class Pictures
    {
        private IXLWorksheet Sheet;
        internal Pictures(IXLWorksheet InSheet) { Sheet = InSheet; }

        public int Count { get { return Sheet.Pictures.Count; } }
        public Picture Item(object Index)
        {
            int i = 0;
            foreach (IXLPicture p in Sheet.Pictures)
                if (++i == (int)Index) return new Picture(p);
            throw new ArgumentOutOfRangeException("Index");
        }
    }

    public class Worksheet
    {
        internal IXLWorksheet Sheet;
        public PageSetup PageSetup;

        internal Worksheet(IXLWorksheet InSheet)
        {
            Sheet = InSheet;
            PageSetup = new PageSetup(Sheet.PageSetup);
        }

        public string Name { get { return Sheet.Name; } set { Sheet.Name = value; } }
        public Range Cells { get { return new Range(this, Sheet.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)); } }
        public Columns Columns { get { return new Columns(this); } }

        public Range get_Range(object Cell1, object Cell2)
        {
            IXLRange a = ((Range)Cell1).XlRange, b = ((Range)Cell2).XlRange;
            return new Range(this, Sheet.Range(a.FirstCell().Address, b.LastCell().Address));
        }

        public void Delete() { Sheet.Delete(); }

        /// <summary>Puts the picture on the clipboard at the cell.</summary>
        public void Paste(object Destination, object Link)
        {
            Image img = Clipboard.GetImage() ?? MonoClipboardImage();
            if (img == null) return;
            MemoryStream s = new MemoryStream();
            img.Save(s, System.Drawing.Imaging.ImageFormat.Png);
            s.Position = 0;
            Sheet.AddPicture(s).MoveTo(((Range)Destination).XlRange.FirstCell());
        }

        /// <summary>Mono's X11 clipboard gives no image back to the process that set it: its store is read instead.</summary>
        private static Image MonoClipboardImage()
        {
            Type x11 = typeof(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11");
            object store = x11 == null ? null : x11.GetField("Clipboard", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null);
            return store == null ? null : store.GetType().GetField("image_source", System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(store) as Image;
        }

        public object Pictures(object Index) { return new Pictures(Sheet); }

        /// <summary>Protects the sheet with the password; the other options keep Excel's defaults.</summary>
        public void Protect(object Password, params object[] Options) { Sheet.Protect((string)Password); }
    }

    public class Columns
    {
        private Worksheet Owner;
        internal Columns(Worksheet InOwner) { Owner = InOwner; }

        public object this[object Column, object Unused]
        {
            get
            {
                IXLColumn c = Owner.Sheet.Column((string)Column);
                return new Range(Owner, Owner.Sheet.Range(c.FirstCell().Address, Owner.Sheet.Cell(XLHelper.MaxRowNumber, c.ColumnNumber()).Address)) { StyleOwner = c };
            }
        }
    }

    public class Font
    {
        private IXLFont F;
        internal Font(IXLFont InF) { F = InF; }

        public object Bold { get { return F.Bold; } set { F.Bold = Convert.ToBoolean(value); } }
        public object Size { get { return F.FontSize; } set { F.FontSize = Convert.ToDouble(value); } }
        public object Name { get { return F.FontName; } set { F.FontName = (string)value; } }
        public object Color { get { return ColorTranslator.ToOle(F.FontColor.Color); } set { F.FontColor = XLColor.FromColor(ColorTranslator.FromOle(Convert.ToInt32(value))); } }
    }

    public class Interior
    {
        private IXLFill F;
        internal Interior(IXLFill InF) { F = InF; }

        public object Color { get { return ColorTranslator.ToOle(F.BackgroundColor.Color); } set { F.BackgroundColor = XLColor.FromColor(ColorTranslator.FromOle(Convert.ToInt32(value))); } }
    }

    public class Borders
    {
        private IXLBorder B;
        internal Borders(IXLBorder InB) { B = InB; }

        /// <summary>Thin lines in the colour around and inside the range.</summary>
        public object Color
        {
            get { return ColorTranslator.ToOle(B.TopBorderColor.Color); }
            set
            {
                XLColor c = XLColor.FromColor(ColorTranslator.FromOle(Convert.ToInt32(value)));
                B.OutsideBorder = XLBorderStyleValues.Thin;
                B.InsideBorder = XLBorderStyleValues.Thin;
                B.OutsideBorderColor = c;
                B.InsideBorderColor = c;
            }
        }
    }

    /// <summary>A range of cells. Widths and heights are in points, the column width in characters (7 pixels each).</summary>
    public class Range
    {
        internal Worksheet Owner;
        internal IXLRange XlRange;
        /// <summary>A whole column keeps its style in the column, not in each of its cells.</summary>
        internal IXLColumn StyleOwner;
        private IXLStyle Style { get { return StyleOwner != null ? StyleOwner.Style : XlRange.Style; } }

        internal Range(Worksheet InOwner, IXLRange InRange)
        {
            Owner = InOwner;
            XlRange = InRange;
        }

        /// <summary>A cell; with the column left out (Rows[y, Missing]) the range's row y.</summary>
        public object this[object Row, object Column]
        {
            get
            {
                if (Column is System.Reflection.Missing) return new Range(Owner, XlRange.Row(Convert.ToInt32(Row)).AsRange());
                return new Range(Owner, XlRange.Cell(Convert.ToInt32(Row), Convert.ToInt32(Column)).AsRange());
            }
        }

        public Range Rows { get { return this; } }
        public Font Font { get { return new Font(Style.Font); } }
        public Interior Interior { get { return new Interior(Style.Fill); } }
        public Borders Borders { get { return new Borders(Style.Border); } }

        private IXLColumn FirstColumn { get { return Owner.Sheet.Column(XlRange.FirstColumn().ColumnNumber()); } }
        private IXLRow FirstRow { get { return Owner.Sheet.Row(XlRange.FirstRow().RowNumber()); } }

        public object ColumnWidth
        {
            get { return FirstColumn.Width; }
            set { foreach (IXLRangeColumn c in XlRange.Columns()) Owner.Sheet.Column(c.ColumnNumber()).Width = Convert.ToDouble(value); }
        }

        public object Width
        {
            get
            {
                double w = 0;
                foreach (IXLRangeColumn c in XlRange.Columns()) w += Owner.Sheet.Column(c.ColumnNumber()).Width * 7 * 0.75;
                return w;
            }
        }

        public object RowHeight
        {
            get { return FirstRow.Height; }
            set { foreach (IXLRangeRow r in XlRange.Rows()) Owner.Sheet.Row(r.RowNumber()).Height = Convert.ToDouble(value); }
        }

        public object Height
        {
            get
            {
                double h = 0;
                foreach (IXLRangeRow r in XlRange.Rows()) h += Owner.Sheet.Row(r.RowNumber()).Height;
                return h;
            }
        }

        public object HorizontalAlignment
        {
            get { return Style.Alignment.Horizontal; }
            set
            {
                XlHAlign a = (XlHAlign)value;
                Style.Alignment.Horizontal = a == XlHAlign.xlHAlignLeft ? XLAlignmentHorizontalValues.Left
                    : a == XlHAlign.xlHAlignRight ? XLAlignmentHorizontalValues.Right : XLAlignmentHorizontalValues.Center;
            }
        }

        public object VerticalAlignment
        {
            get { return Style.Alignment.Vertical; }
            set
            {
                XlVAlign a = (XlVAlign)value;
                Style.Alignment.Vertical = a == XlVAlign.xlVAlignTop ? XLAlignmentVerticalValues.Top
                    : a == XlVAlign.xlVAlignBottom ? XLAlignmentVerticalValues.Bottom : XLAlignmentVerticalValues.Center;
            }
        }

        public object WrapText { get { return Style.Alignment.WrapText; } set { Style.Alignment.WrapText = Convert.ToBoolean(value); } }

        /// <summary>Only xlPageBreakNone is used: it removes a break above the range.</summary>
        public object PageBreak
        {
            get { return (int)XlPageBreak.xlPageBreakNone; }
            set { Owner.Sheet.PageSetup.RowBreaks.Remove(XlRange.FirstRow().RowNumber() - 1); }
        }

        public void Merge(object Across) { XlRange.Merge(); }

        /// <summary>Writes a two-dimensional array from the range's first cell on.</summary>
        public void set_Value(object RangeValueDataType, object Value)
        {
            object[,] v = Value as object[,];
            if (v == null)
            {
                XlRange.Value = Value == null ? "" : Value.ToString();
                return;
            }
            for (int r = 0; r < v.GetLength(0); r++)
                for (int c = 0; c < v.GetLength(1); c++)
                    if (v[r, c] != null) XlRange.Cell(r + 1, c + 1).Value = v[r, c].ToString();
        }
    }
}
