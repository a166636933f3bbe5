// Stand-in for Excel as NetOffice drives it: workbooks are read from their own files (OfficePackage), exported as PDF and printed through System.Drawing.Printing.
using NetOffice.ExcelApi.Enums;
using System;
using System.Collections;
using System.Drawing.Printing;
using System.Linq;

namespace NetOffice.ExcelApi.Enums
{
    public enum XlFixedFormatType { xlTypePDF = 0 }
}

namespace NetOffice.ExcelApi
{
    public partial class Application
    {
        Workbooks workbooks;

        public bool Visible { get; set; }

        public Workbooks Workbooks { get { return workbooks ?? (workbooks = new Workbooks()); } }

        public void Quit() { }
    }

    public partial class Workbooks
    {
        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null)
        {
            return new Workbook { Package = new OfficePackage(Filename, Password) };
        }
    }

    public partial class Workbook
    {
        public OfficePackage Package { get; set; }

        public Sheets Sheets { get { return new Sheets { Workbook = this }; } }

        public void Close(object SaveChanges = null) { }

        public void ExportAsFixedFormat(XlFixedFormatType Type, object Filename = null)
        {
            Package.SavePdf((string)Filename);
        }

        /// <summary>
        /// Prints every sheet to the active printer (the default one when none is given), or to
        /// the file PrToFileName when printing to file.
        /// </summary>
        public void PrintOut(object From = null, object To = null, object Copies = null, object Preview = null, object ActivePrinter = null, object PrintToFile = null, object Collate = null, object PrToFileName = null)
        {
            Package.Print((string)ActivePrinter ?? new PrinterSettings().PrinterName, Copies == null ? 1 : Convert.ToInt32(Copies), !false.Equals(Collate), null,
                true.Equals(PrintToFile) ? (string)PrToFileName : null, true);
        }
    }

    public partial class Sheets : IEnumerable
    {
        public Workbook Workbook { get; set; }

        public int Count { get { return Workbook.Package.SheetNames.Count; } }

        public IEnumerator GetEnumerator()
        {
            return Workbook.Package.SheetNames.Select(name => new Worksheet { Name = name }).GetEnumerator();
        }
    }

    public partial class Worksheet
    {
        public string Name { get; set; }
    }
}
