/*
 * Carries an operation outcome as a stat string and message, plus a concurrent bag of extra
 * values. Parse converts exceptions into results: it carries over the data an XError attached
 * under Guard.DATA_ID and maps any other exception to an internal-error stat.
 */
using Nano.Ext.Error;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace Sync.Common
{
    public struct XResult
    {
        public string Stat;
        public string Message;
        /// <summary>
        /// The dictionary is a reference, so copies of this struct share one bag; a default XResult
        /// has no bag at all.
        /// </summary>
        private ConcurrentDictionary<string, object> Data { get; }

        /// <summary>
        /// A fresh result with its own bag is built on every read.
        /// </summary>
        public static XResult OK { get { return new XResult("OK", ""); } }

        public XResult(XError err)
        {
            Stat = err.Stat;
            Message = err.Message;
            Data = new ConcurrentDictionary<string, object>();
        }

        public XResult(string stat) : this(stat, "")
        { }

        public XResult(string stat, string message)
        {
            Stat = stat;
            Message = message;
            Data = new ConcurrentDictionary<string, object>();
        }

        public bool Succeed()
        {
            return XError.Succeed(Stat);
        }

        public bool Is(string stat)
        {
            return Stat == stat;
        }

        public bool IsKnown()
        {
            // False when both fields are null, as in a default-initialised result.
            return Stat != null || Message != null;
        }

        public bool TryPut(string key, object data)
        {
            return Data.TryAdd(key, data);
        }

        public object TryGet(string key, object def)
        {
            object data;
            if (Data.TryGetValue(key, out data))
                return data;
            
            return def;
        }
        
        public T TryGet<T>(string key)
        {
            // A missing key yields default(T), boxed and cast back, so TryGet<int> returns 0.
            object v = TryGet(key, default(T));
            return (T)v;
        }

        public void Clear() => Data.Clear();

        public static XResult Parse(XError err)
        {
            XResult r = new XResult(err);
            if (err.Data.Contains(Guard.DATA_ID))
                r.TryPut(Guard.DATA_ID, err.Data[Guard.DATA_ID]);
            return r;
        }

        public static XResult Parse(Exception ex)
        {
            if (ex is XError)
                return Parse(ex as XError);
            else
                return new XResult("ERROR_INTERNAL_ERROR", ex.Message);
        }

        public override string ToString()
        {
            return string.Format("{0}:{1}", Stat, Message);
        }
    }
}
