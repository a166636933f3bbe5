// Stand-in for Excel as an add-in sees it: its version, the sheet events a user's double-click or typing raises, and the active workbook's saving and command bars.
using System;
using NetOffice.OfficeApi;

namespace NetOffice.ExcelApi.Tools
{
    public class COMAddin : NetOffice.Tools.COMAddinBase
    {
    }
}

namespace NetOffice.ExcelApi
{
    public delegate void Application_SheetBeforeDoubleClickEventHandler(object Sh, Range Target, ref bool Cancel);
    public delegate void Application_SheetChangeEventHandler(object Sh, Range Target);

    public partial class Application
    {
        string version = Environment.GetEnvironmentVariable("OFFICE_VERSION") ?? "16.0";
        Application_SheetBeforeDoubleClickEventHandler sheetBeforeDoubleClick;
        Application_SheetChangeEventHandler sheetChange;
        readonly CommandBars commandBars = new CommandBars();

        /// <summary>
        /// "16.0" unless OFFICE_VERSION names another, e.g. "12.0" for Excel 2007.
        /// </summary>
        public string Version
        {
            get { return Application.version; }
            set { Application.version = value; }
        }

        // A wrapper's handlers are those of the application it wraps.
        public event Application_SheetBeforeDoubleClickEventHandler SheetBeforeDoubleClickEvent
        {
            add { Application.sheetBeforeDoubleClick += value; }
            remove { Application.sheetBeforeDoubleClick -= value; }
        }

        public event Application_SheetChangeEventHandler SheetChangeEvent
        {
            add { Application.sheetChange += value; }
            remove { Application.sheetChange -= value; }
        }

        /// <summary>
        /// Excel's own command bars, which Excel shows for a workbook that is not embedded.
        /// </summary>
        public CommandBars CommandBars
        {
            get { return Application.commandBars; }
        }

        /// <summary>
        /// Double-clicks the active cell, as a user does.
        /// </summary>
        public void DoubleClick()
        {
            bool cancel = false;
            if (Application.sheetBeforeDoubleClick != null) Application.sheetBeforeDoubleClick(new Worksheet(), new Range(), ref cancel);
        }

        /// <summary>
        /// Types into the active cell, as a user does; the sheet reports the change.
        /// </summary>
        public void SendKeys(object Keys, object Wait = null)
        {
            if (Application.sheetChange != null) Application.sheetChange(new Worksheet(), new Range());
        }
    }

    public partial class Workbook
    {
        public bool Saved { get; set; } = true;

        public CommandBars CommandBars { get; } = new CommandBars();
    }
}
