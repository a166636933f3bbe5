/*
 * Defines XError-based errors for sync work. SyncException records a path. SyncError and
 * SyncFatalError store an arbitrary object in the exception's Data dictionary under the "__sync__"
 * key, and GetData reads it back. SyncError.TryThrow throws only when it has data to carry.
 */
using System;
using Nano.Ext.Error;

namespace Sync.Common.Error
{
    /// <summary>
    /// 同步异常，用来表示同步过程中的异常（包括编辑异常和文件异常），同时记录源文件的位置。
    /// </summary>
    public class SyncException : XError
    {
        public String Path { get; }

        public SyncException(String stat, String path, String message = "", Exception inner = null) : base(stat, message, inner) {
            Path = path;
        }
    }

    /// <summary>
    /// 支持携带任意对象
    /// </summary>
    public class SyncError : Nano.Ext.Error.XError
    {
        public SyncError(string stat, object data = null, string message = "", Exception inner = null) : base(stat, message, inner)
        {
            // The object is added even when it is null, so GetData returns null for both an absent
            // and a null payload.
            this.Data.Add("__sync__", data);
        }

        public object GetData()
        {
            if (this.Data.Contains("__sync__"))
                return this.Data["__sync__"];
            return null;
        }

        public static void TryThrow(string stat, object data, string message, Exception inner = null)
        {
            // A null data means there is nothing to report, so the call returns without throwing.
            if (data != null)
                throw new SyncError(stat, data, message, inner);
        }
    }

    public class SyncFatalError : FatalException
    {
        public SyncFatalError(string stat, object data = null, string message = "", Exception inner = null) : base(stat, message, inner)
        {
            // This uses the same "__sync__" key as SyncError, so code reading Data finds the
            // payload in the same place on both types.
            this.Data.Add("__sync__", data);
        }

        public object GetData()
        {
            if (this.Data.Contains("__sync__"))
                return this.Data["__sync__"];
            return null;
        }
    }
}
