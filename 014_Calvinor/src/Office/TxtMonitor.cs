using Nano.Ext.Logs;
using System;
using System.Diagnostics;
using System.IO;

namespace Calvinor.Office
{
    /// <summary>
    /// Watches one text file shown in a viewer process. The file counts as closed once that process
    /// has exited; only a viewer this monitor started is known.
    /// </summary>
    internal class TxtMonitor : OfficeMonitor
    {
        /// <summary>
        /// The text viewer and its arguments, {0} being the file.
        /// </summary>
        public static string VIEWER = "xmessage";
        public static string VIEWER_ARGS = "-file \"{0}\"";
        private Process Viewer;
        private FileCloseCallBack Callback;
        private string ID { get; set; }
        public string Path { get; set; }
        public int Pid { get { return Viewer.Id; } }

        public TxtMonitor(string id, string path, FileCloseCallBack callback)
        {
            Callback = callback;
            ID = id;
            Path = path;
        }

        public void CheckFile()
        {
            if (!IsOpen())
                Callback(ID, Path);
        }

        public string GetPath()
        {
            return Path;
        }

        public void CloseFile()
        {
            try
            {
                if (IsOpen())
                    Viewer.Kill();
            }
            catch (Exception e)
            {
                Log.e("[close txt failed]: {0}", e);
            }
        }

        public bool openFile(string path, bool readOnly)
        {
            try
            {
                // as the Office applications do, a missing file is refused
                if (!File.Exists(path))
                    throw new FileNotFoundException(path);
                Viewer = Process.Start(new ProcessStartInfo(VIEWER, string.Format(VIEWER_ARGS, path)) { UseShellExecute = false });
                Path = path;
                return true;
            }
            catch (Exception e)
            {
                Log.e("[open txt failed]: {0}", e);
                return false;
            }
        }

        public bool CheckFileIsOpen(string path)
        {
            return path == Path && IsOpen();
        }

        public bool IsOpen()
        {
            return Viewer != null && !Viewer.HasExited;
        }

        public void SetId(string id)
        {
            ID = id;
        }
    }
}
