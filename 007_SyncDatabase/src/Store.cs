/*
 * Declares the contracts behind the sync database. IStore runs DataCommand objects and can be
 * persisted, closed or removed. IDataSet is the base that every typed set extends, giving it a
 * link to its store, command execution and flushing. The typed sets cover downloads and uploads
 * with numbered parts, a tree of named items, a main list of syncs, an operation queue, a record
 * log and a single sync configuration.
 */
namespace Sync.Database
{
    /// <summary>
    /// Integer command codes with the distinct values 0, 1 and 2.
    /// </summary>
    internal static class DCT
    {
        public const int QUIT = 0;
        public const int SYNC_PERSIST = 1;
        public const int RECORD_PERSIST = 2;
    }

    /// <summary>
    /// Store links a set to its owner. The Jdb sets shown build on JdbSet, which receives the
    /// JdbSyncStore in its constructor.
    /// </summary>
    public interface IDataSet
    {
        IStore Store { get; }
        void Execute(DataCommand cmd);
        void Flush();
    }

    /// <summary>
    /// Transfer state keyed by a string id, with parts addressed by index. AddPart records a CRC, a
    /// part id, a size and the part's nodes.
    /// </summary>
    public interface IDownloadSet : IDataSet
    {
        DownloadMeta.Item CreateItem(string id, string path, Sync.Common.XUri uri, long mtime, long lmtime, string stor, long size);
        DownloadMeta.Item RemoveItemById(string id);
        bool UpdateItem(string id, System.Predicate<DownloadMeta.Item> update);
        DownloadMeta.Item GetItemById(string id);
        int GetPartCount(string id);
        void ClearParts(string id);
        DownloadMeta.Part AddPart(string id, int index, uint crc, string PartId, int size, System.Collections.Generic.IEnumerable<DownloadMeta.Node> nodes);
        bool UpdatePart(string id, int index, System.Predicate<DownloadMeta.Part> update);
        bool UpdatePartRange(string id, int index, Sync.Common.XRange range);
        DownloadMeta.Part GetPart(string id, int index);
    }

    /// <summary>
    /// In JdbLtrSet, names are matched without regard to case, ids come from a saved counter, and
    /// id 0 is the root.
    /// </summary>
    public interface ILtrSet : IDataSet
    {
        LtrMeta.Item FindByPath(string path);
        LtrMeta.Item CreateItem(long pid, string name, int attr, long lv, long rv, string stor, long size, long rcv = 0);
        LtrMeta.Item CreateItem(LtrMeta.Item parent, string name, int attr, long lv, long rv, string stor, long size, long rcv = 0);
        LtrMeta.Item DeleteItem(long id);
        bool MoveTo(long id, string path);
        bool TryAddChild(LtrMeta.Item parent, LtrMeta.Item it);
        bool UpdateItem(long id, System.Predicate<LtrMeta.Item> pred);
        LtrMeta.Item GetRoot();
        LtrMeta.Item GetParent(long id);
        LtrMeta.Item GetItem(long id);
        LtrMeta.Item GetChild(long id, string name);
        System.Collections.Generic.IEnumerable<LtrMeta.Item> ListChildren(long id);
    }

    /// <summary>
    /// UpdateSchedule takes a predicate, while UpdateSync takes an Action, which has no result to
    /// decide whether anything is saved.
    /// </summary>
    public interface IMainSet : IDataSet
    {
        MainMeta Get();
        MainMeta Create(object data);
        MainMeta.Item GetSync(string fsid);
        MainMeta.Item AddSync(string fsId, string name, Sync.Common.XUri uri, string path, string st, string sst, long ssv, Nano.Json.JNode node, string status, string fullPath);
        MainMeta.Item DelSync(string fsid);
        bool UpdateSchedule(string fsId, System.Predicate<MainMeta.Item> pre);
        void UpdateSync(string fsid, System.Action<MainMeta.Item> update);
        System.Collections.Generic.IEnumerable<MainMeta.Item> ListSyncs();
    }

    /// <summary>
    /// JdbOpqSet keys each entry by the lowercased path, so GetItem, UpdateItem and DelItem match
    /// paths without regard to case.
    /// </summary>
    public interface IOpqSet : IDataSet
    {
        OpMeta.Item AddItem(string syncType, string op, string path, Sync.Common.XResult stat, Sync.Common.XUri uri, long lv = 0L, long rv = 0L, long size = 0L, string stor = "");
        OpMeta.Item DelItem(string path);
        bool UpdateItem(string path, System.Predicate<OpMeta.Item> update);
        OpMeta.Item GetItem(string path);
        System.Collections.Generic.IEnumerable<OpMeta.Item> ListAll(System.Predicate<OpMeta.Item> pre);
    }

    /// <summary>
    /// ListAll takes a page index and a page size and returns the overall total through its out
    /// parameter.
    /// </summary>
    public interface IRecordSet : IDataSet
    {
        RecodMeta.Item AddRecord(string path, string op, Sync.Common.XUri uri, Sync.Common.XResult stat, long time, long lv, long rv, Sync.Common.XUri dstUri);
        RecodMeta.Item GetRecord(string path);
        System.Collections.Generic.IEnumerable<RecodMeta.Item> ListAll(long pIndex, long pSize, out long total);
        bool RemoveRecord(string path);
        long CleanRecordBeforeTime(long time);
    }

    /// <summary>
    /// Persist, Close and Distroy are separate calls. IJdbStore adds the JsonDatabase behind a
    /// JSON-based store.
    /// </summary>
    public interface IStore
    {
        void Execute(DataCommand command);
        void Close();
        void Persist();
        void Distroy();
    }

    /// <summary>
    /// Holds a single configuration. JdbSyncSet returns null from Get until Create has run, and
    /// Update returns false until then.
    /// </summary>
    public interface ISyncSet : IDataSet
    {
        SyncMeta Get();
        bool Update(System.Predicate<SyncMeta> update);
        SyncMeta Create(string fsId, string st, long uid, Sync.Common.XUri uri);
    }

    /// <summary>
    /// Mirrors IDownloadSet, except that each part is described by a SHA-1 hash and a size.
    /// </summary>
    public interface IUploadSet : IDataSet
    {
        UploadMeta.Item CreateItem(string id, string path, Sync.Common.XUri uri, long mtime);
        UploadMeta.Item RemoveItemById(string id);
        bool UpdateItem(string id, System.Predicate<UploadMeta.Item> action);
        UploadMeta.Item GetItemById(string id);
        int GetPartCount(string id);
        void ClearParts(string id);
        UploadMeta.Part AddPart(string id, int index, byte[] sha1, int size);
        bool UpdatePart(string id, int index, System.Predicate<UploadMeta.Part> update);
        bool UpdatePartRange(string id, int index, Sync.Common.XRange range);
        UploadMeta.Part GetPart(string id, int index);
    }

    public enum StoreType
    {
        Xml,
        Memory
    }
}
