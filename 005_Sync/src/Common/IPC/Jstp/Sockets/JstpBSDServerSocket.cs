/*
 * Receives one UTF-8 message per TCP connection. Bind starts the listener. Each Receive accepts a
 * single client asynchronously and reads until that client closes its side. It blocks on an
 * AutoResetEvent until the callback has stored the text in m_receive. This matches the client
 * socket, which closes right after sending. Close stops the listener.
 */
using System;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Collections.Generic;
using System.Runtime.Serialization.Json;
using System.Linq;

using Nano.Ext.Logs;
using Sync.Common;
using Sync.IPC.Jstp;
using Nano.Ext.Error;

namespace Sync.Common.IPC.Jstp.Sockets
{
	public class JstpBSDServerSocket : JstpBSDSocket, IIJstpServerSocket
    {
        private TcpListener m_socket;
        /// <summary>
        /// Written by the accept callback and read by Receive once the event is set. It is reset to
        /// null before each accept.
        /// </summary>
        private string m_receive;
        private const int MAX_LENGTH = 1024;
        /// <summary>
        /// Set once per accepted connection, whether the read succeeded or failed, so Receive never
        /// waits for a second client.
        /// </summary>
        private AutoResetEvent m_evt;

        /// <summary>
        /// instanceCount is max connections waiting for repsone. default max 
        /// </summary>
        /// <param name="host"></param>
        /// <param name="port"></param>
        /// <param name="maxInstanceCount"></param>
		public JstpBSDServerSocket(string host, int port, int maxInstanceCount = 1)
            : base(host, port)
        {
            // The listener is only created here, not started, so Bind must run before Receive.
            m_socket = Create(host, port, maxInstanceCount);
			m_evt = new AutoResetEvent(false);
        }

        #region IJstpServerSocket

        public string Receive()
        {
            try
            {
                WaitForConnection(m_socket); 
                Log.ad("Jstp", " Receive {0} By {1} : {2}", m_receive != null ? m_receive : "", this.Name, this.Port);
                //^^^^^^^^^^^^^^^^内部IOException服务就没必要退出^^^^^^^^^^^^^
                return m_receive;
            }
            catch (Exception)
            {
                // Errors raised while starting the accept, such as a listener that was never
                // started, return null just as a failed read does.
                return null;
            }
        }

        //对channel里面的数据做判断，确定是不是阻塞的
        private void WaitForConnection(TcpListener pipe)
        {
            // Clearing first makes a failed read return null instead of the previous message.
            m_receive = null;
			m_evt.Reset();
    		m_socket.BeginAcceptTcpClient((ar) =>
    		{
    			TcpListener listener = ar.AsyncState as TcpListener;
    			TcpClient client = null;
    			try
    			{
    				client = listener.EndAcceptTcpClient(ar);
    				var buffer = new List<byte>();
    				//每次只能接收1024个字节
    				for (;;)
    				{
    					byte[] bytes = new byte[MAX_LENGTH];
    					// Each Read blocks until data arrives and returns at most 1024 bytes.
    					int recieveLen = client.GetStream().Read(bytes, 0, MAX_LENGTH);
    					// A read of 0 bytes means the client closed, which ends the message.
    					if (recieveLen == 0)
    					{
    						break;
    					}
    					buffer.AddRange(bytes.Take(recieveLen));
    				}
    				byte[] recieveMsg = buffer.ToArray();
    				// Decoding only after all bytes are collected keeps intact any multi-byte
    				// UTF-8 character that was split across two reads.
    				m_receive = Encoding.UTF8.GetString(recieveMsg);
    			}
    			catch(Exception e)
    			{
    				Log.e("[server receive message failed]: {0}", e.ToString());
    			}
    			finally
    			{
    				if (client != null)
    				{
    					client.Close();
    				}
    			}
    			// Placed after the finally block, this runs both after success and after a logged
    			// read failure.
    			m_evt.Set();
    		}, m_socket);
            //HOLD: 等待连接到来，并接受数据
			m_evt.WaitOne();
        }

        #endregion

        protected override void OnClose()
        {
			
            if (m_socket.Pending())
            {
                m_socket.Stop();
            }
            m_socket.Stop();
        }

        private static TcpListener Create(string host, int port, int maxInstanceCount)
        {
            IPAddress ipAddress = IPAddress.Parse(host);
            IPEndPoint ipEndpoint = new IPEndPoint(ipAddress, port);
            return new TcpListener(ipEndpoint);
        }

        public bool Bind()
        {
            if (m_socket != null)
            {
				//允许的客户端请求队列的最大长度
                m_socket.Start(10);
                return true;
            }
            return false;
        }
    }
}
