// Stand-in for PowerPoint as an add-in sees it: the application object PowerPoint hands over, its version, its active presentation and that presentation's saving and command bars.
using System;
using System.IO;
using System.Runtime.InteropServices;
using NetOffice.OfficeApi;
using NetOffice.OfficeApi.Enums;

namespace NetOffice.PowerPointApi.Tools
{
    public class COMAddin : NetOffice.Tools.COMAddinBase
    {
    }
}

namespace NetOffice.PowerPointApi
{
    public partial class _Application : COMObject
    {
        public _Application() : base(null, null) { }

        public _Application(COMObject parentObject, object comProxy) : base(parentObject, comProxy) { }
    }

    public partial class Application : _Application
    {
        string version = Environment.GetEnvironmentVariable("OFFICE_VERSION") ?? "16.0";

        public Application(COMObject parentObject, object comProxy) : base(parentObject, comProxy) { }

        /// <summary>
        /// "16.0" unless OFFICE_VERSION names another, e.g. "12.0" for PowerPoint 2007.
        /// </summary>
        public string Version
        {
            get { return ((Application)UnderlyingObject).version; }
            set { ((Application)UnderlyingObject).version = value; }
        }

        /// <summary>
        /// As in PowerPoint, asking for it with no presentation open throws.
        /// </summary>
        public Presentation ActivePresentation
        {
            get
            {
                Presentations presentations = ((Application)UnderlyingObject).Presentations;
                if (presentations.Active == null || !presentations.Opened.Contains(presentations.Active))
                    throw new COMException("No presentation is open.");
                return presentations.Active;
            }
        }
    }

    public partial class Presentations
    {
        public Presentation Open(string FileName)
        {
            return Open(FileName, false, false);
        }
    }

    public partial class Presentation
    {
        public MsoTriState Saved { get; set; } = MsoTriState.msoTrue;

        public CommandBars CommandBars { get; } = new CommandBars();

        /// <summary>
        /// Writes the presentation to its file; the stand-in holds no edits, so the file is
        /// written again as it is.
        /// </summary>
        public void Save()
        {
            File.WriteAllBytes(FullName, File.ReadAllBytes(FullName));
            Saved = MsoTriState.msoTrue;
        }
    }
}
