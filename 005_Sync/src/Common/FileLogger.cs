/*
 * Writes each message as a time-stamped line to a UTF-8 text file named after the message type,
 * inside the directory given to the constructor. Before every append, Output opens the file once
 * to check its size. Past the limit, DivisionFile keeps only the last half of the limit. A lock on
 * the logger stops one thread's trim and append from interleaving with another's.
 */
using System;
using System.IO;
using System.Text;
using System.Diagnostics;
using Nano.Ext.Logs;
using Nano.Ext.Extension;
using Nano.Ext.Base;

namespace Sync.Common
{
    public class FileLogger : BaseLogger
    {
        private string m_logPath;
        public string Path
        {
            get { return m_logPath; }
        }

        const long MBIT = 1048576;
        /// <summary>
        /// 8 * 1048576 = 8388608 bytes. A trim keeps 4194304 of them.
        /// </summary>
        private long m_limitedSize = 8 * MBIT;

        public FileLogger(string path)
        {
            m_logPath = path;
        }

        private void writeToFile(StreamWriter sw, string msg)
        {
            DateTime time = DateTime.Now;
            // The stamp holds a two-digit year, month, day, and the time down to ten-thousandths
            // of a second.
            string log = string.Format("{0:yy-MM-dd HH:mm:ss.ffff}: {1}", time, msg);
            sw.WriteLine(log);
            sw.Flush();
        }

        private FileStream CreateStream(string action, bool append)
        {
            FileShare fs = FileShare.Read | FileShare.Write | FileShare.Delete;
            FileAccess fa = FileAccess.ReadWrite;
            FileMode fm = FileMode.OpenOrCreate;
            if (append)
            {
                fa = FileAccess.Write;
                // OpenOrCreate (4) ORed with Append (6) gives 6, which is Append itself. Append
                // allows only Write access, which is why the access is switched just above.
                fm |= FileMode.Append;
            }
            string path = CombinePath(action);
            return new FileStream(path, fm, fa, fs);
        }

        private string CombinePath(string action)
        {
            return XPath.Combine(m_logPath, action + ".txt");
        }

        /// <summary>
        /// 将超过限制的日志文件缩小到指定长度,操作并不会导致冲突，直接写入限制大小的一半
        /// </summary>
        /// <param name="fs"></param>
        /// <param name="limitedSize"></param>
        private void DivisionFile(System.IO.FileStream fs, long limitedSize)
        {
            try
            {
                if (fs.Length < limitedSize) return;

                long tailSize = limitedSize / 2;

                long offset = fs.Length - tailSize;//以缩小为限制大小的一半为目的
                // The one extra byte holds the newline written after the kept tail.
                byte[] buffer = new byte[tailSize + 1];//预留一个回车
                fs.Seek(offset, SeekOrigin.Begin);
                int roffset = fs.Read(buffer, 0, (int)tailSize);
                // After a short read the file is left untouched rather than rewritten with a
                // partial tail.
                if (roffset != tailSize) return;

                buffer[roffset] = (byte)'\n';
                // Example: with a limit of 8388608 and a 9000000-byte file, reading starts at
                // offset 4805696. The file is then cut to zero and refilled with 4194304 bytes
                // plus the newline.
                fs.SetLength(0);
                fs.Seek(0, SeekOrigin.Begin);
                fs.Write(buffer, 0, roffset + 1);
                fs.Flush();
            }
            catch (Exception e)
            {
                string msg = e == null ? "error" : e.Message;
                Debug.WriteLine("[FileLogger.DivisionFile] {0}", msg);
            }
        }

        protected override void Output(string type, string message)
        {
            lock (this)
            {
                try
                {
                    using (FileStream fs = CreateStream(type, false))//验证是否需要裁减
                    {
                        // Trimming happens in its own stream before the append stream is opened,
                        // so the append always lands after the shortened content.
                        if (fs.Length > m_limitedSize)
                            DivisionFile(fs, m_limitedSize);
                    }

                    using (FileStream afs = CreateStream(type, true))//文件追加的
                    {
                        using (StreamWriter sw = new StreamWriter(afs, System.Text.Encoding.UTF8))
                        {
                            writeToFile(sw, message);
                        }
                    }
                }
                catch (Exception e)
                {
                    // All failures end here and go to the console, so logging never throws into
                    // the caller.
                    Console.WriteLine("log faild:{0}:{1}", e.Message, e.StackTrace.ToString());
                }
            }
        }
    }
}
