/*
 * Times a block of work and logs it through Log.ad as "message:milliseconds", for example
 * "load:120". The constructor starts timing, Print logs a running value partway through, and
 * Dispose stops the watch and logs the final value, so the object fits a using block.
 */
using System;
using System.Diagnostics;
using Nano.Ext.Logs;

namespace Sync.Common
{
	public class XStopWatch : IDisposable
	{
		public Stopwatch Watch { get; private set; }
		public string Message { get; private set; }
		public string Action { get; private set; }

		public XStopWatch(string action, string message)
		{
			Action = action;
			Message = message;
			Watch = new Stopwatch();
			Watch.Start();
		}

		public XStopWatch(string action, string format, params object[] args)
		{
			Action = action;
			Message = string.Format(format, args);
			Watch = new Stopwatch();
			Watch.Start();
		}

		/// <summary>
		/// A format replaces the stored message for this output only. With restart, the count goes
		/// back to zero; otherwise timing resumes from the running total.
		/// </summary>
		public void Print(bool restart = false, string format = null, params object[] args)
		{
			string message = format == null ? Message : string.Format(format, args);
			Output(Watch, restart, Action, message);
		}

		public void Dispose()
		{
			Watch.Stop();
			Output(Watch.ElapsedMilliseconds, Action, Message);
		}

		public static void Output(Stopwatch watch, bool restart, string action, string message)
		{
			// The watch is stopped while logging, so the time spent writing the log is not
			// counted.
			watch.Stop();
			Output(watch.ElapsedMilliseconds, action, message);
			if (restart)
				watch.Restart();
			else
				watch.Start();
		}

		public static void Output(long elapsed, string action, string message)
		{
			Log.ad(action, "{0}:{1}",
				message, elapsed);
		}
	}
}
