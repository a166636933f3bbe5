using Nano.Ext.Logs;
using NetOffice.WordApi;
using Sync.Common;
using System;
using System.Runtime.InteropServices;
using Word = NetOffice.WordApi;

namespace Calvinor.Office
{
    /// <summary>
    /// Watches one document in an office application. Paths are compared without regard to case
    /// here.
    /// </summary>
    internal class WordMonitor : OfficeMonitor
    {
        private Word.Application App;
        private Word.Documents WorkBranch;
        private Word.Document Doc;
        private FileCloseCallBack Callback;
        private bool IsWps;
        private bool isOpen;

        /// <summary>
        /// Win32 SetForegroundWindow.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SetForegroundWindow")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

        private string ID { get; set; }
        public string Path { get; set; }

        public WordMonitor(string id, FileCloseCallBack callback)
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
        /// A document counts as open when its FullName equals Path, ignoring case. If enumeration
        /// throws, any open document counts as "still open".
        /// </summary>
        private bool DoCheck()
        {
            try
            {
                foreach (Word.Document doc in WorkBranch)
                {
                    if (doc.FullName.ToLower() == Path.ToLower())
                    {
                        return true;
                    }
                }
                return false;
            }
            catch (Exception)
            {
                try
                {
                    if (WorkBranch.Count > 0)
                        return true;
                    return false;
                }
                catch (Exception e1)
                {
                    Nano.Ext.Logs.Log.e("[word check failed]: {0}", e1);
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
                // Cleared before Close, so the monitor reads as closed even if Close throws.
                isOpen = false;
                Doc.Close();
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
                // Unlike the other monitors, isOpen is not reset first. A failed reuse keeps
                // whatever state CheckFileIsOpen set.
                if (CheckFileIsOpen(path))
                {
                    App.Visible = true;
                    App.Activate();
                    // Doc was set by checkFile when the match was found, so the document itself
                    // can be activated.
                    Doc.Activate();
                    return true;
                }
                OpenApp();
                if (App == null)
                    return false;
                WorkBranch = App.Documents;
                Doc = WorkBranch.Open(
                    path,
                    false,
                    readOnly
                );
                App.Visible = true;
                App.Activate();
                Path = path;
                isOpen = true;
                return true;
            }
            catch (Exception)
            {
                try
                {
                    if (WorkBranch.Count == 0)
                        App?.Quit();
                }
                catch (Exception ex)
                {
                    Nano.Ext.Logs.Log.e("[open word failed]: {0}", ex);
                    App?.Quit();
                }
                isOpen = false;
                return false;
            }
        }

        private void OpenApp()
        {
            try
            {
                // WPS writer ProgID first, then Word.
                App = new Word.Application(new NetOffice.COMObject("kwps.Application"));
                if (App != null)
                    IsWps = true;
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[open word app failed]: {0}", e);
                try
                {
                    App = new Word.Application(new NetOffice.COMObject("Word.Application"));
                    if (App != null)
                        IsWps = false;
                }
                catch (Exception e1)
                {
                    Nano.Ext.Logs.Log.e("[open word app failed]: {0}", e1);
                }
            }
        }

        /// <summary>
        /// Searches every running word-processor instance itself rather than through DoCheck, so
        /// that the matched Doc can be recorded too.
        /// </summary>
        private bool checkFile()
        {
            try
            {
                Word.Application[] apps = Word.Application.GetActiveInstances();
                foreach (Word.Application app in apps)
                {
                    try
                    {
                        WorkBranch = app.Documents;
                        foreach (Word.Document doc in WorkBranch)
                        {
                            if (doc.FullName.ToLower() == Path.ToLower())
                            {
                                App = app;
                                Doc = doc;
                                return true;
                            }
                        }
                    }
                    catch (Exception e1)
                    {
                        Nano.Ext.Logs.Log.e("[check word file failed]: {0}", e1);
                    }
                }
            }
            catch (Exception e)
            {
                Nano.Ext.Logs.Log.e("[get word apps failed]: {0}", e);
            }
            return false;
        }

        public bool CheckFileIsOpen(string path)
        {
            Path = path;
            bool ret = checkFile();
            if (ret)
                isOpen = true;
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
