// Stand-in for Excel as the office monitor drives it: the applications this process started, their open workbooks and the windows a user closes them by.
using System.Collections.Generic;
using System.IO;

namespace NetOffice.ExcelApi
{
    public partial class Application
    {
        static readonly List<Application> instances = new List<Application>();

        public Application(ICOMObject replacedObject) : base(null, null)
        {
            lock (instances) instances.Add(this);
        }

        public static Application[] GetActiveInstances()
        {
            lock (instances) return instances.ToArray();
        }

        public Window ActiveWindow { get { return new Window { Workbooks = Workbooks, Workbook = Workbooks.Active }; } }
    }

    public partial class Workbooks : OpenedCollection<Workbook>
    {
        /// <summary>
        /// Opens the file as the active workbook; it stays open until its window is closed.
        /// </summary>
        public Workbook Open(string Filename, bool UpdateLinks, bool ReadOnly)
        {
            Workbook workbook = Open(Filename);
            Opened.Add(workbook);
            return workbook;
        }
    }

    public partial class Workbook
    {
        public string Name { get { return Path.GetFileName(FullName); } }
    }

    public partial class Window
    {
        internal Workbooks Workbooks;
        internal Workbook Workbook;

        /// <summary>
        /// Closing the window closes its workbook, as a user does.
        /// </summary>
        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            Workbooks.Opened.Remove(Workbook);
        }
    }
}
