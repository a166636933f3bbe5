/*
 * Turns sync operation outcomes into SyncEvent records and reconciles the engine's bookkeeping
 * after each operation. Init must supply the controller first, because Create and Check both read
 * its paths, id and engine. Check routes each operation kind to a handler that compares Engine.Lfs
 * with the recorded state. When the operation has finished or no longer applies, the handler calls
 * ClearNPath to clean the recorded version, optionally also dropping the Opq entry and the Ltr
 * node, and Check reports true.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Nano.Json;

using Sync.Cores;
using Sync.Common;
using Sync.Engines;
using Sync.Jobs;
using Sync.Models;

namespace Sync.Controls.Impls
{
    internal class EventManager : IEventManager
    {
        public SyncManager Mgr { get; }
        public SyncControler Ctrl { get; protected set; }
        public IEventHandler Handler { get; protected set; }

        public EventManager(SyncManager mgr)
        {
            Mgr = mgr;
        }

        public void Init(SyncControler ctrl, IEventHandler handler)
        {
            Ctrl = ctrl;
            Handler = handler;
        }

        /// <summary>
        /// path is resolved through Ctrl.GetFullPath before it is stored in the event.
        /// </summary>
        public SyncEvent Create(EventType t, string id, string path, XUri uri, XResult stat, JNode data)
        {
            path = Ctrl.GetFullPath(path);

            var e = new SyncEvent
            {
                Type = t,
                SyncId = Ctrl.Id,
                Path = path,

                Uri = uri,
                Stat = stat,
                Data = data,
            };

            return e;
        }

        /// <summary>
        /// A successful download operation becomes Pull when the controller's sync type is Down,
        /// and Push otherwise. Every other successful operation, and every failure, becomes Alert.
        /// Data carries the operation's name.
        /// </summary>
        public SyncEvent Create(OpInfo it)
        {
            string path = Ctrl.GetFullPath(it.Path);
            var e = new SyncEvent
            {
                SyncId = Ctrl.Id,
                Path = path,

                Uri = it.Uri,
                Stat = it.Stat,

                Data = it.Op.ToString(),
            };

            if (e.Stat.Succeed())
            {
                switch (it.Op)
                {
                    case OpType.DownRFileAdd:
                    case OpType.DownRFileMerge:
                    case OpType.DownRFileConflict:
                    case OpType.DownRDirecotryAdd:
                    case OpType.DownRDirecotryMerge:
                    case OpType.DownRDirectoryConflict:
                    case OpType.DownRDirectoryDeleteToFile:
                        e.Type = Ctrl.Ctx.ST == SyncType.Down ?
                            EventType.Pull : EventType.Push;
                        break;
                    case OpType.DownRDirectoryDelete:
                    case OpType.DownRFileDelete:
                        e.Type = Ctrl.Ctx.ST == SyncType.Down ?
                            EventType.Pull : EventType.Push;
                        break;
                    default:
                        e.Type = EventType.Alert;
                        break;
                }
            }
            else
            {
                e.Type = EventType.Alert;
            }

            return e;
        }

        public void GetById(string id)
        {
        }

        public void RemoveById(string id)
        {
        }

        /// <summary>
        /// Returns true when a handler cleared the operation's state. Upload kinds, and kinds
        /// without a case, return false and are left untouched. Every handler runs DealByDefault
        /// first, so a sync type mismatch or a failed status always ends the operation regardless
        /// of local state.
        /// </summary>
        public bool Check(OpInfo it)
        {
            bool done = false;
            switch (it.Op)
            {
                //下载文件 原目录L -> 文件L
                case OpType.DownLFileMergeToFile:
                case OpType.DownRDirectoryMergeToDirectory:
                case OpType.DownRDirectoryConflictToDirectory:
                    // These kinds need no local check: they end only under the default conditions.
                    done = DealByDefault(it, true);
                    break;

                //下载文件 原文件L -> 目录L
                case OpType.DownRDirecotryAddToFile:
                case OpType.DownRDirectoryMergeToFile:
                case OpType.DownRDirectoryConflictToFile:
                    done = DealDirectoryConlict(it);
                    break;

                //下载目录 目录L -> 存在目录L
                case OpType.DownRDirecotryMerge:
                    done = DealDirectoryMerge(it);
                    break;
                case OpType.DownRDirecotryAdd:
                case OpType.DownRDirectoryConflict:
                    done = DealDirectoryConflict(it);
                    break;
                //删除的目录
                //下载目录 文件L -> 目录L不存在
                case OpType.DownRDirectoryDelete:
                    done = DealDirectoryDelete(it, false);
                    break;
                case OpType.DownRDirectoryDeleteToFile:
                    done = DealDirectoryDelete(it, true);
                    break;

                //下载文件 文件L -> 文件L不存在
                case OpType.DownRFileAdd:
                case OpType.DownRFileMerge:
                case OpType.DownRFileConflict:
                    done = DealByDefault(it, true);
                    break;

                //下载文件 目录L -> 文件L不存在
                case OpType.DownRFileAddToDirecotry:
                case OpType.DownRFileMergeToDirectory:
                case OpType.DownRFileConflictToDirectory:
                    done = DealFileConlict(it);
                    break;

                //下载文件 文件L -> 文件L存在
                case OpType.DownRFileAddToFile:
                case OpType.DownRFileMergeToFile:
                case OpType.DownRFileConflictToFile:
                    done = DealFileMerge(it);
                    break;


                //删除的文件
                //下载文件 文件L -> 删除文件
                case OpType.DownRFileDelete:
                    done = DealFileDelete(it);
                    break;
                //下载文件 文件L -> 删除文件
                case OpType.DownRFileDeleteConflict:
                    // A delete conflict is handled exactly like a plain remote delete.
                    done = DealFileDelete(it);
                    break;

                case OpType.UpLFileConflict:
                case OpType.UpLFileMerge:

                case OpType.UpLDirectoryAdd:
                case OpType.UpLDirectoryConflict:
                case OpType.UpLDirectoryMerge:
                    //上传的文件是基于RV；不用检查；
                    break;
                default:
                    break;
            }
            return done;
        }

        //下载目录 目录L -> 存在目录L
        private bool DealDirectoryMerge(OpInfo it)
        {
            if (DealByDefault(it, true)) return true;

            // When the local directory exists, the operation counts as finished without calling
            // ClearNPath. The directory is removed only if Lfs lists no entries in it and no child
            // node in Ltr has a pending download in Opq.
            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            if (info != null)
            {
                var ltr = Ctrl.Ctx.Engine.Ltr;
                var opq = Ctrl.Ctx.Engine.Opq;
                var lfs = Ctrl.Ctx.Engine.Lfs;

                var node = ltr.GetNode(it.Path);
                var children = lfs.List(info);

                bool isEmpty = true;
                // Only the first entry matters: finding any entry means the directory is not
                // empty.
                foreach (var cv in children)
                {
                    isEmpty = false;
                    break;
                }

                if (isEmpty)
                {
                    var cns = ltr.List(node);
                    foreach (var cn in cns)
                    {
                        string p = XPath.Combine(it.Path, cn.Name);
                        if (opq.IsDownloading(p))
                        {
                            isEmpty = false;
                            break;
                        }
                    }
                }

                if (isEmpty)
                {
                    lfs.RemoveDirectory(info);
                }
                return true;
            }
            else if (info == null)
            {
                // A missing local directory clears the version and also drops the Opq entry and
                // the Ltr node.
                ClearNPath(it.Path, true);
                return true;
            }
            return false;
        }

        //原文件L -> 目录L
        private bool DealDirectoryConflict(OpInfo it)
        {
            if (DealByDefault(it, true)) return true;

            // An existing local path ends the operation with full removal. When the path is
            // missing, nothing is cleared and false is returned.
            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            if (info != null)
            {
                ClearNPath(it.Path, true);
                return true;
            }
            return false;
        }

        //文件L -> 文件L不存在
        private bool DealDirectoryDelete(OpInfo it, bool locaIsFile)
        {
            // removeLni is false here, so the default conditions clean only the recorded version
            // and keep the Opq entry and the Ltr node.
            if (DealByDefault(it, false)) return true;

            // A missing path, a local directory, or a local file whose Version differs from it.LV
            // clears fully. A local file still at it.LV, or any existing path when locaIsFile is
            // false, returns false and is left pending.
            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            if (info == null)
            {
                //系统认为文件已经不存在
                ClearNPath(it.Path, true);
                return true;
            }
            else if (locaIsFile == false)
            {
                return false;
            }
            else if (info.IsDirectory())
            {
                //系统认为文件已经不存在
                ClearNPath(it.Path, true);
                return true;
            }
            else if (info.Version != it.LV)
            {
                //系统认为文件已经不存在
                ClearNPath(it.Path, true);
                return true;
            }
            return false;
        }

        //文件L -> 文件L存在
        private bool DealDirectoryConlict(OpInfo it)
        {
            if (DealByDefault(it, false)) return true;

            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            // A missing path clears fully. The directory branch and the version-mismatch branch
            // pass false, so only the recorded version is cleaned and the Opq entry and Ltr node
            // remain.
            if (info == null)
            {
                ClearNPath(it.Path, true);
                return true;
            }
            else if (info.IsDirectory())
            {
                //无论本地的目录是否有变化，都不在进行操作
                ClearNPath(it.Path, false);
                return true;
            }
            else if (it.LV != info.Version)
            {
                //如果不一致，则重新一次；如果一致，则不在操作，不在重复冲突
                ClearNPath(it.Path, false);
                return true;
            }
            return false;
        }

        private bool DealFileAdd(OpInfo it, bool removeLni)
        {
            // An existing local path ends the operation, and removeLni controls both the default
            // check and the clear. A missing path returns false.
            if (DealByDefault(it, removeLni)) return true;

            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            if (info != null)
            {
                ClearNPath(it.Path, removeLni);
                return true;
            }
            return false;
        }

        private bool DealFileMerge(OpInfo it)
        {
            // Clears fully when the local file is gone. An existing file leaves the operation
            // pending.
            if (DealByDefault(it, true)) return true;

            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            if (info == null)
            {
                ClearNPath(it.Path, true);
                return true;
            }
            return false;
        }

        private bool DealFileDelete(OpInfo it)
        {
            // Same shape as DealFileMerge: only a missing local path, or the default conditions,
            // end the operation.
            if (DealByDefault(it, true)) return true;

            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            if (info == null)
            {
                ClearNPath(it.Path, true);
                return true;
            }
            return false;
        }

        private bool DealFileConlict(OpInfo it)
        {
            // The default check keeps the Opq entry and the Ltr node, but a missing local path
            // still clears fully.
            if (DealByDefault(it, false)) return true;

            var info = Ctrl.Ctx.Engine.Lfs.GetInfo(it.Path);
            if (info == null)
            {
                ClearNPath(it.Path, true);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Ends the operation when the controller's sync type differs from the one recorded on the
        /// operation, or when the operation did not succeed. removeLni decides whether the Opq
        /// entry and the Ltr node are removed too.
        /// </summary>
        private bool DealByDefault(OpInfo it, bool removeLni)
        {
            if (Ctrl.ST != it.ST)
            {
                ClearNPath(it.Path, removeLni);
                return true;
            }

            if (!it.Stat.Succeed())
            {
                ClearNPath(it.Path, removeLni);
                return true;
            }
            return false;
        }

        private void ClearNPath(string path, bool removeIt)
        {
            // The version is always cleaned, even when no Ltr node exists for path. With removeIt,
            // the Opq entry is then removed, along with the Ltr node if one is found.
            Ctrl.Ctx.Engine.Ltr.CleanPathRV(path);

            if (removeIt)
            {
                Ctrl.Ctx.Engine.Opq.TryRemove(path, true);

                var it = Ctrl.Ctx.Engine.Ltr.GetNode(path);
                if (it != null)
                    Ctrl.Ctx.Engine.Ltr.RemoveNode(it);
            }
        }
    }
}
