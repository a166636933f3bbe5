/*
 * Abstract base for an operation's data, with path, URI, LV and RV, size, status and a MarkTimes
 * value; only subclasses set Op, and each supplies its own Update.
 */
using Sync.Common;

namespace Sync.Models
{
    public abstract class OpInfo
    {
        public SyncType ST;
        public string Path;
        public XUri Uri;
        public string ExtId;
        public OpType Op { get; protected set; }
        public long LV;
        public long RV;
        public long Time;
        public long Size;
        public string Stor;
        public int MarkTimes;
        public XResult Stat;

        public abstract bool Update();
    }
}
