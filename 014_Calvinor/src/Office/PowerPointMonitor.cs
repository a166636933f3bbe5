using Nano.Ext.Logs;
using NetOffice.PowerPointApi;
using System;
using Ppt = NetOffice.PowerPointApi;
namespace Calvinor.Office
{
    /// <summary>
    /// Watches one presentation in an office application. It follows the same polling and
    /// close-reporting rules as the spreadsheet monitor.
    /// </summary>
    internal class PowerPointMonitor : OfficeMonitor
    {
        private Ppt.Application App;
        private Ppt.Presentations WorkBranch;
        private Ppt.Presentation Doc;
        private FileCloseCallBack Callback;
        private bool IsWps;
        private bool isOpen;
        private string ID { get; set; }
        public string Path { get; set; }

        public PowerPointMonitor(string id, FileCloseCallBack callback)
        {
            IsWps = true;
            Callback = callback;
            ID = id;
            isOpen = false;
        }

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
        /// Unlike the spreadsheet monitor, a failure of Count here counts as closed, so an
        /// unreachable application fires the close callback.
        /// </summary>
        private bool DoCheck()
        {
            try
            {
                foreach (Ppt.Presentation book in WorkBranch)
                {
                    if (book.FullName == Path)
                    {
                        Doc = book;
                        return true;
                    }
                }
                return false;
            }
            catch (Exception e1)
            {
                try
                {
                    if (WorkBranch.Count > 0)
                        return true;
                    Nano.Ext.Logs.Log.e("[check ppt failed]: {0}", e1);
                    return false;
                }
                catch (Exception)
                {
                    return false;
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
                Doc.Close();
                isOpen = false;
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[close ppt failed]: {0}", e);
                isOpen = false;
            }
        }

        /// <summary>
        /// A presentation that is already open is brought to the front; Doc was set when it was
        /// found.
        /// </summary>
        public bool openFile(string path, bool readOnly)
        {
            try
            {
                isOpen = false;
                if (CheckFileIsOpen(path))
                {
                    App.Visible = NetOffice.OfficeApi.Enums.MsoTriState.msoTrue;
                    App.Activate();
                    return true;
                }
                OpenApp();
                if (App == null)
                    return false;
                WorkBranch = App.Presentations;
                Doc = WorkBranch.Open(path, readOnly, false);
                App.Visible = NetOffice.OfficeApi.Enums.MsoTriState.msoTrue;
                App.Activate();
                Path = path;
                isOpen = true;
                return true;
            }
            catch (Exception)
            {
                try
                {
                    // Quits the application only when it has no presentations left open.
                    if (WorkBranch.Count == 0)
                        App?.Quit();
                }
                catch (Exception ex)
                {
                    Nano.Ext.Logs.Log.e("[open ppt failed]: {0}", ex);
                    App?.Quit();
                }
                return false;
            }
        }

        private void OpenApp()
        {
            try
            {
                // WPS presentation ProgID first, then PowerPoint.
                App = new Ppt.Application(new NetOffice.COMObject("kwpp.Application"));
                if (App != null)
                    IsWps = true;
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[open ppt app failed]: {0}", e);
                try
                {
                    App = new Ppt.Application(new NetOffice.COMObject("PowerPoint.Application"));
                    if (App != null)
                        IsWps = false;
                }
                catch (Exception e1)
                {
                    Nano.Ext.Logs.Log.e("[open ppt app failed]: {0}", e1);
                }
            }
        }

        /// <summary>
        /// Finds the running instance that holds Path and keeps it as App for polling.
        /// </summary>
        private bool checkFile()
        {
            try
            {

                Ppt.Application[] apps = Ppt.Application.GetActiveInstances();
                foreach (Ppt.Application app in apps)
                {
                    try
                    {
                        WorkBranch = app.Presentations;
                        bool ret = DoCheck();
                        if (ret)
                        {
                            App = app;
                            return true;
                        }
                    }
                    catch (Exception e1)
                    {
                        Nano.Ext.Logs.Log.e("[check ppt file failed]: {0}", e1);
                    }
                }
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[get ppt apps failed]: {0}", e);
            }
            return false;
        }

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
