/*
 * Declares the contracts a sync scan works through. ILfs is the local file system, addressed by
 * path string or LFileInfo. IRfs is the remote one, addressed by XUri. ILtr is a tree of NodeInfo
 * records that store lv, rv and rcv values per node. IOpq is the queue of pending and recorded
 * operations, keyed by path. The scan processor interfaces give one handler per case for downward
 * and upward scan items, and every handler reports an XResult. Some handlers take LFileInfo or
 * NodeInfo by ref, so they can replace the caller's copy. The file also defines EngineStatus and
 * OpType, which names each outcome an operation can record.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Sync.Database;
using Nano.Extensive;
using SystemIO = System.IO;
using Sync.Common;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using Nano.Json;
using Sync.Models;

namespace Sync.Engines
{
    /// <summary>
    /// Engine states, from Unkown (0) through Stoped (6), in declaration order.
    /// </summary>
    public enum EngineStatus
    {
        Unkown,
        Wait,
        Analysising,
        Transporting,
        Completed,
        Failed,
        Stoped
    }
}

namespace Sync.Engines
{
    public interface ILfs
    {
        LFileInfo GetInfo(String path);
        Stream OpenFile(LFileInfo lfi);
        /// <summary>
        /// The new directory's local info comes back through out, and the matching remote info is
        /// passed in.
        /// </summary>
        XResult CreateDirectory(string path, RFileInfo rfi, out LFileInfo lfi);
        /// <summary>
        /// Directory cleanup and backups also take the directory's tree node along with its local
        /// info.
        /// </summary>
        void CleanDirectory(LFileInfo lfi, NodeInfo lni);
        XResult BackupDirectory(LFileInfo lfi, NodeInfo lni);
        XResult BackupDirectoryWithNoChanged(LFileInfo lfi, NodeInfo lni);

        XResult TryRemoveDirectory(LFileInfo lfi, NodeInfo lni);
        XResult BackupFile(LFileInfo lfi);
        XResult RemoveFile(LFileInfo lfi);
        XResult RemoveFileWithBackUp(LFileInfo lfi);
        XResult RemoveDirectory(LFileInfo lfi);
        /// <summary>
        /// Select filters a directory's entries with a predicate. List returns all of them.
        /// </summary>
        IEnumerable<LFileInfo> Select(LFileInfo lfi, Predicate<LFileInfo> pred);
        IEnumerable<LFileInfo> List(LFileInfo lfi);
    }

    public interface IRfs
    {
        RFileInfo GetInfo(XUri uri);
        /// <summary>
        /// Mirrors ILfs.CreateDirectory in the other direction: the remote info comes back through
        /// out, and the local info is passed in.
        /// </summary>
        XResult CreateDirectory(XUri uri, out RFileInfo rfi, LFileInfo lfi);
        XResult RemoveDirectory(XUri uri);
        XResult RemoveFile(XUri uri);
        /// <summary>
        /// The moved file's remote info comes back through out.
        /// </summary>
        XResult MoveFileTo(XUri src, out RFileInfo rfi, XUri dst);
        IEnumerable<RFileInfo> Select(RFileInfo lfi, Predicate<RFileInfo> pre);
        IEnumerable<RFileInfo> List(RFileInfo lfi);
    }

    public interface ILtr
    {
        /// <summary>
        /// Nodes are looked up by path string, or by parent node and child name.
        /// </summary>
        NodeInfo GetNode(String path);
        NodeInfo GetChild(NodeInfo p, String name);
        bool SetLocalVersion(NodeInfo n, long lv);
        /// <summary>
        /// rcv is 0 when the caller omits it.
        /// </summary>
        bool SetRemoteVersion(NodeInfo lni, long rv, long rcv = 0);
        bool CleanRemoteInfo(NodeInfo lni);
        void CleanPathRV(String path);

        /// <summary>
        /// The three ChangeNodeToDirectory overloads take local info, remote info, or neither.
        /// </summary>
        void ChangeNodeToDirectory(NodeInfo lni, LFileInfo lfi);
        void ChangeNodeToDirectory(NodeInfo lni);
        void ChangeNodeToDirectory(NodeInfo lni, RFileInfo rfi);
        void ClearDownloadedFileNode(NodeInfo lni, RFileInfo rfi);
        /// <summary>
        /// cleanLV is passed along with the remote info.
        /// </summary>
        void UpdateFileNode(NodeInfo lni, RFileInfo rfi, bool cleanLV);
        void ChangeNodeToFile(NodeInfo lni, LFileInfo lfi);
        void ChangeNodeToFile(NodeInfo lni, RFileInfo rfi);
        /// <summary>
        /// stor is empty when the caller omits it. The other overload sets lv, rv, size, stor and
        /// rcv directly.
        /// </summary>
        void UpdateFileNode(NodeInfo lni, LFileInfo lfi, string stor = "");
        void UpdateFileNode(NodeInfo lni, Int64 lv, Int64 rv, Int64 size, String stor, long rcv = 0);
        void RemoveNode(NodeInfo lni);
        /// <summary>
        /// Takes a single node, as RemoveNode does.
        /// </summary>
        void RemoveChild(NodeInfo lni);
        /// <summary>
        /// Only path and attr are required. lv, rv and size default to 0, and stor defaults to
        /// empty.
        /// </summary>
        NodeInfo CreateNode(String path, int attr, long lv = 0, long rv = 0, long size = 0, String stor = "");
        /// <summary>
        /// Moves a node to the given sync path and reports the outcome as a bool.
        /// </summary>
        bool MoveNodeTo(NodeInfo lni, string syncPath);
        IEnumerable<NodeInfo> List(NodeInfo lni);
        IEnumerable<NodeInfo> Select(NodeInfo lni, Predicate<NodeInfo> pre);
    }
}

namespace Sync.Models
{
    /// <summary>
    /// Operation kinds and outcomes, with prefixes matching the scan directions. Values follow
    /// declaration order, so inserting a member shifts every later number.
    /// </summary>
    public enum OpType
    {
        Upload,
        Download,
        DownRFileAdd,
        DownLFileBackuped,
        DownLFileRemoved,
        DownRFileCreated,
        DownRFileAddToFile,
        DownRFileAddToDirecotry,
        DownRFileMerge,
        DownRFileMergeToFile,
        DownLFileMergeToFile,
        DownLFileConflictToDirectory,
        DownRFileMergeToDirectory,
        DownRFileConflict,
        DownRFileConflictToFile,
        DownRFileConflictToDirectory,
        DownLDirectoryCreated,
        DownLDirectoryBackuped,
        DownLDirectoryDeleted,
        DownRDirecotryAdd,
        DownRDirecotryAddToFile,
        DownRDirecotryMerge,
        DownRDirectoryMergeToFile,
        DownRDirectoryMergeToDirectory,
        DownRDirectoryConflict,
        DownRDirectoryConflictToFile,
        DownRDirectoryConflictToDirectory,
        DownRDirectoryDelete,
        DownRDirectoryDeleteToFile,
        DownRFileDelete,
        DownRFileDeleteConflict,
        UpRFileCreated,
        UpRFileDeleted,
        UpRFileMoveTo,
        UpLFileConflict,
        UpLFileMerge,
        UpLDirectoryAdd,
        UpRDirectoryCreated,
        UpRDirectoryDeleted,
        UpLDirectoryConflict,
        UpLDirectoryMerge,
        /// <summary>
        /// SyncFatal and SyncFailed close the list and carry no direction prefix.
        /// </summary>
        SyncFatal,
        SyncFailed
    }
}

namespace Sync.Engines
{
    public interface IOpq
    {
        /// <summary>
        /// IsDownloading and IsUploading each have a path-only overload and one that also matches a
        /// version, rv or lv.
        /// </summary>
        bool IsDownloading(String path);
        bool IsDownloading(String path, long rv);
        bool IsFirstDownloading(String path, NodeInfo lni);
        bool IsUploading(String path, long lv);
        bool IsUploading(String path);

        bool IsOpFailed(String path, OpType type);
        /// <summary>
        /// params arrays let callers test several OpTypes in one call.
        /// </summary>
        bool IsAnyOpFailed(String path, params OpType[] ops);
        bool IsOpFailedInAnyOf(OpInfo op, params OpType[] ops);
        bool IsAnyOp(String path, params OpType[] ops);
        bool IsOpInAnyOf(OpInfo op, params OpType[] ops);
        bool IsDefaultOp(String path, OpType ot, OpInfo op);
        bool IsAutoOp(String path, OpType ot, OpInfo op);
        /// <summary>
        /// Both checks take the path and the OpType of the operation.
        /// </summary>
        bool CanRemoveRfi(string path, OpType op);
        bool CanBackupLfi(string path, OpType op);
        /// <summary>
        /// withExt is true when the caller omits it.
        /// </summary>
        XResult TryRemove(String path, bool withExt = true);
        bool Post(OpInfo op);
        OpInfo Get(String path);
        OpInfo UpdateEventStat(String path, XResult stat);
        /// <summary>
        /// The CreateEvent overloads differ by whether they carry remote info, local info, or only
        /// versions. The bool overload also hands the OpInfo back through out.
        /// </summary>
        OpInfo CreateEvent(String path, OpType type, XResult stat, RFileInfo rfi, long lv = 0);
        OpInfo CreateEvent(String path, OpType type, XResult stat, LFileInfo lfi, long rv = 0);
        OpInfo CreateEvent(String path, OpType type, XResult stat, long lv = 0, long rv = 0);
        bool CreateEvent(String path, OpType type, out OpInfo info, XResult stat, long lv = 0, long rv = 0);
        /// <summary>
        /// An upload op is built from local info and its node, and a download op from remote and
        /// local info.
        /// </summary>
        OpInfo CreateUpload(String path, LFileInfo lfi, NodeInfo lni);
        OpInfo CreateDownload(String path, RFileInfo rfi, LFileInfo lfi);
        IEnumerable<OpInfo> ListAll();
    }
}

namespace Sync.Engines.Scan
{
    /// <summary>
    /// Handles each case of a downward scan item, in check, add, merge and delete groups. Every
    /// handler receives the cursor item and reports an XResult.
    /// </summary>
    interface IScanDownProcesser
    {
        ScanContext Ctx { get; }

        // check
        XResult DealCheckDirectory(DownCursor.Item item, NodeInfo lni);
        XResult DealCheckFile(DownCursor.Item item, NodeInfo lni);

        /// <summary>
        /// The ref LFileInfo lets a handler give the caller new local info.
        /// </summary>
        XResult DealCheckDirectoryMerge(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);
        XResult DealCheckDirectoryConflict(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);
        XResult DealCheckFileMerge(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);
        XResult DealCheckFileConflict(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);

        // add
        XResult DealAddDirectory(DownCursor.Item item, out NodeInfo lni);
        /// <summary>
        /// Add handlers create the node and return it through out. The ToDirectory and ToFile
        /// variants also take the local info by ref.
        /// </summary>
        XResult DealAddFile(DownCursor.Item item, out NodeInfo lni);
        XResult DealAddDirectoryToDirecotry(DownCursor.Item item, out NodeInfo lni, ref LFileInfo lfi);
        XResult DealAddDirectoryToFile(DownCursor.Item item, out NodeInfo lni, ref LFileInfo lfi);
        XResult DealAddFileToFile(DownCursor.Item item, out NodeInfo lni, ref LFileInfo lfi);
        XResult DealAddFileToDirectory(DownCursor.Item item, out NodeInfo lni, ref LFileInfo lfi);

        // merge
        XResult DealMergeDirectory(DownCursor.Item item, NodeInfo lni);
        XResult DealMergeDirectoryConflict(DownCursor.Item item, NodeInfo lni);
        XResult DealMergeFile(DownCursor.Item item, NodeInfo lni);
        XResult DealMergeFileConflict(DownCursor.Item item, NodeInfo lni);
        XResult DealMergeDirectoryToDirectory(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);
        XResult DealMergeDirectoryToFile(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);
        XResult DealMergeDirectoryConflictToDirectory(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);
        XResult DealMergeDirectoryConflictToFile(DownCursor.Item item, NodeInfo lni, ref LFileInfo lfi);
        /// <summary>
        /// These two take the local info by value, so changes to it stay inside the handler.
        /// </summary>
        XResult DealMergeFileToDirecotry(DownCursor.Item item, NodeInfo lni, LFileInfo lfi);
        XResult DealMergeFileToFile(DownCursor.Item item, NodeInfo lni, LFileInfo lfi);
        /// <summary>
        /// These take the node by ref, so they can replace the caller's node.
        /// </summary>
        XResult DealMergeFileConflictToDirectory(DownCursor.Item item, ref NodeInfo lni, LFileInfo lfi);
        XResult DealMergeFileConflictToFile(DownCursor.Item item, ref NodeInfo lni, LFileInfo lfi);

        // del
        XResult DealDeleteItem(DownCursor.Item pi, NodeInfo lni);
        /// <summary>
        /// Delete handlers get the item, its node and its local info, split by directory or file
        /// and by conflict.
        /// </summary>
        XResult DealDeleteDirecotry(DownCursor.Item pi, NodeInfo lni, LFileInfo lfi);
        XResult DealDeleteDirecotryConflict(DownCursor.Item pi, NodeInfo lni, LFileInfo lfi);
        XResult DealDeleteFile(DownCursor.Item pi, NodeInfo lni, LFileInfo lfi);
        XResult DealDeleteFileConflict(DownCursor.Item pi, NodeInfo lni, LFileInfo lfi);
    }

    /// <summary>
    /// Handles upward scan items, with add, merge and delete handlers.
    /// </summary>
    interface IScanUpProcesser
    {
        XResult DealAddDirectory(UpCursor.Item item, out NodeInfo lni);
        XResult DealAddFile(UpCursor.Item item, out NodeInfo lni);

        XResult DealMergeDirectory(UpCursor.Item item, NodeInfo lni);
        XResult DealMergeDirectoryConflict(UpCursor.Item item, NodeInfo lni);
        XResult DealMergeFile(UpCursor.Item item, NodeInfo lni);
        XResult DealMergeFileConflict(UpCursor.Item item, NodeInfo lni);

        //删除
        XResult DealDeleteSubDirectory(UpCursor.Item parent, NodeInfo lni, Dictionary<string, LFileInfo> toAdds);
        /// <summary>
        /// Both delete handlers get the parent item, the node, and a dictionary of local infos
        /// keyed by string.
        /// </summary>
        XResult DealDeleteSubFile(UpCursor.Item parent, NodeInfo lni, Dictionary<string, LFileInfo> toAdds);
    }
}
