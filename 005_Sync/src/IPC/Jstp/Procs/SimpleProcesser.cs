/*
 * Runs a message that has no type through the host's Service. No reply is expected for such
 * messages, so failures are only logged and returned as a result, and nothing is sent back to the
 * sender.
 */
using System;
using Nano.Json;
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Sync.Common;

namespace Sync.IPC.Jstp.Procs
{
	/// <summary>
	/// 不需要回应的 JSTP 包 Processer.
	/// </summary>
	internal class SimpleProcesser : JstpProccesser
	{
		public SimpleProcesser(JstpHost host, JNode req ) : base(host, req)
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
				return XResult.Parse( ex);
			}
			catch(Exception ex ){
				Log.e( ex, "[Jstp] Proc {0} Failed",Request.Dumps());
				return XResult.Parse( ex);
			}
		}
	}
}
