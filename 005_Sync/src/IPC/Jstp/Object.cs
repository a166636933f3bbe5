/*
 * Holds the request and response objects for a JSTP call and JstpServer, a host that serves
 * registered services. A JstpRequest gets a fresh GUID id and serializes itself without a type
 * field. JstpServer listens on Init, closes its socket on Uninit, and passes each incoming request
 * to its services in registration order.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using Nano.Ext;
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Nano.Json;
using Nano.Json.Ext;
using Sync.Common;


namespace Sync.IPC.Jstp
{
	public class JstpRequest
	{
		public string Id { get; }
		public string Local { get; }
		public string Host { get; }
		public string Path { get; }
		public JNode Data { get; internal set; }
		public int Timeout { get; }
		public JstpResponse Response { get; }

		public event Callback OnResponse;

		public delegate void Callback(JstpResponse resp);
		internal JstpRequest( string local, string host, string path ) 
		{
			Id = Guid.NewGuid ().ToString ();
			Host = host;
			Path = path;
			Local = local;
			Response = new JstpResponse (this);
		}

		/// <summary>
		/// Builds the same shape as JstpHost.MakeSimple, with from, id, action and data, and turns
		/// Undefined data into null.
		/// </summary>
		public string MakeData()
		{
			var data = Data.IsUndefined ? JNode.Null : Data;
			var req = JNode.Create(
				new { from = Local, id = Id, action = Path, data = data }
			);
			return JExtention.Dump ( req );
		}
		public void ParseData( string data )
		{
			Response.ParseData ( data );
		}
	}
	public class JstpResponse
	{
		public JstpRequest Request { get; }
		public JNode Data { get; }
		public string Name { get; }
		public string Stat { get; }
		public string From { get; }
		internal JstpResponse( JstpRequest reqest )
		{
		}
		public void ParseData( string data )
		{
			var obj = JNode.Parse ( data );
		}
		public void Done( string stat, JNode data, string message = "" )
		{
		}
	}
	public class JstpServer : JstpHost
	{
		public List<IJstpService> Services{get;}
		public JstpServer(string name, JstpType type= JstpType.Pipes) : base(name, type)
		{
			Services = new List<IJstpService> ();
		}
		public void AddService( IJstpService service )
		{
			Services.Add ( service );
		}
		public void Init()
		{
			Listen ();
		}
		/// <summary>
		/// Clearing Socket makes IsListenning false, so ConnectionLoop exits after its current
		/// Receive. Stop then runs on the processer base.
		/// </summary>
		public void Uninit()
		{
			if (Socket != null) {
				Socket.Close ();
				Socket = null;
			}
			Stop ();
		}

		/// <summary>
		/// The first service whose Service returns true ends the search, and later services are not
		/// asked. With no services, or none that accepts, the JSTP_ERR_FORBIDEN check is reached.
		/// </summary>
		public override void Service(JsonRequest req, JsonResponse resp)
		{
			foreach (var vc in Services) {
				if (DoService (vc, req, resp))
					return;
			}
			G.Verify ( "JSTP_ERR_FORBIDEN" );
		}

		private bool DoService(IJstpService svr, JsonRequest req, JsonResponse resp)
		{
			return svr.Service ( req, resp );
		}
	}
}
