/*
 * Keeps download items in a concurrent dictionary keyed by id. Creating, removing or updating an
 * item and clearing its parts each run a SyncPersistCommand on the store after the change. Adding,
 * updating or re-ranging a part does not persist on its own. Part operations first look the item
 * up through GetItemByIdX with verification enabled. Parts must be added in index order.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections.Concurrent;
using Sync.Common;

namespace Sync.Database.Xml.Impls {

  public class MDownloadSet : DataSet, IDownloadSet {

    public ConcurrentDictionary<string, MDownloadItem> Items { get; private set; }

    public MDownloadSet(CtrlStore store) : base(store) {
      Items = new ConcurrentDictionary<string, MDownloadItem>();
    }

    #region IDownloadSet 接口

    public DownloadMeta.Item CreateItem(string id, string path, XUri uri, long mtime, long lmtime, string stor, long size)
    {
      var item = new MDownloadItem {
        Id = id,
        Path = path,
        Uri = uri,
        MTime = mtime,
        LMTime = lmtime,
        Stor = stor,
        Size = size,
        Stat = XResult.OK,
        ST = DownloadMeta.StorageType.Ufa, // 只下载到UFA机房
      };
      // TryAdd never replaces an entry, so a duplicate id leaves the existing item in place and
      // fails the LERR_DOWNLOAD_OP_EXISTS check.
      var ok = Items.TryAdd(id, item);
      G.Verify(ok, "LERR_DOWNLOAD_OP_EXISTS");
      Execute(new Cmds.SyncPersistCommand(Store));
      return item;
    }

    public DownloadMeta.Item RemoveItemById(string id) {
      MDownloadItem item;
      // An unknown id returns null, and nothing is persisted.
      if (Items.TryRemove(id, out item)) {
        Execute(new Cmds.SyncPersistCommand(Store));
        return item; // Item是不对外开放的类型，只能返回其基类Sync.Common.DownloadMeta.Item
      }
      return null;
    }

    public bool UpdateItem(string id, Predicate<DownloadMeta.Item> update)
    {
      var active = GetItemByIdX(id, true);
      if (active == null) return false;
      // The store is persisted only when the predicate reports a change; an unknown id returns
      // false without calling it.
      if (update(active)) {
        Execute(new Cmds.SyncPersistCommand(Store));
        return true;
      }
      return false;
    }

    public DownloadMeta.Item GetItemById(string id)
    {
      return GetItemByIdX(id);
    }


    /// <summary>
    /// Reads Count without taking the parts lock.
    /// </summary>
    public int GetPartCount(string id) {
      var item = GetItemByIdX(id, true);
      return item.Parts.Count;
    }

    public void ClearParts(string id) {
      var item = GetItemByIdX(id, true);
      lock (item.m_partsMetux) {
        item.Parts.Clear();
      }
      Execute(new Cmds.SyncPersistCommand(Store));
    }

    public DownloadMeta.Part AddPart(string id, int index, uint crc, string PartId, int size, IEnumerable<DownloadMeta.Node> nodes)
    {
      var item = GetItemByIdX(id, true);
      // The index must equal the current count, so parts are appended as 0, 1, 2 and so on. For
      // example, with two parts stored, only index 2 is accepted.
      G.Verify(item.Parts.Count == index, "ERROR_INTERNAL_ERROR");
      var part = new DownloadMeta.Part {
        Index = index,
        Crc = crc,
        Id = PartId,
        Size = size,
        Range = new XRange(),
        Nodes = nodes.ToList(),
      };
      item.Parts.Add(part);
      return part;
    }

    public bool UpdatePart(string id, int index, Predicate<DownloadMeta.Part> update)
    {
      var p = GetPart(id, index);
      if (p == null)
        return false;
      if (update(p)) {
        return true;
      }
      return false;
    }

    public bool UpdatePartRange(string id, int index, XRange range) {
      var part = GetPart(id, index);
      // Copies into the part's existing Range object instead of replacing it.
      part.Range.Copy(range);
      return true;
    }

    public DownloadMeta.Part GetPart(string id, int index) {
      var item = GetItemByIdX(id, true);
      G.Verify(item.Parts != null, "LERR_DOWNLOAD_NOT_PREPARED");
      // The List indexer throws ArgumentOutOfRangeException for an index below zero or at or
      // beyond the part count.
      var p = item.Parts[index];
      return p;
    }

    #endregion

    #region 帮助方法

    private MDownloadItem GetItemByIdX(string id, bool verify = false) {
      MDownloadItem item;
      var ok = Items.TryGetValue(id, out item);
      // With verify false, !verify is true, so the check always passes and a missing id returns
      // null. With verify true, the item must have been found.
      G.Verify(!verify | ok, "LERR_DOWNLOAD_NOT_FOUND");
      return item;
    }
    #endregion
  }
}
