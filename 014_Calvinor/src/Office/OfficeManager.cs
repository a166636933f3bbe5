using Nano.Ext.Logs;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Threading;

namespace Calvinor.Office
{
    /// <summary>
    /// Signature of the close notification the manager passes on to its owner.
    /// </summary>
    public delegate void DocumentCloseCallback(string id, string path);

    /// <summary>
    /// Keeps one monitor per opened file and polls them all on a background thread. ListMonitor is
    /// read by that thread while other calls add and remove entries, with no lock.
    /// </summary>
    internal class OfficeManager
    {
        /// <summary>
        /// Suffix lists are matched without regard to case. The order of checks is Word,
        /// PowerPoint, Excel, then text.
        /// </summary>
        public static string[] WORD_SUFFIX = new string[8] {
            "docx",
            "doc",
            "wps",
            "docm",
            "dotx",
            "dotm",
            "dot",
            "wpt"
        };
        public static string[] EXCEL_SUFFIX = new string[10] {
            "xls",
            "xlsx",
            "et",
            "xlsm",
            "xlsb",
            "csv",
            "xltx",
            "xltm",
            "xlt",
            "ett"
        };
        public static string[] PPT_SUFFIX = new string[11] {
            "pptx",
            "pptm",
            "ppt",
            "potx",
            "potm",
            "pot",
            "ppsx",
            "ppsm",
            "pps",
            "dps",
            "dpt"
        };
        public static string[] TXT_SUFFIX = new string[3] { "txt", "log", "xml" };
        private List<OfficeMonitor> ListMonitor;
        private bool IsWatching;
        private DocumentCloseCallback Callback;

        /// <summary>
        /// 初始化
        /// </summary>
        public OfficeManager()
        {
            ListMonitor = new List<OfficeMonitor>();
            IsWatching = false;
        }
        /// <summary>
        /// Must be called before any monitor can report a close, because FileClose invokes Callback
        /// directly.
        /// </summary>
        public void Init(DocumentCloseCallback callback)
        {
            Callback = callback;
            IsWatching = true;
            Start();
        }

        /// <summary>
        /// 开始检测
        /// </summary>
        public void Start()
        {
            // A foreground thread, so it keeps the process alive until Stop clears IsWatching.
            Thread t = new Thread(new ThreadStart(Loop));
            t.Start();
        }

        /// <summary>
        /// 停止检测
        /// </summary>
        public void Stop()
        {
            IsWatching = false;
        }

        private void Loop()
        {
            while (IsWatching)
            {
                // The outer catch also catches a changed-collection error from foreach. In that
                // case Sleep is skipped and the loop retries at once.
                try
                {

                    foreach (OfficeMonitor monitor in ListMonitor)
                    {
                        try
                        {
                            monitor.CheckFile();
                        }
                        catch (Exception e)
                        {
                            Log.e("[office loop failed]: {0}", e);
                        }
                    }
                    Thread.Sleep(3000);
                }
                catch (Exception e)
                {
                    Log.e("[list office monitor failed]: {0}", e);
                }
            }
        }

        /// <summary>
        /// 检测是否已经有打开的任务了
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public bool CheckTaskExist(string path, out OfficeMonitor ret)
        {
            ret = null;
            // Compares paths exactly, so the same file with different casing gets a second
            // monitor.
            foreach (OfficeMonitor monitor in ListMonitor)
            {
                if (monitor.GetPath() == path)
                {
                    ret = monitor;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// 添加打开文件
        /// </summary>
        /// <param name="id"></param>
        /// <param name="path"></param>
        /// <returns></returns>
        public bool AddPath(string id, string path, bool readOnly, out JObject data)
        {
            data = new JObject();
            // A known path reuses its monitor and takes on the new id. If reopening throws, the
            // monitor is dropped and a fresh one is created below.
            if (CheckTaskExist(path, out OfficeMonitor ret))
            {
                try
                {
                    ret.SetId(id);
                    if (ret.IsOpen())
                        return true;
                    return ret.openFile(path, readOnly);
                }
                catch (Exception)
                {
                    Log.e("[exist file open failed]: {0}", path);
                    ListMonitor.Remove(ret);
                }
            }
            if (isType(path, WORD_SUFFIX))
            {
                return AddWord(id, path, readOnly);
            }
            else if (isType(path, PPT_SUFFIX))
            {
                return AddPPT(id, path, readOnly);
            }
            else if (isType(path, EXCEL_SUFFIX))
            {
                return AddExcel(id, path, readOnly);
            }
            else if (isType(path, TXT_SUFFIX))
            {
                return AddText(id, path, readOnly, out data);
            }
            Log.e("[not allowed monitor type]: {0}", path);
            return false;
        }

        /// <summary>
        /// The suffix is the text after the last dot. A path with no dot yields the whole path,
        /// which matches no list. Example: "a.B.XLSX" gives "XLSX", which matches "xlsx".
        /// </summary>
        public bool isType(string path, string[] types)
        {
            var ss = path.Split('.');
            string suffix = ss[ss.Length - 1];
            foreach (string t in types)
            {
                if (t.ToLower() == suffix.ToLower())
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// 删除打开文件
        /// </summary>
        /// <param name="id"></param>
        /// <param name="path"></param>
        public void RemovePath(string id, string path, bool closeFile)
        {
            foreach (OfficeMonitor monitor in ListMonitor)
            {
                if (monitor.GetPath() == path)
                {
                    // Returning straight after Remove is what keeps this foreach from failing on
                    // the changed list.
                    ListMonitor.Remove(monitor);
                    if (closeFile)
                    {
                        monitor.CloseFile();
                    }
                    return;
                }
            }
        }

        /// <summary>
        /// 检测是否打开
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public bool CheckFileIsOpen(string path, string info)
        {
            try
            {
                // A monitor created here gets an empty id and is only tracked if the file is found
                // open. Unknown suffixes throw and return false.
                OfficeMonitor monitor = GetMonitor("", path);
                bool ret = monitor.CheckFileIsOpen(path);
                if (ret && !ListMonitor.Contains(monitor))
                {
                    ListMonitor.Add(monitor);
                }
                return ret;
            }
            catch (Exception e)
            {
                Log.e("[office check file open]: {0}", e);
                return false;
            }
        }

        /// <summary>
        /// 获取对应monitor
        /// </summary>
        /// <param name="id"></param>
        /// <param name="path"></param>
        /// <returns></returns>
        public OfficeMonitor GetMonitor(string id, string path)
        {
            if (CheckTaskExist(path, out OfficeMonitor ret))
            {
                return ret;
            }
            else if (isType(path, WORD_SUFFIX))
            {
                return new WordMonitor(id, new FileCloseCallBack(FileClose));
            }
            else if (isType(path, PPT_SUFFIX))
            {
                return new PowerPointMonitor(id, new FileCloseCallBack(FileClose));
            }
            else if (isType(path, EXCEL_SUFFIX))
            {
                return new ExcelMonitor(id, new FileCloseCallBack(FileClose));
            }
            else if (isType(path, TXT_SUFFIX))
            {
                return new TxtMonitor(id, path, new FileCloseCallBack(FileClose));
            }
            throw new NotImplementedException();
        }

        /// <summary>
        /// 添加word
        /// </summary>
        /// <param name="id"></param>
        /// <param name="path"></param>
        /// <returns></returns>
        public bool AddWord(string id, string path, bool readOnly)
        {
            OfficeMonitor monitor = new WordMonitor(id, new FileCloseCallBack(FileClose));
            if (monitor.openFile(path, readOnly))
            {
                ListMonitor.Add(monitor);
                return true;
            }
            Log.e("[add word failed]: {0}", path);
            return false;
        }

        /// <summary>
        /// 添加ppt
        /// </summary>
        /// <param name="id"></param>
        /// <param name="path"></param>
        /// <returns></returns>
        public bool AddPPT(string id, string path, bool readOnly)
        {
            OfficeMonitor monitor = new PowerPointMonitor(id, new FileCloseCallBack(FileClose));
            if (monitor.openFile(path, readOnly))
            {
                ListMonitor.Add(monitor);
                return true;
            }
            Log.e("[add ppt failed]: {0}", path);
            return false;
        }

        /// <summary>
        /// 添加excel
        /// </summary>
        /// <param name="id"></param>
        /// <param name="path"></param>
        /// <param name="readOnly"></param>
        /// <returns></returns>
        public bool AddExcel(string id, string path, bool readOnly)
        {
            OfficeMonitor monitor = new ExcelMonitor(id, new FileCloseCallBack(FileClose));
            if (monitor.openFile(path, readOnly))
            {
                ListMonitor.Add(monitor);
                return true;
            }
            Log.e("[add excel failed]: {0}", path);
            return false;
        }

        public bool AddText(string id, string path, bool readOnly, out JObject data)
        {
            data = new JObject();
            TxtMonitor monitor = new TxtMonitor(id, path, new FileCloseCallBack(FileClose));
            if (monitor.openFile(path, readOnly))
            {

                // The process id of the text viewer is sent back to the caller in data.
                data["pid"] = monitor.Pid;
                ListMonitor.Add(monitor);
                return true;
            }
            Log.e("[add excel failed]: {0}", path);
            return false;
        }

        /// <summary>
        /// 文件被关闭之后步骤
        /// </summary>
        /// <param name="id"></param>
        /// <param name="path"></param>
        private void FileClose(string id, string path)
        {
            Callback(id, path);
        }
    }
}
