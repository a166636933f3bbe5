/*
 * Delivers a response to the connection waiting under its id, which wakes the Wait in Invoke or
 * Output. An unknown id, such as one whose caller already timed out and was removed, fails the
 * check and is logged. If processing is aborted, OnAbort hands the waiter a JSTP_ERR_SERVER_QUIT
 * response so it does not wait until its timeout.
 */
using System;
using Nano.Json;
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Sync.Common;


namespace Sync.IPC.Jstp.Procs
{
	/// <summary>
	/// 响应进程.
	/// </summary>
	internal class ReceiveProcesser : JstpProccesser
	{
		private JNode Data;
		private string Id;
		public ReceiveProcesser(JstpHost host, JNode data) : base(host, data)
		{
			Data = data;
			Id = (string)data ["id"];
		}
		protected override XResult OnExecute()
		{
			try {
				var conn = Host.GetConnection ( Id );
				conn.Receive ( Data );
				return XResult.OK;
			}
			catch ( XError ex ) {
				Log.e( ex, "[Jstp] Proc {0} Failed",Request.Dumps());
				return XResult.Parse( ex);
			}
		}
		protected override void OnAbort()
		{
			try {
				var msg = L.Get ("JSTP_ERR_SERVER_QUIT");
				var resp = Host.MakeResponse (Id, "JSTP_ERR_SERVER_QUIT", "", msg, false, null );
				var conn = Host.GetConnection ( Id );
				conn.Receive ( resp );
			}
			catch ( Exception ex ) {
				Log.e( ex, "[Jstp] Abort Receive {0} failed", Id);
			}
		}
	}
}
