/*
 * Message is a one-shot request envelope: a name and an optional payload go to a handler thread,
 * and that thread calls Notify with a result to release any thread blocked in Wait. Handled and
 * Ret change together under a private lock. ErrorMessage holds constants with user-facing error
 * text.
 */
using System.Net.Sockets;
using System.Threading;

namespace Sync.Common
{
    internal class ErrorMessage
    {
        public const string REMOTE_ROOT_PATH_NOT_FIND = "找不到云端同步目录，同步已停止";
        public const string LERR_DATA_NOT_MATCHED = "本地同步配置已被修改，同步失效";
    }

    public class Message
    {
        object m_metux;

        public string What { get; }
        public object Data { get; }

        public XResult Ret { get; private set; }
        public bool Handled { get; private set; }

        public Message(string what, object data = null)
        {
            this.What = what;
            this.Data = data;

            this.Handled = false;
            this.m_metux = new object();
            this.Ret = XResult.OK;
        }

        /// <summary>
        /// Only the first call has any effect. Later calls keep the first result, so a dispatcher
        /// further along a chain cannot overwrite it.
        /// </summary>
        public void Notify(XResult ret)
        {
            lock (m_metux)
            {
                if (!Handled)
                {
                    Handled = true;
                    Ret = ret;
                    Monitor.PulseAll(m_metux);
                }
            }
        }

        public void Wait()
        {
            lock (m_metux)
            {
                if (!Handled)
                {
                    Monitor.Wait(m_metux);
                }
            }
        }

        /// <summary>
        /// Returns after timeout milliseconds even if no result has arrived, so the caller has to
        /// check Handled to tell which of the two happened.
        /// </summary>
        public void Wait(int timeout)
        {
            lock (m_metux)
            {
                if (!Handled)
                {
                    Monitor.Wait(m_metux, timeout);
                }
            }
        }
    }
}
