/*
 * Sends one UTF-8 text message over TCP. Connect opens a socket to the IPv4 address held in Name
 * and to Port. Send writes the bytes and then closes the socket, so every message needs its own
 * Connect. Close, inherited from the base class, runs OnClose to drop any socket still open.
 */
using System;
using System.IO;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Serialization.Json;

using Nano.Ext.Logs;
using Sync.IPC.Jstp;
using Nano.Ext.Error;

namespace Sync.Common.IPC.Jstp.Sockets
{
    internal class JstpBSDClientSocket : JstpBSDSocket, IJstpClientSocket
    {
        private Socket m_pipe;
        /// <summary>
        /// Only Send takes this lock.
        /// </summary>
        private object m_pipeMetux = new object();

        public JstpBSDClientSocket(string host, int port)
            : base(host, port)
        {
            this.Name = host;
        }

        #region IJstpClientSocket

        /// <summary>
        /// 1. 上层已验证开始往此管道发送数据
        /// 2. 底层操作需验证
        /// 3. 要么抛出异常，要么操作成功
        /// </summary>
        /// <param name="data"></param>
        public void Send(string data)
        {
            lock (m_pipeMetux)
            {
                //0. 验证
                G.Verify(m_pipe != null, JstpStat.JSTP_ERR_NOT_CONNECTED);
                //1. 发送数据
				Log.ad("Jstp", " Send {0} To {1} : {2}", data, this.Name, this.Port);
                byte[] buffer = Encoding.UTF8.GetBytes(data);
                // Closing right after sending marks the end of the message, because the server
                // reads until the connection ends.
                m_pipe.Send(buffer, buffer.Length, SocketFlags.None);
                m_pipe.Close();
                // Clearing the field means the next Send finds no socket until Connect runs again.
                m_pipe = null;
            }
        }

        public bool Connect(int timeout)
        {
            try
            {
                // A socket left over from an earlier Connect without a Send is reused here.
                if (m_pipe == null)
                    m_pipe = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);

                // Name must be a literal IP address. A host name makes Parse throw, which lands in
                // the catch and returns false.
                IPAddress ipAddress = IPAddress.Parse(this.Name);
                IPEndPoint ipEndpoint = new IPEndPoint(ipAddress, this.Port);
                m_pipe.Connect(ipEndpoint);
                return true;
            }
            catch (Exception e)
            {
                // On failure the socket is closed and dropped, so a retry starts with a fresh
                // socket.
                if (m_pipe != null)
                    m_pipe.Close();
                m_pipe = null;
				Log.w(e, "[Jstp] Connect {0} : {1} Failed", this.Name, this.Port);
                return false;
            }
        }
        #endregion

        protected override void OnClose()
        {
            if (m_pipe != null)
                m_pipe.Close();
            m_pipe = null;
        }
    }
}
