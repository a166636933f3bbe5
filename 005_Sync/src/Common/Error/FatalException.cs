/*
 * Declares an exception type that hands its status, message and inner exception straight to XError
 * and adds nothing else.
 */
using System;

namespace Sync.Common.Error
{
    /// <summary>
    /// 致命性异常
    /// </summary>
    public class FatalException : Nano.Ext.Error.XError
    {
        public FatalException(string stat, string message = "", Exception inner = null) : base(stat, message, inner) { }
    }

}
