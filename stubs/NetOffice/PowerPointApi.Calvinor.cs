// Stand-in for PowerPoint as the office monitor drives it: the applications this process started, their open presentations and the windows a user closes them by.
using NetOffice.OfficeApi.Enums;
using System.Collections.Generic;
using System.IO;

namespace NetOffice.PowerPointApi
{
    public partial class Application
    {
        static readonly List<Application> instances = new List<Application>();

        public Application() { }

        public Application(ICOMObject replacedObject)
        {
            lock (instances) instances.Add(this);
        }

        public static Application[] GetActiveInstances()
        {
            lock (instances) return instances.ToArray();
        }

        public DocumentWindow ActiveWindow { get { return new DocumentWindow { Presentations = Presentations, Presentation = Presentations.Active }; } }

        public void Activate() { }
    }

    public partial class Presentations : OpenedCollection<Presentation>
    {
        internal Presentation Active;

        /// <summary>
        /// Opens the file as the active presentation; it stays open until its window is closed.
        /// </summary>
        public Presentation Open(string FileName, bool ReadOnly, bool Untitled)
        {
            Active = Open(FileName, (object)ReadOnly);
            Active.FullName = Path.GetFullPath(FileName);
            Active.ReadOnly = ReadOnly ? MsoTriState.msoTrue : MsoTriState.msoFalse;
            Opened.Add(Active);
            return Active;
        }
    }

    public partial class Presentation
    {
        public string FullName { get; internal set; }

        public MsoTriState ReadOnly { get; internal set; }
    }

    public partial class DocumentWindow
    {
        internal Presentations Presentations;

        public Presentation Presentation { get; internal set; }

        /// <summary>
        /// Closing the window closes its presentation, as a user does.
        /// </summary>
        public void Close()
        {
            Presentations.Opened.Remove(Presentation);
        }
    }
}
