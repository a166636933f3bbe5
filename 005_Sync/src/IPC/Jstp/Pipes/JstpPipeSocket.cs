/*
 * Provides a base socket with a name and a Close that runs OnClose at most once, even when several
 * threads call Close concurrently.
 */
using Sync.Common;

namespace Sync.IPC.Jstp.Pipes
{
	public class JstpPipeSocket : IJstpSocket
	{
		public JstpPipeSocket(string name)
		{
			Name = name;
			IsClosed = false;
			m_lifeMetux = new object ();
		}

		public string Name { get; protected set; }
		public bool IsClosed { get; private set; }
		private object m_lifeMetux;

		public void Close()
		{
			lock (m_lifeMetux) {
				if (!IsClosed) {
					OnClose ();
					IsClosed = true;
				}
			}
		}
		protected virtual void OnClose()
		{
		}
	}
}
