// Stand-in for Excel as an add-in sees it: the application object Excel hands over, its active workbook and its printer.
using System.Drawing.Printing;
using System.IO;

namespace NetOffice.ExcelApi
{
    public partial class _Application : COMObject
    {
        public _Application(COMObject parentObject, object comProxy) : base(parentObject, comProxy) { }

        public Application Application { get { return (Application)UnderlyingObject; } }
    }

    public partial class Application : _Application
    {
        public Application() : base(null, null) { }

        public Application(COMObject parentObject, object comProxy) : base(parentObject, comProxy) { }

        /// <summary>
        /// Excel names a printer with its port, e.g. "Name on Ne01:".
        /// </summary>
        public string ActivePrinter { get; set; } = new PrinterSettings().PrinterName;

        /// <summary>
        /// The workbook opened last; it prints to this application's active printer.
        /// </summary>
        public Workbook ActiveWorkbook
        {
            get
            {
                // A wrapper asks the application it wraps; with no workbook open, there is none.
                Workbook active = Application.Workbooks.Active;
                if (active != null)
                    active.Application = this;
                return active;
            }
        }
    }

    public partial class Workbooks
    {
        internal Workbook Active;

        public Workbook Open(string Filename)
        {
            Active = Open(Filename, null);
            Active.FullName = Path.GetFullPath(Filename);
            return Active;
        }
    }

    public partial class Workbook
    {
        public Application Application { get; internal set; }

        public string FullName { get; internal set; }

        public void PrintOut()
        {
            Package.PrintTo(Application.ActivePrinter);
        }

        /// <summary>
        /// Prints to the printer given in place of the active one; the other arguments are left
        /// out (Type.Missing).
        /// </summary>
        public void PrintOut(object From, object To, object Copies, object Preview, string ActivePrinter)
        {
            Package.PrintTo(ActivePrinter);
        }
    }
}
