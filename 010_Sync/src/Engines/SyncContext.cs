/*
 * Abstract base for one sync point. It holds the point's identity (id, absolute local Path, bound
 * Uri, name, type, config) and references to the manager, engine, controller, transfer and
 * notification objects, which subclasses assign. Most public methods route work elsewhere: an
 * operation is keyed by a URL-safe Base64 SHA-1 of its lower-cased sync path, then sent to
 * Transfer for uploads and downloads and to Control for everything else. Records, cache and
 * backups are likewise handed to Control. The class also converts between sync paths, full local
 * paths and URIs, and manages a hidden ".calvinor-sync" metadata directory with backup and cache
 * subfolders, which it touches on disk only when the manager's LfsType is Normal.
 */
using Nano.Json;
using Sync.Common;
using Sync.Common.Error;
using Sync.Controls;
using Sync.Cores;
using Sync.Models;
using System;
using System.Collections.Generic;
using System.IO;

namespace Sync.Engines
{
    public abstract class SyncContext
    {
        /// <summary>
        /// 同步器管理器
        /// </summary>
        public SyncManager Manager
        {
            get;
            protected set;
        }

        /// <summary>
        /// 同步引擎
        /// </summary>
        public SyncEngine Engine
        {
            get;
            protected set;
        }

        /// <summary>
        /// 同步控制器
        /// </summary>
        public SyncControler Control
        {
            get;
            protected set;
        }

        /// <summary>
        /// 传输器
        /// </summary>
        public SyncTransfer Transfer
        {
            get;
            protected set;
        }

        public SyncNotification Notification
        {
            get;
            protected set;
        }

        /// <summary>
        /// Getter-only auto-property, so only a SyncContext constructor could assign it; otherwise
        /// it reads false unless a subclass overrides it.
        /// </summary>
        public virtual bool Enabled
        {
            get;
        }
        /// <summary>
        /// The setter is internal, and SetFailed also writes it, so it holds the most recent
        /// failure status passed in.
        /// </summary>
        public XResult Stat
        {
            get;
            internal set;
        }

        /// <summary>
        /// 同步器Id
        /// </summary>
        public string Id
        {
            get;
            protected set;
        }

        /// <summary>
        /// 同步点绝对路径
        /// </summary>
        public string Path
        {
            get;
            protected set;
        }

        /// <summary>
        /// 绑定的uri
        /// </summary>
        public XUri Uri
        {
            get;
            protected set;
        }

        /// <summary>
        /// 同步点名称
        /// </summary>
        public string Name
        {
            get;
            protected set;
        }

        /// <summary>
        /// 同步类型
        /// </summary>
        public SyncType ST
        {
            get;
            protected set;
        }

        public SyncConfig Cfg
        {
            get;
            protected set;
        }

        public abstract bool IsDirty
        {
            get;
        }

        /// <summary>
        /// The base version only stores the status in Stat; overrides can add handling on top.
        /// </summary>
        public virtual void SetFailed(XResult stat)
        {
            Stat = stat;
        }

        /// <summary>
        /// Does nothing in the base class.
        /// </summary>
        public virtual void SetDirty()
        {
        }

        public abstract bool IsMonitable
        {
            get;
        }

        /// <summary>
        /// 同步时间切片
        /// </summary>
        public abstract void ObtainSlice();

        /// <summary>
        /// 等待同步时间切片
        /// </summary>
        /// <param name="time"></param>
        public abstract void WaitSlice(int time);

        /// <summary>
        /// 通知分析器
        /// </summary>
        /// <param name="msg"></param>
        public abstract void PostMessage(Message msg);

        /// <summary>
        /// 发送同步消息
        /// </summary>
        /// <param name="msg"></param>
        public abstract void SendMessage(Message msg);

        public abstract bool CheckUpdate();

        /// <summary>
        /// Delegates to Transfer, so Transfer must be assigned before this is called.
        /// </summary>
        public bool IsTranported()
        {
            return Transfer.IsTransported();
        }
        
        /// <summary>
        /// 验证状态
        /// </summary>
        /// <param name="stat"></param>
        /// <param name="path"></param>
        public void Verify(XResult stat, string path)
        {
            SyncErrorData dat = new SyncErrorData
            {
                Path = path
            };

            // Only a failed status throws. The SyncException carries the status code, the sync
            // path and the message, so callers can place Verify after each step as a guard.
            if (!stat.Succeed())
                throw new SyncException(stat.Stat, path, stat.Message);
        }

        public void Verify(XResult stat, XUri uri)
        {
            // The URI is turned into a sync path first, so the scheme check in UriToSyncPath runs
            // before the status is examined.
            string path = UriToSyncPath(uri);
            Verify(stat, path);
        }

        public string Generate(string syncPath)
        {
            // Lower-casing first makes paths that differ only in case share one id. For example,
            // "Docs/A.txt" and "docs/a.txt" map to the same transfer slot and cache entry.
            return XCrypt.ToUrlBase64Sha1(syncPath.ToLowerInvariant());
        }

        public bool PostEvent(EventType t, string path, XResult stat, JNode data)
        {
            return Control.PostEvent(t, path, stat, data);
        }
        
        public bool PostOp(OpInfo op)
        {
            // The id is derived from the path, so posting twice for the same path reuses the same
            // transfer id. Non-transfer ops go to Control without an id.
            string id = Generate(op.Path);

            switch (op.Op)
            {
                case OpType.Download:
                    return Transfer.StartDownload(id, op);
                case OpType.Upload:
                    return Transfer.StartUpload(id, op);
                default:
                    return Control.PostEvent(op);
            }
        }

        /// <summary>
        /// Unlike PostOp and CheckOp, this uses op.ExtId instead of regenerating from op.Path, so
        /// the op must already carry the id it was registered under.
        /// </summary>
        public void RemoveOp(OpInfo op)
        {
            string id = op.ExtId;

            switch (op.Op)
            {
                case OpType.Download:
                        Transfer.StopDownload(id);
                    break;
                case OpType.Upload:
                        Transfer.StopUpload(id);
                    break;
                default:
                        Control.RemoveEvent(id);
                    break;
            }
        }

        /// <summary>
        /// Uses the same routing and path-derived id as PostOp, but returns nothing.
        /// </summary>
        public void CheckOp(OpInfo op)
        {
            string id = Generate(op.Path);

            switch (op.Op)
            {
                case OpType.Download:
                    Transfer.CheckDownload(id, op);
                    break;
                case OpType.Upload:
                    Transfer.CheckUpload(id, op);
                    break;
                default:
                    Control.CheckEvent(op);
                    break;
            }
        }

        /// <summary>
        /// The cache entry is located by the path-derived id. Any exception is converted into an
        /// XResult through XResult.Parse rather than rethrown.
        /// </summary>
        public XResult MoveCacheTo(string syncPath)
        {
            try
            {
                string id = Generate(syncPath);
                Control.Chm.MoveTo(id, syncPath);
                return XResult.OK;
            }
            catch (Exception ex)
            {
                return XResult.Parse(ex);
            }
        }

        /// <summary>
        /// Like MoveCacheTo, this reports failure through the returned XResult instead of throwing.
        /// </summary>
        public XResult BackupFile(string syncPath)
        {
            try
            {                
                Control.Bkm.BackupFile(syncPath);
                return XResult.OK;
            }
            catch (Exception ex)
            {
                return XResult.Parse(ex);
            }
        }

        public string CalcStor(LFileInfo lfi)
        {
            // The using block closes the stream even if hashing throws.
            using (Stream s = Engine.Lfs.OpenFile(lfi))
            {
                return Engine.CalcStor(s);
            }
        }

        public string UriToSyncPath(XUri uri)
        {
            // The scheme must match the bound Uri's scheme. The result is uri.Path taken relative
            // to the bound Uri's path.
            G.Verify(Uri.Schema == uri.Schema, "ERROR_INTERNAL_ERROR");

            return XPath.SubPath(uri.Path, Uri.Path);
        }

        public XUri SyncPathToUri(string path)
        {
            string spath = XPath.RemoveCurrent(path);
            return Uri.Full(spath);
        }

        public string GetFullPath(string syncPath)
        {
            // The sync path is joined onto Path and then normalised; GetSyncPath reverses this
            // relative to Path.
            string assPath = XPath.FullPath(Path, syncPath);
            return XPath.GetFullPath(assPath);
        }

        public string GetSyncPath(string fullPath)
        {
            return XPath.SubPath(fullPath, Path);
        }

        public bool FilterLni(NodeInfo info)
        {
            // All three filters pass straight through to the matching Engine method.
            return Engine.DoFilterLNI(info);
        }

        public bool FilterRfi(RFileInfo info)
        {
            return Engine.DoFilterRFI(info);
        }

        public bool FilterLfi(LFileInfo info)
        {
            return Engine.DoFilterLFI(info);
        }

        public string GetBackupDirectory(bool create = false)
        {
            // Manager.Settings is read unconditionally here, so Manager must be set, whereas
            // MakeMetaPath itself tolerates a null manager.
            SyncSettings s = Manager.Settings;
            // Passing create through means the metadata directory is created before its backup
            // subfolder. With create false, only the path is computed and the disk is not touched.
            string meta = MakeMetaPath(Manager, create);
            string bkPath = XPath.Combine(meta, "backup");

            if (create && s.LfsType == DataType.Normal)
            {
                DirectoryInfo info = new DirectoryInfo(bkPath);
                if (!info.Exists)
                {
                    info.Create();
                    // DirectoryInfo caches its state, and Refresh makes later reads see the newly
                    // created directory.
                    info.Refresh();
                }
            }

            return bkPath;
        }

        public string MakeCachePath(string id)
        {
            // Expects an id such as the one Generate produces from a sync path.
            return Control.Chm.MakeCachePath(id);
        }

        public string MakeCacheDirectory(bool create = false)
        {
            SyncSettings s = Manager.Settings;
            // Uses the same pattern as the backup directory, but for the "cache" subfolder.
            string meta = MakeMetaPath(Manager, create);
            string chPath = XPath.Combine(meta, "cache");

            if (create && s.LfsType == DataType.Normal)
            {
                DirectoryInfo info = new DirectoryInfo(chPath);
                if (!info.Exists)
                {
                    info.Create();
                    info.Refresh();
                }
            }

            return chPath;
        }

        /// <summary>
        /// 生成元数据目录
        /// </summary>
        /// <param name="create">是否创建</param>
        /// <returns></returns>
        public string MakeMetaPath(SyncManager sm, bool create = true)
        {
            string metaPath = XPath.Combine(Path, ".calvinor-sync");

            if (create && sm != null && sm.Settings.LfsType == DataType.Normal)
            {
                DirectoryInfo info = new DirectoryInfo(metaPath);

                if (!info.Exists)
                {
                    info.Create();
                    info.Refresh();
                }

                // Refresh above ensures these attributes come from the existing directory. Hidden
                // is re-applied on every creating call, even when the directory already existed.
                FileAttributes fileAttributes = info.Attributes | FileAttributes.Hidden;
                File.SetAttributes(metaPath, fileAttributes);
            }

            return metaPath;
        }

        public void RemoveMetaPath(SyncManager sm)
        {
            string metaPath = XPath.Combine(Path, ".calvinor-sync");

            if (sm != null && sm.Settings.LfsType == DataType.Normal)
            {
                try
                {
                    DirectoryInfo info = new DirectoryInfo(metaPath);

                    if (info.Exists)
                    {
                        FileAttributes fileAttributes = info.Attributes;
                        // Hidden is cleared before the delete, and the recursive delete also
                        // removes the backup and cache subfolders. Any failure is logged and
                        // swallowed, so the caller is not told.
                        fileAttributes &= ~FileAttributes.Hidden;
                        File.SetAttributes(metaPath, fileAttributes);

                        info.Delete(true);
                    }
                }
                catch (Exception ex)
                {
                    Nano.Ext.Logs.Log.e("[remove meta path failed]: {0}", ex.Message);
                }
            }
        }

         /// <summary>
        /// 删除记录
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public bool DeleteRecord(string path)
        {
            return Control.DeleteRecord(path);
        }

        public RecordInfo GetRecord(string path)
        {
            return Control.GetRecord(path);
        }

        /// <summary>
        /// Returns one page of records, with the overall count written to total.
        /// </summary>
        public IEnumerable<RecordInfo> ListRecords(long pIndex, long pSize, out long total)
        {
            return Control.ListRecords(pIndex, pSize, out total);
        }

        /// <summary>
        /// 创建记录
        /// </summary>
        /// <param name="path"></param>
        /// <param name="op"></param>
        /// <param name="stat"></param>
        /// <param name="lv"></param>
        /// <param name="rv"></param>
        /// <param name="dstUri"></param>
        /// <returns></returns>
        public RecordInfo CreateRecord(string path, OpType op, XResult stat, long lv = 0, long rv = 0, XUri dstUri = default(XUri))
        {
            // Builds the URI from the sync path. The URI overload below does the reverse, and both
            // pass the op name as text to the protected overload.
            XUri uri = SyncPathToUri(path);
            return CreateRecord(path, op.ToString(), uri, stat, lv, rv, dstUri);
        }

        public RecordInfo CreateRecord(XUri uri, OpType op, XResult stat, long lv = 0, long rv = 0, XUri dstUri = default(XUri))
        {
            string path = UriToSyncPath(uri);
            return CreateRecord(path, op.ToString(), uri, stat, lv, rv, dstUri);
        }

        /// <summary>
        /// 创建记录
        /// </summary>
        /// <param name="path"></param>
        /// <param name="op"></param>
        /// <param name="uri"></param>
        /// <param name="stat"></param>
        /// <param name="lv"></param>
        /// <param name="rv"></param>
        /// <param name="dstUri"></param>
        /// <returns></returns>
        protected RecordInfo CreateRecord(string path, string op, XUri uri, XResult stat, long lv = 0, long rv = 0, XUri dstUri = default(XUri))
        {
            // Parsing ignores case. Because the public overloads pass op.ToString(), the round
            // trip always succeeds, numeric strings included. A subclass passing other text gets
            // an ArgumentException.
            OpType optype = (OpType)Enum.Parse(typeof(OpType), op, true);
            return Control.CreateRecord(optype, path, uri, stat, lv, rv, dstUri);
        }
    }
}
