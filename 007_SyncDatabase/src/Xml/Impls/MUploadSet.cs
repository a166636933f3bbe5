/*
 * Tracks uploads by exact id, each with an ordered list of parts. CreateItem starts an upload with
 * OK status, zero errors and the Ufa storage type; AddPart appends parts strictly in index order,
 * and GetPart and the part updates address them by that index.
 */
using Sync.Common;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace Sync.Database.Xml.Impls
{
    public class MUploadItem : UploadMeta.Item
    {
        /// <summary>
        /// Parts sit at list positions equal to their Index, because AddPart only appends the next
        /// index.
        /// </summary>
        public List<UploadMeta.Part> Parts { get; }

        public MUploadItem()
        {
            Parts = new List<UploadMeta.Part>();
        }
    }

    public class MUploadSet : DataSet, IUploadSet
    {
        public ConcurrentDictionary<string, MUploadItem> Items { get; }

        public MUploadSet(CtrlStore store) : base(store)
        {
            Items = new ConcurrentDictionary<string, MUploadItem>();
        }

        public UploadMeta.Item CreateItem(string id, string path, XUri uri, long mtime)
        {
            var it = new MUploadItem
            {
                Id = id,
                Path = path,
                Uri = uri,
                MTime = mtime,
                Stat = XResult.OK,
                ErrorCount = 0,
                ST = UploadMeta.StorageType.Ufa
            };
            // Ids are used as given, without lowercasing, so lookups here are case-sensitive.
            var b = Items.TryAdd(id, it);
            G.Verify(b, "LERR_UPLOAD_OP_EXISTS");
            Execute(new Cmds.SyncPersistCommand(Store));
            return it;
        }

        public UploadMeta.Item RemoveItemById(string id)
        {
            MUploadItem it;
            if (Items.TryRemove(id, out it))
            {
                Execute(new Cmds.SyncPersistCommand(Store));
                return it;
            }
            return null;
        }

        public bool UpdateItem(string id, Predicate<UploadMeta.Item> update)
        {
            // With verify set the lookup check fails on an unknown id before the null test is
            // reached.
            var it = GetItemByIdX(id, true);
            if (it == null)
                return false;

            if (update(it))
            {
                Execute(new Cmds.SyncPersistCommand(Store));
                return true;
            }
            return false;
        }

        public UploadMeta.Item GetItemById(string id)
        {
            return GetItemByIdX(id);
        }

        public int GetPartCount(string id)
        {
            var item = GetItemByIdX(id, true);
            return item.Parts.Count;
        }
        
        public void ClearParts(string id)
        {
            var item = GetItemByIdX(id, true);
            item.Parts.Clear();
            Execute(new Cmds.SyncPersistCommand(Store));
        }

        public UploadMeta.Part AddPart(string id, int index, byte[] sha1, int size)
        {
            var item = GetItemByIdX(id, true);
            // An upload with 3 parts accepts only index 3 next; repeats or gaps fail this check.
            G.Verify(item.Parts.Count == index, "ERROR_INTERNAL_ERROR");
            var p = new UploadMeta.Part
            {
                Index = index,
                Size = size,
                Sha1 = sha1,
                Range = new XRange(),
                CommitId = null
            };
            item.Parts.Add(p);
            return p;
        }

        public bool UpdatePart(string id, int index, Predicate<UploadMeta.Part> update)
        {
            var p = GetPart(id, index);
            if (p == null)
                return false;

            if (update(p))
            {
                return true;
            }
            return false;
        }

        public bool UpdatePartRange(string id, int index, XRange range)
        {
            var p = GetPart(id, index);            
            // Stores a clone, so later changes to the caller's range object do not reach the
            // stored part.
            p.Range = range.Clone();
            Execute(new Cmds.SyncPersistCommand(Store));
            return true;
        }

        public UploadMeta.Part GetPart(string id, int index)
        {
            var item = GetItemByIdX(id, true);
            G.Verify(item.Parts != null, "LERR_UPLOAD_OP_NOT_PREPARED");
            // The index must be below the part count, or List indexing throws
            // ArgumentOutOfRangeException.
            return item.Parts[index];
        }

        MUploadItem GetItemByIdX(string id, bool verify = false)
        {
            MUploadItem ret;
            var b = Items.TryGetValue(id, out ret);            
            // The non-short-circuit test is false only when verify is set and the id is absent.
            G.Verify(!verify | b, "LERR_UPLOAD_OP_NOT_FOUND");            
            return ret;
        }

    }
}
