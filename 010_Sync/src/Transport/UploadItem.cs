/*
 * Abstract upload record with id, storage kind, remote uri, local path, modification time, listing
 * item, error counter and last result; subclasses persist through Update.
 */
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using Sync.Common;
using Sync.Database;
using System;

namespace Sync.Transport
{
    public abstract class UploadItem
    {
        public string Id;
        public StorageType ST;

        public XUri Uri;
        public string Path;

        public long MTime;
        public NdFsListResponse.Item Item;

        public int ErrorCount;

        public XResult Stat = XResult.OK;
        public abstract bool Update();
    }
}
