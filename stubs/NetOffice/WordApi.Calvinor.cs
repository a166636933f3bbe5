// Stand-in for Word as the office monitor drives it: the applications this process started, their open documents and the windows a user closes them by.
using System.Collections.Generic;

namespace NetOffice.WordApi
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

        public Window ActiveWindow { get { return new Window { Document = ActiveDocument }; } }

        public void Activate() { }
    }

    public partial class Documents : OpenedCollection<Document>
    {
        /// <summary>
        /// Opens the file as the active document; it stays open until its window is closed.
        /// </summary>
        public Document Open(string FileName, bool ConfirmConversions, bool ReadOnly)
        {
            Document document = Open(FileName);
            Opened.Add(document);
            return document;
        }
    }

    public partial class Document
    {
        public void Activate()
        {
            Application.ActiveDocument = this;
        }
    }

    public partial class Window
    {
        public Document Document { get; internal set; }

        /// <summary>
        /// Closing the window closes its document, as a user does.
        /// </summary>
        public void Close(object SaveChanges = null, object RouteDocument = null)
        {
            Document.Application.Documents.Opened.Remove(Document);
        }
    }
}
