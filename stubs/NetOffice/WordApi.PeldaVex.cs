// Stand-in for Word as an add-in sees it: the application object Word hands over, its active document and its printer.
using System.IO;

namespace NetOffice.WordApi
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

        public Document ActiveDocument { get; internal set; }

        public void PrintOut(object Background)
        {
            ActiveDocument.PageSetup.Package.PrintTo(ActivePrinter);
        }
    }

    public partial class Documents
    {
        /// <summary>
        /// Opens the file and makes it the active document.
        /// </summary>
        public Document Open(string FileName)
        {
            Document document = Open((object)FileName);
            document.FullName = Path.GetFullPath(FileName);
            return Application.ActiveDocument = document;
        }
    }

    public partial class Document
    {
        public string FullName { get; internal set; }
    }
}
