/*
 * Runs an incoming request through the host's Service and makes sure the caller always gets an
 * answer. An XError is answered with its own Stat and message, and any other exception is answered
 * with JSTP_ERR_SERVER_EXCEPTION. An abort is answered with JSTP_ERR_SERVER_QUIT. The XError
 * handler has to come before the general one, or every error would get the generic status.
 */
using System;
using Nano.Json;
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Sync.Common;

namespace Sync.IPC.Jstp.Procs
{
	internal class ServiceProcesser : JstpProccesser
	{
		public ServiceProcesser(JstpHost host, JNode req ) : base(host, req)
		{
			Request = new JsonRequest(host, req );
			Response = Request.Response;
		}
		protected override XResult OnExecute ()
		{
			try {
				var resp = Response;
				Host.Service  (Request, Response);
				return XResult.OK;
			}
			catch ( XError ex ) {
				Log.e( ex, "[Jstp] Proc {0} Failed",Request.Dumps());
				Response.Done( ex.Stat , JNode.Null, ex.Message);
				return XResult.Parse( ex);
			}
			catch(Exception ex ){
				Log.e( ex, "[Jstp] Proc {0} Failed",Request.Dumps());
				Response.Done( "JSTP_ERR_SERVER_EXCEPTION", JNode.Null, ex.Message);
				return XResult.Parse( ex);
			}
		}
		protected override void OnAbort()
		{
			try {
				var resp = Response;
				var msg = L.Get ("JSTP_ERR_SERVER_QUIT");
				resp.Done ( "JSTP_ERR_SERVER_QUIT", JNode.Null, msg );
			}
			catch ( Exception ex ) {
				Log.e( ex, "[Jstp] Abort {0} Failed", Request.Dumps() );
			}
		}
	}
}
