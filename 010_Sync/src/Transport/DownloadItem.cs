/*
 * Abstract download record holding id, storage kind, size, path, two timestamps, an error counter
 * and the last result; subclasses persist it through Update.
 */
using Nano.Xapi.Netdisk;
using Sync.Common;
using Sync.Database;

namespace Sync.Transport
{
    public abstract class DownloadItem
    {
        public string Id;
        public StorageType ST;
        public string Stor;
        public long   Size;
        public string Path;
        public long   MTime;
        public long   LMTime;

        public int ErrorCount;

        public XResult Stat = XResult.OK;
        public abstract bool Update();
    }
}
