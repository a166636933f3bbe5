/*
 * Represents one end of a JSTP exchange: it sends JSON text through a client socket and lets the
 * calling thread block in Wait until a receiver thread stores the reply. m_lifeMetux guards Data
 * and carries the Monitor signal between Receive or Over and Wait.
 */
using System.Threading;
using Nano.Json;
using Nano.Json.Ext;

namespace Sync.IPC.Jstp
{
	public class JstpConnection 
	{
		public string Id{ get; }
		public JstpHost Host { get; }
		public JNode Data {get;protected set; }
		public IJstpClientSocket Socket { get; }
		private  object m_lifeMetux = new object();

		public JstpConnection (JstpHost host, IJstpClientSocket socket, string id)
		{
			Id = id;
			Host = host;
			Socket = socket;
			Data = JNode.Undefined;
		}

		public bool Connect(int timeout)
		{
			return Socket.Connect ( timeout );
		}

		public void Send(JNode data)
		{
			string dt = data.Dump ();
			Socket.Send ( dt );
		}

		public  bool Wait(int timeout)
		{
			lock (m_lifeMetux) {
				// Data starts Undefined, so a reply stored before Wait is called is still seen. A
				// timeout of 0 or less checks once without blocking.
				if (Data.IsUndefined) {
					if ( timeout > 0)
						Monitor.Wait (m_lifeMetux, timeout);
				}
				return !Data.IsUndefined;
			}
		}

		//此函数为受控程序调用
		//当对方的响应请求到达时来到此函数
		public void Receive(JNode data)
		{
			lock(m_lifeMetux)
			{
				Data = data;
				Monitor.PulseAll (m_lifeMetux);
			}
		}
		//此函数为受控程序调用.
		//受控程序将主动关闭连接
		public void Over(string from)
		{
			lock (m_lifeMetux) {
				// Stores a synthetic "over" node so that a thread blocked in Wait wakes with a
				// result instead of running to its timeout.
				Data = JNode.Create(new { type = "over" });
				Monitor.PulseAll (m_lifeMetux);
			}
			Close (false);
		}

		public void Close( bool notify = false )
		{
			if ( notify )
				Host.Close (this);
			Socket.Close ();
		}
	}
}
