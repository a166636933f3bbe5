// Stand-in for PowerPoint as NetOffice drives it: presentations are read from their own files (OfficePackage), saved as PDF and printed through System.Drawing.Printing.
using NetOffice.OfficeApi.Enums;
using NetOffice.PowerPointApi.Enums;
using System;
using System.Collections.Generic;
using System.Drawing.Printing;

namespace NetOffice.PowerPointApi.Enums
{
    public enum PpSaveAsFileType { ppSaveAsPDF = 32 }
    public enum PpPrintRangeType { ppPrintAll = 1, ppPrintSlideRange = 4 }
    public enum PpPrintOutputType { ppPrintOutputSlides = 1 }
    public enum PpPrintColorType { ppPrintColor = 1, ppPrintBlackAndWhite = 2, ppPrintPureBlackAndWhite = 3 }
}

namespace NetOffice.PowerPointApi
{
    public partial class Application
    {
        Presentations presentations;

        public MsoTriState Visible { get; set; }

        public Presentations Presentations { get { return presentations ?? (presentations = new Presentations()); } }

        public void Quit() { }
    }

    public partial class Presentations
    {
        public Presentation Open(string FileName, object ReadOnly = null, object Untitled = null, object WithWindow = null)
        {
            var package = new OfficePackage(FileName, null);
            return new Presentation { Package = package, PageSetup = new PageSetup { Package = package } };
        }
    }

    public partial class Presentation
    {
        public OfficePackage Package { get; set; }

        public PageSetup PageSetup { get; set; }

        public PrintOptions PrintOptions { get; } = new PrintOptions();

        public Slides Slides { get { return new Slides { Count = Package.Pages.Count }; } }

        public void SaveAs(string FileName, PpSaveAsFileType FileFormat)
        {
            Package.SavePdf(FileName);
        }

        public void Close() { }

        /// <summary>
        /// Prints with the print options: the slide ranges, copies, collation and colour.
        /// </summary>
        public void PrintOut()
        {
            Package.Print(PrintOptions.ActivePrinter, PrintOptions.NumberOfCopies, PrintOptions.Collate != MsoTriState.msoFalse,
                PrintOptions.RangeType == PpPrintRangeType.ppPrintSlideRange ? PrintOptions.Ranges.Slides : null, null, PrintOptions.PrintColorType == PpPrintColorType.ppPrintColor);
        }
    }

    public partial class Slides
    {
        public int Count { get; set; }
    }

    /// <summary>
    /// Slide orientation, from the slide size.
    /// </summary>
    public partial class PageSetup
    {
        public OfficePackage Package { get; set; }

        public MsoOrientation SlideOrientation
        {
            get { return Package.PageWidth > Package.PageHeight ? MsoOrientation.msoOrientationHorizontal : MsoOrientation.msoOrientationVertical; }
            set { Package.Turn(value == MsoOrientation.msoOrientationHorizontal); }
        }
    }

    public partial class PrintOptions
    {
        public int NumberOfCopies { get; set; } = 1;
        public string ActivePrinter { get; set; } = new PrinterSettings().PrinterName;
        public PpPrintRangeType RangeType { get; set; } = PpPrintRangeType.ppPrintAll;
        public PrintRanges Ranges { get; } = new PrintRanges();
        public PpPrintOutputType OutputType { get; set; } = PpPrintOutputType.ppPrintOutputSlides;
        public MsoTriState HighQuality { get; set; }
        public MsoTriState Collate { get; set; } = MsoTriState.msoTrue;
        public PpPrintColorType PrintColorType { get; set; } = PpPrintColorType.ppPrintColor;
    }

    public partial class PrintRanges
    {
        public HashSet<int> Slides = new HashSet<int>();

        public void ClearAll()
        {
            Slides.Clear();
        }

        public void Add(int Start, int End)
        {
            for (int i = Start; i <= End; i++) Slides.Add(i);
        }
    }
}
