/*
 * Keeps a record of the pending or finished sync operation (OpInfo) for each path and decides,
 * from the sync mode and the config, how operations are handled. Subclasses supply the storage
 * through the Internal* methods and Select, and this class builds the lookups, creation and policy
 * checks on top of them. Every creation goes through Create, which first removes the path's
 * existing record, so a new operation replaces the old one. The policy methods branch on Ctx.ST:
 * Down, Up, or anything else, which is treated as both directions. They read SyncConfig values
 * where 1 enables a behaviour, so Ctx must be set before any of them is called.
 */
using Nano.Ext.Error;
using Sync.Common;
using Sync.Cores;
using Sync.Models;
using System;
using System.Collections.Generic;

namespace Sync.Engines.Impls
{
    abstract class AbstructOpq : IOpq
    {
        /// <summary>
        /// Shared sync context: supplies the sync type, the config and the path-to-URI mapping, and
        /// is told about posted and removed operations. Subclasses must assign it.
        /// </summary>
        public SyncContext Ctx { get; protected set; }

        /// <summary>
        /// Stores a new record. Create passes Ctx.ST as the first argument and passes size before
        /// stor, which is the reverse of Create's own parameter order.
        /// </summary>
        abstract protected OpInfo InternalCreate(SyncType st, OpType ot, String path, XResult stat,
            XUri uri, long lv = 0, long rv = 0, long size = 0, String stor = "");

        /// <summary>
        /// Returns null when the path has no record, and every query below treats null as "no
        /// operation".
        /// </summary>
        abstract protected OpInfo InteralGet(String path);
        abstract protected Boolean InternalRemove(String path);
        abstract protected OpInfo InternalSetStat(String path, XResult stat);

        public bool IsDownloading(string path)
        {
            OpInfo info = Get(path);
            return info != null && info.Op == OpType.Download ;
        }

        /// <summary>
        /// Also requires the stored remote version to match. A download recorded with RV 3 gives
        /// false when rv is 4, so an outdated transfer is not mistaken for the current one.
        /// </summary>
        public Boolean IsDownloading(String path, long rv)
        {
            OpInfo info = Get(path);
            return info != null && info.Op == OpType.Download && info.RV == rv;
        }

        /// <summary>
        /// lni must not be null, because its LV is read before the store is checked. An LV of 0
        /// together with a stored Download counts as a first download.
        /// </summary>
        public Boolean IsFirstDownloading(String path, NodeInfo lni)
        {
            return lni.LV == 0 && IsDownloading(path);
        }
        public bool IsUploading(string path)
        {
            OpInfo info = Get(path);
            return  info != null && info.Op == OpType.Upload;
        }

        /// <summary>
        /// Matches the local version as well, so an upload started for LV 5 is not reported for LV
        /// 6.
        /// </summary>
        public bool IsUploading(string path, long lv)
        {
            OpInfo info = Get(path);
            return info != null && info.Op == OpType.Upload && info.LV == lv;
        }

        /// <summary>
        /// Failure means the stored op has the given type and its status does not report success.
        /// </summary>
        public bool IsOpFailed(String path, OpType type)
        {
            OpInfo info = Get(path);
            return info != null && info.Op == type && ! info.Stat.Succeed(); 
        }

        /// <summary>
        /// Returns the status of the first listed type that equals the stored op. An empty list or
        /// a missing record gives false.
        /// </summary>
        public bool IsAnyOpFailed(String path, params OpType[] ops )
        {
            OpInfo info = Get(path);
            if (info == null) return false;
            foreach(OpType ot in ops)
                if (ot == info.Op) return !info.Stat.Succeed(); 
            return false;
        }

        /// <summary>
        /// Same check as IsAnyOpFailed, but on an OpInfo the caller already holds, so the store is
        /// not read.
        /// </summary>
        public bool IsOpFailedInAnyOf(OpInfo op, params OpType[] ops)
        {
            if (op == null) return false;
            foreach (OpType ot in ops)
                if (ot == op.Op) return !op.Stat.Succeed(); 
            return false;
        }

        /// <summary>
        /// Only tests whether the stored op type is in the list, whatever its status.
        /// </summary>
        public bool IsAnyOp(String path, params OpType[] ops)
        {
            OpInfo info = Get(path);
            if (info == null) return false;
            foreach(OpType ot in ops)
                if (ot == info.Op) return true; 
            return false;
        }

        public bool IsOpInAnyOf(OpInfo op, params OpType[] ops)
        {
            if (op == null) return false;
            foreach (OpType ot in ops)
                if (ot == op.Op) return true; 
            return false;
        }

        /// <summary>
        /// In Down mode every operation is default. Any ST other than Down or Up falls through to
        /// the Both rules.
        /// </summary>
        public Boolean IsDefaultOp(String path, OpType ot, OpInfo op)
        {
            switch (Ctx.ST)
            {
                case SyncType.Down:
                    return true;
                case SyncType.Up:
                    return IsDefaultOpForUp(path, ot, op);
                default:
                    return IsDefaultOpForBoth(path, ot, op);
            }
        }

        /// <summary>
        /// Down mode treats every operation as automatic. Up and any other mode use their own
        /// config checks.
        /// </summary>
        public Boolean IsAutoOp(String path, OpType ot, OpInfo op)
        {
            switch (Ctx.ST)
            {
                case SyncType.Down:
                    return true;
                case SyncType.Up:
                    return IsAutoOpForUp(path, ot, op);
                default:
                    return IsAutoOpForBoth(path, ot, op);
            }
        }

        /// <summary>
        /// Down mode never allows removal. The other modes throw XError for op types their switch
        /// does not list.
        /// </summary>
        public Boolean CanRemoveRfi(String path, OpType op)
        {
            switch (Ctx.ST)
            {
                case SyncType.Down:
                    return false;
                case SyncType.Up:
                    return CanRemoveRfiForUp(path, op);
                default:
                    return CanRemoveRfiForBoth(path, op);
            }
        }

        /// <summary>
        /// Only UpLDirectoryMerge is supported, and a null op gives false. The first clause is true
        /// only when Up_DirectoryDelete is 0 and op is DownRDirectoryDelete. Example: with
        /// Up_DirectoryDelete 0, Up_FileDeleteConflict 1 and op DownRFileDeleteConflict, both
        /// clauses fail, so the result is false.
        /// </summary>
        private Boolean IsDefaultOpForUp(String path, OpType ot, OpInfo op)
        {
            SyncConfig cfg = Ctx.Cfg;

            if (op == null) return false;
            switch (ot)
            {
                case OpType.UpLDirectoryMerge: return !(cfg.Up_DirectoryDelete != 0 || op.Op != OpType.DownRDirectoryDelete) ||
                                                 (cfg.Up_FileDeleteConflict == 0 &&
                                                    op.Op == OpType.DownRFileDeleteConflict);
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!"); 
            }
        }

        /// <summary>
        /// Same rule as the Up variant, using the Both_ config values.
        /// </summary>
        private Boolean IsDefaultOpForBoth(String path, OpType ot, OpInfo op)
        {
            SyncConfig cfg = Ctx.Cfg;

            if (op == null) return false;
            switch (ot)
            {
                case OpType.UpLDirectoryMerge: return !(cfg.Both_DirectoryDelete != 0 || op.Op != OpType.DownRDirectoryDelete) ||
                                                 (cfg.Both_FileDeleteConflict == 0 &&
                                                    op.Op == OpType.DownRFileDeleteConflict);
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!"); 
            }
        }

        /// <summary>
        /// An active Upload or Download record blocks automatic handling. Add and Merge are always
        /// automatic in Up mode, even when op is null, and the other listed types depend on a
        /// config value equal to 1.
        /// </summary>
        private Boolean IsAutoOpForUp(String path, OpType ot, OpInfo op)
        {
            SyncConfig cfg = Ctx.Cfg;
            if (op != null && (op.Op == OpType.Upload || op.Op == OpType.Download))
                return false;
            switch (ot)
            {
                case OpType.UpLDirectoryAdd:
                case OpType.UpLDirectoryMerge: return true;
                case OpType.UpLFileConflict: return cfg.Up_DirectoryConflict == 1;
                case OpType.UpLDirectoryConflict: return cfg.Up_FileConflict == 1;
                case OpType.UpLFileMerge: return cfg.Up_FileMerge == 1;
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!");
            }
        }

        /// <summary>
        /// Unlike Up mode, Add and Merge are automatic here only when a record exists. A null op
        /// passes the transfer guard and then gives false for them.
        /// </summary>
        private Boolean IsAutoOpForBoth(String path, OpType ot, OpInfo op)
        {
            SyncConfig cfg = Ctx.Cfg;
            if (op != null && (op.Op == OpType.Upload || op.Op == OpType.Download))
                return false;
            switch (ot)
            {
                case OpType.UpLDirectoryAdd:
                case OpType.UpLDirectoryMerge: return op != null;
                case OpType.UpLDirectoryConflict: return cfg.Both_FileConflict == 1;
                case OpType.UpLFileConflict: return cfg.Both_DirectoryConflict == 1;
                case OpType.UpLFileMerge: return cfg.Both_FileMerge == 1;
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!");
            }
        }

        /// <summary>
        /// Chooses the per-mode table that decides whether the local file may be backed up before a
        /// remote change overwrites or deletes it.
        /// </summary>
        public Boolean CanBackupLfi(String path, OpType op)
        {
            switch (Ctx.ST)
            {
                case SyncType.Down:
                    return CanBackupLFIForDown(path, op);
                case SyncType.Up :
                    return CanBackupLFIForUp(path, op);
                default:
                    return CanBackupLFIForBoth(path, op);
            }
        }

        /// <summary>
        /// Maps each remote operation on a local entry to one Down_ config value. A value of
        /// exactly 1 allows the backup, and unlisted types throw XError.
        /// </summary>
        private Boolean CanBackupLFIForDown(String path, OpType op)
        {
            SyncConfig cfg = Ctx.Cfg;

            switch (op)
            {
                case OpType.DownRDirecotryAddToFile:
                case OpType.DownRDirectoryMergeToFile:
                case OpType.DownRDirectoryConflictToFile:
                    return cfg.Down_DirectoryConflict == 1;
                case OpType.DownRFileAddToFile:
                case OpType.DownRFileMergeToFile:
                case OpType.DownRFileConflictToFile:
                    return cfg.Down_FileMerge == 1;
                case OpType.DownRFileAddToDirecotry:
                case OpType.DownRFileMergeToDirectory:
                case OpType.DownRFileConflictToDirectory:
                    return cfg.Down_FileConflict == 1;
                case OpType.DownRDirectoryDelete:
                    return cfg.Down_DirectoryDelete == 1;
                case OpType.DownRDirectoryDeleteToFile:
                    return cfg.Down_DirectoryDeleteConflict == 1;
                case OpType.DownRFileDelete:
                    return cfg.Down_FileDelete == 1;
                case OpType.DownRFileDeleteConflict:
                    return cfg.Down_FileDeleteConflict == 1;
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!");
            }
        }

        /// <summary>
        /// Up mode lists fewer op types than Down or Both. Any other type, including
        /// DownRFileAddToFile and DownRFileConflictToFile, throws XError.
        /// </summary>
        private Boolean CanBackupLFIForUp(String path, OpType op)
        {
            SyncConfig cfg = Ctx.Cfg;

            switch (op)
            {
                case OpType.DownRDirecotryAddToFile:
                case OpType.DownRDirectoryMergeToFile:
                case OpType.DownRDirectoryConflictToFile:
                    return cfg.Up_DirectoryConflict == 1;
                case OpType.DownRDirectoryDeleteToFile:
                    return cfg.Up_DirectoryDeleteConflict == 1;
                case OpType.DownRFileDelete:
                    return cfg.Up_FileDelete == 1;
                case OpType.DownRFileDeleteConflict:
                    return cfg.Up_FileDeleteConflict == 1;
                case OpType.DownRDirectoryDelete:
                    return cfg.Up_DirectoryDelete == 1;
                case OpType.DownRFileMergeToFile:
                    return cfg.Up_FileMerge == 1;
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!");
            }
        }

        /// <summary>
        /// Covers the same types as Down apart from DownRFileAddToFile, which throws here.
        /// </summary>
        private Boolean CanBackupLFIForBoth(String path, OpType op)
        {
            SyncConfig cfg = Ctx.Cfg;

            switch (op)
            {
                case OpType.DownRDirecotryAddToFile:
                case OpType.DownRDirectoryMergeToFile:
                case OpType.DownRDirectoryConflictToFile:
                    return cfg.Both_DirectoryConflict == 1;
                case OpType.DownRFileMergeToFile:
                case OpType.DownRFileConflictToFile:
                    return cfg.Both_FileMerge == 1;
                case OpType.DownRFileAddToDirecotry:
                case OpType.DownRFileMergeToDirectory:
                case OpType.DownRFileConflictToDirectory:
                    return cfg.Both_FileConflict == 1;
                case OpType.DownRDirectoryDelete:
                    return cfg.Both_DirectoryDelete == 1;
                case OpType.DownRDirectoryDeleteToFile:
                    return cfg.Both_DirectoryDeleteConflict == 1;
                case OpType.DownRFileDelete:
                    return cfg.Both_FileDelete == 1;
                case OpType.DownRFileDeleteConflict:
                    return cfg.Both_FileDeleteConflict == 1;
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!");
            }
        }

        /// <summary>
        /// Only the directory-to-file and file-to-directory type change cases are accepted, each
        /// enabled by a conflict setting equal to 1.
        /// </summary>
        private Boolean CanRemoveRfiForUp(String path, OpType op)
        {
            SyncConfig cfg = Ctx.Cfg;

            switch (op)
            {
                case OpType.DownRDirecotryAddToFile:
                case OpType.DownRDirectoryMergeToFile:
                case OpType.DownRDirectoryConflictToFile:
                    return cfg.Up_DirectoryConflict == 1;
                case OpType.DownRFileAddToDirecotry:
                case OpType.DownRFileMergeToDirectory:
                case OpType.DownRFileConflictToDirectory:
                    return cfg.Up_FileConflict == 1;
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!");
            }
        }

        private Boolean CanRemoveRfiForBoth(String path, OpType op)
        {
            SyncConfig cfg = Ctx.Cfg;

            switch (op)
            {
                case OpType.DownRDirecotryAddToFile:
                case OpType.DownRDirectoryMergeToFile:
                case OpType.DownRDirectoryConflictToFile:
                    return cfg.Both_DirectoryConflict == 1;
                case OpType.DownRFileAddToDirecotry:
                // Both mode accepts DownRFileMergeToDirectory, as CanRemoveRfiForUp does.
                case OpType.DownRFileMergeToDirectory:
                case OpType.DownRFileConflictToDirectory:
                    return cfg.Both_FileConflict == 1;
                default: throw new XError("ERROR_INTERNAL_ERROR", "OpType not supported!!!");
            }
        }

        /// <summary>
        /// Hands the operation to the context and returns the context's result unchanged.
        /// </summary>
        public Boolean Post(OpInfo op)
        {
            return Ctx.PostOp(op);
        }

        /// <summary>
        /// Same as Remove, but any exception is turned into an XResult instead of being thrown.
        /// </summary>
        public XResult TryRemove(String path, Boolean withExt = true)
        {
            try
            {
                Remove(path, withExt);
                return XResult.OK;
            }
            catch (Exception ex)
            {
                return XResult.Parse(ex);
            }
        }

        /// <summary>
        /// The record is read before it is deleted so it can be passed to Ctx.RemoveOp. With
        /// withExt false, only the store entry is deleted and the context is not told.
        /// </summary>
        public void Remove(String path, Boolean withExt = true)
        {
            OpInfo info = InteralGet(path);
            if( withExt && info != null ) 
                Ctx.RemoveOp(info);
            InternalRemove(path);
        }
        
        public OpInfo Get(String path)
        {
            return InteralGet(path);
        }

        public OpInfo UpdateEventStat(String path, XResult stat)
        {
            return InternalSetStat(path, stat);
        }

        /// <summary>
        /// The URI and remote version come from rfi. lv is stored as the local version. rfi must
        /// not be null.
        /// </summary>
        public OpInfo CreateEvent(String path, OpType type, XResult stat, RFileInfo rfi, long lv = 0)
        {
             return Create(path, type, stat, rfi.Uri, lv, rfi.Version);
        }

        public OpInfo CreateEvent(String path, OpType type, XResult stat, LFileInfo lfi, long rv = 0)
        {
            XUri uri = Ctx.SyncPathToUri(path);
            // The local version is taken from lfi, and the rv parameter is stored as the remote
            // version.
            return Create(path, type, stat, uri, lfi.Version, rv);
        }

        /// <summary>
        /// Builds the URI from the sync path and stores the given versions unchanged.
        /// </summary>
        public OpInfo CreateEvent(String path, OpType type, XResult stat, long lv = 0, long rv = 0)
        {
            XUri uri = Ctx.SyncPathToUri(path);
            return Create(path, type, stat, uri, lv, rv);
        }

        /// <summary>
        /// If a record of the same type already exists, it is kept, info returns it and the result
        /// is false. Otherwise any record of another type is replaced, info returns the new one and
        /// the result is true.
        /// </summary>
        public Boolean CreateEvent(String path, OpType type, out OpInfo info, XResult stat, long lv = 0, long rv = 0)
        {
            info = Get(path);
            if (info != null && info.Op == type)
                return false;

            XUri uri = Ctx.SyncPathToUri(path);
            info = Create(path, type, stat, uri, lv, rv);
            return true;
        }

        /// <summary>
        /// Removing first, with the context told, ensures the old record is dropped before the new
        /// one is stored.
        /// </summary>
        internal OpInfo Create(String path, OpType type, XResult stat, XUri uri, long lv = 0, long rv = 0, String stor = "", long size = 0L)
        {
            Remove(path, true);
            return InternalCreate(Ctx.ST, type, path, stat, uri, lv, rv, size, stor);
        }

        /// <summary>
        /// A missing node gives remote version 0, while lfi is required and supplies the local
        /// version.
        /// </summary>
        public OpInfo CreateUpload(String path, LFileInfo lfi, NodeInfo lni)
        {
            XUri uri = Ctx.SyncPathToUri(path);
            long rv = lni == null ? 0 : lni.RV;
            return Create(path, OpType.Upload, XResult.OK, uri, lfi.Version, rv);
        }

        /// <summary>
        /// A missing local file gives local version 0. Storage and size come from the remote info
        /// so the download has what it needs.
        /// </summary>
        public OpInfo CreateDownload(String path, RFileInfo rfi, LFileInfo lfi)
        {
            long lv = lfi == null ? 0 : lfi.Version;
            return Create(path, OpType.Download, XResult.OK, rfi.Uri, lv, rfi.Version, rfi.Stor, rfi.Size);
        }

        /// <summary>
        /// Select is implemented by subclasses; ListAll calls it with a null predicate, so
        /// implementations must accept null for listing to work.
        /// </summary>
        public IEnumerable<OpInfo> ListAll()
        {
            return Select(null);
        }

        public abstract IEnumerable<OpInfo> Select(Predicate<OpInfo> pre);
    }
}
