/*
 * Handles an over message by looking up the connection for its id without requiring that it
 * exists. If the connection is found, its waiter is woken with an "over" result and its socket is
 * closed. An unknown id is not an error.
 */
using Nano.Json;
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Sync.Common;

namespace Sync.IPC.Jstp.Procs
{
	internal class OverProcesser : JstpProccesser
	{
		private string From;
		private string ProcId;
		public OverProcesser(JstpHost host, JNode data) : base(host, data)
		{
			// From identifies the sender that ends the connection.
			From = (string)data ["from"];
			ProcId = (string)data ["id"];
		}
		protected override XResult OnExecute()
		{
			try {
				var conn = Host.GetConnection ( ProcId, false );
				conn?.Over ( From );
				return XResult.OK;
			}
			catch ( XError ex ) {
				Log.e( ex, "[Jstp] Proc {0} Failed", ProcId);
				return XResult.Parse( ex);
			}
		}
	}
}
