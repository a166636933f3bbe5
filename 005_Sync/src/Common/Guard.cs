/*
 * Centralises precondition checks that turn a failed condition into a stat-coded error. Every bool
 * and stat overload funnels into VerifyWithData, which picks the message and passes the stat,
 * optional data and message first to SyncError.TryThrow and then to XError.Throw. A stat string
 * counts as success when XError.Succeed accepts it, and G exposes the same helpers under a shorter
 * name.
 */
using System;
using System.Diagnostics;
using Nano.Ext.Error;
using Sync.Common.Error;

namespace Sync.Common
{
    public class Guard
    {
        /// <summary>
        /// Key under which an error's attached data is carried; XResult.Parse copies the entry
        /// stored under it.
        /// </summary>
        public const string DATA_ID = "__sync__";

        public static void Verify(XResult ret, string message = null, params object[] args)
        {
            string msg = (message == null) ? ret.Message : string.Format(message,args);
            Verify(ret.Stat, msg);
        }

        public static void Verify(string stat, string message = null, params object[] args)
        {
            // The stat string itself is the condition: a stat that XError.Succeed rejects fails
            // the check and becomes the error stat.
            Verify(XError.Succeed(stat), stat, message, args);
        }

        public static void VerifyWithData(string stat, object data, string message = null, params object[] args)
        {
            VerifyWithData(XError.Succeed(stat), stat, data, message, args);
        }

        public static void Verify(bool conditions, string stat, string message = null, params object[] args)
        {
            VerifyWithData(conditions, stat, null, message, args);
        }

        public static void VerifyWithData(bool conditions, string stat, object data, string msg = null, params object[] args)
        {
            if (!conditions)
            {
                // With no explicit message, the stat doubles as a localizer key, so an
                // untranslated stat is used as its own message.
                msg = msg == null ? Localizer.Get(stat) : string.Format(msg, args);
                SyncError.TryThrow(stat, data, msg);
                XError.Throw(stat, msg);
            }
        }

        public static void Verify(bool condistion, Exception ex)
        {
            if (!condistion)
                throw ex;
        }

        public static XError Error(string stat, string message = "", Exception ex = null)
        {
            return new XError(stat, message, ex);
        }

        public static void Assert(bool condistions)
        {
            Debug.Assert(condistions);
        }

        public static void Ignore(Action a)
        {
            try
            {
                a();
            }
            catch { }
        }
    }

    /// <summary>
    /// Guard under its short name.
    /// </summary>
    public class G : Guard
    {
        public const string ERROR_INTERNAL_ERROR = XStat.LERR_INTERNAL_ERROR;
    }
}
