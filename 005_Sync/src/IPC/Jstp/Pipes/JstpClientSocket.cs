/*
 * Provides the client end of a local, outbound-only named pipe, where each connection carries
 * exactly one message. Send writes the text, closes the pipe to mark the end of the message, and
 * clears m_pipe. The next Connect then creates a new pipe.
 */
using System;
using System.IO;
using System.IO.Pipes;
using Nano.Ext.Logs;
using Sync.Common;


namespace Sync.IPC.Jstp.Pipes
{
	class JstpClientSocket : JstpPipeSocket, IJstpClientSocket
	{
		public JstpClientSocket(string name) : base( name )
		{
			Name = name;
		}
		private NamedPipeClientStream m_pipe;
		private object m_pipeMetux = new object();
		public void Send(string data)
		{
			lock (m_pipeMetux) {
				G.Verify ( m_pipe != null, "JSTP_ERR_NOT_CONNECTED");
				Log.ad( "Jstp", " Send {0} To {1}", data, Name);
				// Closing the writer also closes the pipe, and that end of stream is what lets the
				// server's ReadToEnd return.
				using (var writer = new StreamWriter (m_pipe)) {
					writer.Write ( data );
					writer.Flush ();
					writer.Close ();
				}
				m_pipe = null;
			}
		}

		/// <summary>
		/// Reuses a pipe left from an earlier call if one exists. Any failure disposes it and
		/// returns false instead of throwing.
		/// </summary>
		public bool Connect(int timeout )
		{
			try{
				if ( m_pipe == null)
					m_pipe = new NamedPipeClientStream (".", Name, PipeDirection.Out);
				m_pipe.Connect ( timeout );
				return m_pipe.IsConnected;
			}
			catch(Exception ex){
				if ( m_pipe != null)
					m_pipe.Dispose ();
				m_pipe = null;
				Log.w( ex,  "[Jstp] Connect {0} Failed", Name );
				return false;
			}
		}
		protected override void OnClose()
		{
			if ( m_pipe != null)
				m_pipe.Dispose ();
			m_pipe = null;
		}
	}
}
