/*
 * Extension methods that read a file or directory's UTC creation, write or access time and return
 * it as a long. If reading the time throws, they log a warning and return the def argument
 * instead.
 */
using System;
using System.IO;
using Nano.Ext.Logs;

namespace Sync.Common
{
    public static class XFileTime
    {
        public static long ToTimeValue(this FileSystemInfo info, FileTimeType ftt, long def = 0)
        {
            try
            {
                switch (ftt)
                {
                    case FileTimeType.FTTWrite:
                        return info.LastWriteTimeUtc.ToTimeValue();
                    case FileTimeType.FTTAccess:
                        return info.LastAccessTimeUtc.ToTimeValue();
                    case FileTimeType.FTTCreation:
                    // Any value other than write or access, including unknown ones, falls back to
                    // creation time.
                    default:
                        return info.CreationTimeUtc.ToTimeValue();
                }
            }
            catch (Exception e)
            {
                Log.w(e, "XFileTime.ToTimeValue {0} Failed.", info.FullName);
                return def;
            }
        }

        public static long ToTimestamp(this FileSystemInfo info, FileTimeType ftt, long def = 0)
        {
            try
            {
                switch (ftt)
                {
                    case FileTimeType.FTTWrite:
                        // These are raw DateTime ticks, counted in 100-nanosecond intervals since
                        // midnight 0001-01-01 UTC.
                        return info.LastWriteTimeUtc.Ticks;
                    case FileTimeType.FTTAccess:
                        return info.LastAccessTimeUtc.Ticks;
                    case FileTimeType.FTTCreation:
                    default:
                        return info.CreationTimeUtc.Ticks;
                }
            }
            catch (Exception e)
            {
                Log.w(e, "XFileTime.ToTimestamp {0} Failed.", info.FullName);
                return def;
            }
        }
    }
}
