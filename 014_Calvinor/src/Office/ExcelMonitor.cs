using Nano.Ext.Logs;
using NetOffice.ExcelApi;
using System;
using Excel = NetOffice.ExcelApi;
namespace Calvinor.Office
{
    /// <summary>
    /// Watches one spreadsheet in an office application. Once a monitor finds its workbook gone,
    /// every later CheckFile call reports the close again, until the manager removes the monitor.
    /// </summary>
    internal class ExcelMonitor : OfficeMonitor
    {
        private Excel.Application App;
        private Excel.Workbooks WorkBranch;
        private Excel.Workbook Book;
        private FileCloseCallBack Callback;
        private bool IsWps;
        private bool isOpen;
        private string ID { get; set; }
        public string Path { get; set; }

        public ExcelMonitor(string id, FileCloseCallBack callback)
        {
            IsWps = true;
            Callback = callback;
            ID = id;
            isOpen = false;
        }

        /// <summary>
        /// Called from the manager's polling thread about every three seconds. Every poll that does
        /// not find the workbook fires the callback, so a single close is reported more than once.
        /// </summary>
        public void CheckFile()
        {
            if (!DoCheck())
            {
                isOpen = false;
                Callback(ID, Path);
            }
            else
                isOpen = true;
        }

        /// <summary>
        /// Returns true when the workbook whose FullName equals Path is in WorkBranch, and keeps it
        /// as Book. The comparison is case-sensitive here, unlike the Word monitor.
        /// </summary>
        private bool DoCheck()
        {
            try
            {
                foreach (Excel.Workbook book in WorkBranch)
                {
                    if (book.FullName == Path)
                    {
                        Book = book;
                        return true;
                    }
                }
                return false;
            }
            catch (Exception e1)
            {
                // If enumeration throws, any open workbook counts as "still open". When even Count
                // throws, the file is also kept as open, so a busy or hung application never
                // raises a close.
                try
                {
                    if (WorkBranch.Count > 0)
                        return true;
                    Nano.Ext.Logs.Log.e("[check excel failed]: {0}", e1);
                    return false;
                }
                catch (Exception)
                {
                    return true;
                }
            }
        }

        public string GetPath()
        {
            return Path;
        }

        public void CloseFile()
        {
            try
            {
                Book.Close();
                isOpen = false;
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[close file failed]: {0}", e);
            }
        }

        public bool openFile(string path, bool readOnly)
        {
            try
            {
                isOpen = false;
                Nano.Ext.Logs.Log.d("[open excel path]: {0}", path);
                // An instance already running with this file is reused. Only the window is shown;
                // Book was set when the file was found.
                if (CheckFileIsOpen(path))
                {
                    App.Visible = true;
                    return true;
                }
                OpenApp();
                if (App == null)
                    return false;
                foreach (Excel.Workbook book in App.Workbooks)
                {
                    if (path == book.FullName)
                    {
                        Path = path;
                        App.Visible = true;
                        Book = book;
                        return true;
                    }
                }
                // WorkBranch must be set before Open, because DoCheck and the failure handler both
                // read it.
                WorkBranch = App.Workbooks;
                Book = WorkBranch.Open(path, false, readOnly);
                App.Visible = true;
                Path = path;
                isOpen = true;
                return true;
            }
            catch (Exception)
            {
                try
                {
                    // Quits the application only if it holds no workbooks, so other open workbooks
                    // are not closed. If WorkBranch is still null, the inner catch quits it
                    // anyway.
                    if (WorkBranch.Count == 0)
                        App?.Quit();
                }
                catch (Exception ex)
                {
                    Nano.Ext.Logs.Log.e("[open excel failed]: {0}", ex);
                    App?.Quit();
                }
                return false;
            }
        }

        private void OpenApp()
        {
            try
            {
                // Tries the WPS spreadsheet ProgID first and falls back to Excel only when
                // creating it throws.
                App = new Excel.Application(new NetOffice.COMObject("ket.Application"));
                if (App != null)
                    IsWps = true;
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[open excel app failed]: {0}", e);
                try
                {
                    App = new Excel.Application(new NetOffice.COMObject("Excel.Application"));
                    if (App != null)
                        IsWps = false;
                }
                catch (Exception e1)
                {
                    Nano.Ext.Logs.Log.e("[open excel app failed]: {0}", e1);
                }
            }
        }

        /// <summary>
        /// Scans every running spreadsheet instance for Path. On a match it keeps that instance's
        /// WorkBranch and App for later polling. WorkBranch is left pointing at the last instance
        /// scanned even when nothing matched.
        /// </summary>
        private bool checkFile()
        {
            try
            {
                Excel.Application[] apps = Excel.Application.GetActiveInstances();
                foreach (Excel.Application app in apps)
                {
                    try
                    {
                        WorkBranch = app.Workbooks;
                        bool ret = DoCheck();
                        if (ret)
                        {
                            App = app;
                            return true;
                        }
                    }
                    catch (Exception e1)
                    {
                        Nano.Ext.Logs.Log.e("[check excel file failed]: {0}", e1);
                    }
                }
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[get excel apps failed]: {0}", e);
            }
            return false;
        }

        /// <summary>
        /// Sets Path before scanning, because checkFile and DoCheck compare against it.
        /// </summary>
        public bool CheckFileIsOpen(string path)
        {
            Path = path;
            bool ret = checkFile();
            if (ret)
            {
                isOpen = true;
            }
            else
                isOpen = false;
            return ret;
        }

        public bool IsOpen()
        {
            return isOpen;
        }

        public void SetId(string id)
        {
            ID = id;
        }
    }
}
