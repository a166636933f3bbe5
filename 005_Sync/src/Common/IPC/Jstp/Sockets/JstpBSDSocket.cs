/*
 * Base for the Jstp TCP sockets. It holds the host text and port, and makes Close idempotent by
 * running the subclass's OnClose at most once under a lock and then setting IsClosed. Subclasses
 * override OnClose to release their own sockets.
 */
using Nano.Ext.Error;
using Sync.IPC.Jstp;

namespace Sync.Common.IPC.Jstp.Sockets
{
    /// <summary>
    /// 客户端与服务器端连接流程：
    /// 1.服务器端Create socket,bind，listen
    /// 2.客户端Create socket,connect， send， receive
    /// 3.服务器端accept，receive， send
    /// 4.客户端close socket
    /// 5.服务器端close socket
    /// </summary>
    public class JstpBSDSocket : IJstpSocket
    {
        public string Name
        {
            get;
            protected set;
        }

        public int Port
        {
            get;
            protected set;
        }

        public bool IsClosed
        {
            get;
            private set;
        }

        private object m_lifeMetux;

        public JstpBSDSocket(string host, int port)
        {
            this.Name = host;
            this.Port = port;
            this.IsClosed = false;
            m_lifeMetux = new object();
        }

        #region IJstpSocket

        public void Close()
        {
            lock (m_lifeMetux)
            {
                // A second Close finds IsClosed set and does nothing. If OnClose throws, IsClosed
                // stays false, so a later Close tries again.
                if (!IsClosed)
                {
                    OnClose();
                    IsClosed = true;
                }
            }
        }
        #endregion

        protected virtual void OnClose()
        {

        }
    }
}
