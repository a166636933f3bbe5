// Stand-in for Word as NetOffice drives it: documents are read from their own files (OfficePackage), saved as PDF and printed through System.Drawing.Printing.
using NetOffice.WordApi.Enums;
using System;
using System.Drawing.Printing;

namespace NetOffice.WordApi.Enums
{
    public enum WdSaveFormat { wdFormatPDF = 17 }
    public enum WdSaveOptions { wdDoNotSaveChanges = 0 }
    public enum WdPrintOutRange { wdPrintAllDocument = 0, wdPrintRangeOfPages = 4 }
    public enum WdOrientation { wdOrientPortrait = 0, wdOrientLandscape = 1 }
    public enum WdPaperSize { wdPaperLetter = 2, wdPaperA4 = 7 }
    public enum WdStatistic { wdStatisticPages = 2 }
}

namespace NetOffice.WordApi
{
    public partial class Application
    {
        Documents documents;

        public string Version { get { return GetType().Assembly.GetName().Version.ToString(2); } }

        public bool Visible { get; set; }

        public string ActivePrinter { get; set; } = new PrinterSettings().PrinterName;

        public Documents Documents { get { return documents ?? (documents = new Documents { Application = this }); } }

        public void Quit() { }
    }

    public partial class Documents
    {
        public Application Application { get; set; }

        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null, object PasswordDocument = null, object PasswordTemplate = null,
            object Revert = null, object WritePasswordDocument = null, object WritePasswordTemplate = null, object Format = null, object Encoding = null, object Visible = null, object OpenAndRepair = null)
        {
            var package = new OfficePackage((string)FileName, PasswordDocument);
            return new Document { Application = Application, PageSetup = new PageSetup { Package = package } };
        }
    }

    public partial class Document
    {
        public Application Application { get; set; }

        public PageSetup PageSetup { get; set; }

        public int ComputeStatistics(WdStatistic Statistic)
        {
            return PageSetup.Package.PageCount;
        }

        public void SaveAs(object FileName, object FileFormat)
        {
            if (!WdSaveFormat.wdFormatPDF.Equals(FileFormat)) throw new NotSupportedException("Only PDF is written.");
            PageSetup.Package.SavePdf((string)FileName);
        }

        public void Close(object SaveChanges = null) { }

        /// <summary>
        /// Prints to the application's active printer: all pages or the given range, the copies,
        /// collated or not, to the output file when printing to file. The zoom arguments are taken
        /// and not applied.
        /// </summary>
        public void PrintOut(object Background = null, object Append = null, object Range = null, object OutputFileName = null, object From = null, object To = null,
            object Item = null, object Copies = null, object Pages = null, object PageType = null, object PrintToFile = null, object Collate = null,
            object ActivePrinterMacGX = null, object ManualDuplexPrint = null, object PrintZoomColumn = null, object PrintZoomRow = null, object PrintZoomPaperWidth = null, object PrintZoomPaperHeight = null)
        {
            PageSetup.Package.Print(Application.ActivePrinter, Copies == null ? 1 : Convert.ToInt32(Copies), !false.Equals(Collate),
                WdPrintOutRange.wdPrintRangeOfPages.Equals(Range) ? OfficePackage.PageNumbers((string)Pages) : null,
                true.Equals(PrintToFile) ? (string)OutputFileName : null, true);
        }
    }

    /// <summary>
    /// The document's page geometry in points.
    /// </summary>
    public partial class PageSetup
    {
        WdPaperSize paperSize;

        public OfficePackage Package { get; set; }

        public WdOrientation Orientation
        {
            get { return Package.PageWidth > Package.PageHeight ? WdOrientation.wdOrientLandscape : WdOrientation.wdOrientPortrait; }
            set { Package.Turn(value == WdOrientation.wdOrientLandscape); }
        }

        public WdPaperSize PaperSize
        {
            get { return paperSize; }
            set
            {
                paperSize = value;
                bool landscape = Orientation == WdOrientation.wdOrientLandscape;
                if (value == WdPaperSize.wdPaperA4) { PageWidth = 595.3f; PageHeight = 841.9f; }
                if (value == WdPaperSize.wdPaperLetter) { PageWidth = 612; PageHeight = 792; }
                Package.Turn(landscape);
            }
        }

        public float PageWidth { get { return Package.PageWidth; } set { Package.PageWidth = value; } }
        public float PageHeight { get { return Package.PageHeight; } set { Package.PageHeight = value; } }
        public float TopMargin { get { return Package.TopMargin; } set { Package.TopMargin = value; } }
        public float BottomMargin { get { return Package.BottomMargin; } set { Package.BottomMargin = value; } }
        public float LeftMargin { get { return Package.LeftMargin; } set { Package.LeftMargin = value; } }
        public float RightMargin { get { return Package.RightMargin; } set { Package.RightMargin = value; } }
    }
}
