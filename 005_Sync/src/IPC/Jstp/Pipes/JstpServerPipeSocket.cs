/*
 * Provides the server end of the named pipe. Receive waits for a client, reads until that client
 * closes its end, and disconnects so the same pipe instance can accept the next client. It returns
 * the received text as one message. OnClose drains any connected client where the platform allows
 * it, then releases the reader and the pipe.
 */
using System;
using System.IO;
using System.IO.Pipes;
using Nano.Ext.Logs;
using Sync.Common;

namespace Sync.IPC.Jstp.Pipes
{
	public class JstpServerPipeSocket : JstpPipeSocket , IIJstpServerSocket
	{
		private NamedPipeServerStream m_pipe;
		private StreamReader m_reader;
		public JstpServerPipeSocket(string name, int maxInstanceCount= 1) : base( name )
		{
			m_pipe = Create(name, maxInstanceCount);
			m_reader = new StreamReader (m_pipe);
		}
		public string Receive()
		{
			try{
				WaitForConnection( m_pipe );
				var data = m_reader.ReadToEnd ();
				Log.ad( "Jstp", " Receive {0} By {1}", data, Name);
				m_pipe.Disconnect ();
				return data;
			}
			catch( Exception ){
				if ( m_pipe.IsConnected)
					m_pipe.Disconnect ();
				return null;
			}
		}
		/// <summary>
		/// Waits with the asynchronous Begin/End pair, since the pipe is opened with
		/// PipeOptions.Asynchronous. It blocks with no timeout until a client connects or the wait
		/// fails. A failure captured in the callback is reported on the calling thread through
		/// G.Verify.
		/// </summary>
		void WaitForConnection( NamedPipeServerStream pipe )
		{
			var ret = XResult.OK;
			var evt = new System.Threading.AutoResetEvent ( false );
			pipe.BeginWaitForConnection (
				ar => {
					var svr = ar.AsyncState as NamedPipeServerStream;
					try{
						svr.EndWaitForConnection ( ar );
					}
					catch(Exception ex)
					{
						ret = XResult.Parse( ex );
					}
					evt.Set ();
				}, pipe );
			evt.WaitOne ();
			evt.Close ();
			G.Verify ( ret );
		}
		protected override void OnClose()
		{
			if (m_pipe.IsConnected) {
				// Mono has no pipe drain on Unix; the pipe is disposed right after anyway.
				try{
					m_pipe.WaitForPipeDrain ();
				}
				catch( PlatformNotSupportedException ){
				}
			}
			if ( m_reader != null) {
				m_reader.Close ();
				m_reader = null;
			}
			m_pipe.Dispose ();
		}
		private static NamedPipeServerStream Create(string name, int maxInstanceCount)
		{
			return new NamedPipeServerStream( name,
				PipeDirection.InOut, maxInstanceCount,
				PipeTransmissionMode.Byte, PipeOptions.Asynchronous );
		}
		/// <summary>
		/// The pipe already exists from the constructor, so binding has nothing to do.
		/// </summary>
		public bool Bind()
		{
			return true;
		}
	}
}
