// Stand-in for Nano's logging (Nano.Ext.Logs): a static Log that hands formatted lines to one logger.
using System;
using System.Diagnostics;

namespace Nano.Ext.Logs
{
    public interface ILogFilter
    {
        bool IsActionEnabled(string action);
    }

    public abstract class BaseLogger
    {
        public ILogFilter Filter { get; set; }

        protected abstract void Output(string type, string msg);

        internal bool Enabled(string action)
        {
            return Filter == null || Filter.IsActionEnabled(action);
        }

        internal void Write(string type, string msg)
        {
            Output(type, msg);
        }
    }

    class DebugLogger : BaseLogger
    {
        protected override void Output(string type, string msg)
        {
            Debug.WriteLine(msg, type);
        }
    }

    public static partial class Log
    {
        static BaseLogger s_logger = new DebugLogger();

        public static void SetLogger(BaseLogger logger)
        {
            s_logger = logger ?? new DebugLogger();
        }

        static string Format(Exception e, string fmt, object[] args)
        {
            string msg = args == null || args.Length == 0 ? fmt : string.Format(fmt, args);
            return e == null ? msg : msg + " : " + e;
        }

        public static void d(string fmt, params object[] args) { s_logger.Write("debug", Format(null, fmt, args)); }
        public static void d(Exception e, string fmt, params object[] args) { s_logger.Write("debug", Format(e, fmt, args)); }
        public static void e(string fmt, params object[] args) { s_logger.Write("error", Format(null, fmt, args)); }
        public static void e(Exception e, string fmt, params object[] args) { s_logger.Write("error", Format(e, fmt, args)); }
        public static void w(string fmt, params object[] args) { s_logger.Write("warning", Format(null, fmt, args)); }
        public static void w(Exception e, string fmt, params object[] args) { s_logger.Write("warning", Format(e, fmt, args)); }
        public static void ad(string action, string fmt, params object[] args)
        {
            // A trace is formatted only when the filter enables its action.
            if (s_logger.Enabled(action)) s_logger.Write(action, Format(null, fmt, args));
        }
    }
}
