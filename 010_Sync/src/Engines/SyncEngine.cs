/*
 * Drives one sync pair through its life and through each sync run. Create or Init opens the pair's
 * store and builds the tree, remote, local and operation-queue services, moving Status from Unkown
 * to Wait; Uninit closes the store and returns Status to Unkown. Execute runs a pass: ScanPrepare
 * sets up a ScanContext, the down and up scanners walk it, and ScanOver waits until transfers end
 * or the context turns dirty, after which a message or event reports the outcome. DoneUpload and
 * DoneDownload match finished transfers to their queued operation and update tree nodes, the queue
 * and records. The filter methods decide which paths take part.
 */
using System;

using Nano.Xapi;
using Nano.Xapi.Netdisk.Api;
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Nano.Json;
using Nano.Ext;

using Sync.Common;
using Sync.Models;
using Sync.Database;
using Sync.Cores;
using Sync.Transport;
using Sync.Common.Error;
using Sync.Engines.Scan;

namespace Sync.Engines
{
    public class SyncEngine 
    {
        /// <summary>
        /// Serializes Create, Init and Uninit against each other. Start, Stop and the sync pass
        /// change Status without taking this lock.
        /// </summary>
        object m_lifeMetux;

        public SyncContext Ctx { get; internal set; }
        public SyncStore Store { get; internal set; }

        public ILtr Ltr { get; internal set; }
        public IRfs Rfs { get; internal set; }
        public ILfs Lfs { get; internal set; }
        public IOpq Opq { get; internal set; }

        public EngineStatus Status { get; internal set; }
        
        public bool Paused { get; private set; }

        public SyncEngine(SyncContext ctx)
        {
            Ctx = ctx;
            Status = EngineStatus.Unkown;
            m_lifeMetux = new object();
            Paused = false;
        }

        /// <summary>
        /// Sets up a new pair: the store is created with MakeMetaPath(sm, true) rather than loaded,
        /// but otherwise this matches Init. It requires Status Unkown and leaves it at Wait.
        /// </summary>
        public void Create(SyncManager sm)
        {
            lock (m_lifeMetux)
            {
                G.Assert(Status == EngineStatus.Unkown);
                Log.d("[Engine.Create] uri={0},path={1},st={2} => {3}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Stat);

                DataManager db = sm.Data;
                long userId = sm.Settings.User.Id;
                string metaPath = Ctx.MakeMetaPath(sm, true);
                Store = db.CreateSyncStore(metaPath, userId, Ctx.Id, Ctx.Path, Ctx.Uri, Ctx.ST.ToString());

                OnInit();
                Status = EngineStatus.Wait;
            }
        }

        public void Destroy()
        {
            if (Store != null) Store.Distroy();
        }

        /// <summary>
        /// Reopens an existing pair: the store is loaded with MakeMetaPath(sm, false), and its Stat
        /// must succeed before the services are built.
        /// </summary>
        public void Init(SyncManager sm)
        {
            lock (m_lifeMetux)
            {
                Log.d("[Engine.Init] uri={0},path={1},st={2} => {3}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Stat);
                G.Assert(Status == EngineStatus.Unkown);

                DataManager db = sm.Data;
                long userId = sm.Settings.User.Id;
                string metaPath = Ctx.MakeMetaPath(sm, false);
                Store = db.LoadSyncStore(metaPath, userId, Ctx.Id, Ctx.Path, Ctx.Uri, Ctx.ST.ToString());
                G.Verify(Store.Stat);
                OnInit();
                Status = EngineStatus.Wait;
            }
        }

        /// <summary>
        /// Closes the store only when Status is not Unkown. A second call, or a call on an engine
        /// that was never set up, does nothing. Afterwards the engine can be passed to Init again.
        /// </summary>
        public void Uninit(SyncManager sm)
        {
            Log.d("[Engine.Uninit] uri={0},path={1},st={2} => {3}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Stat);
            lock (m_lifeMetux)
            {
                if (Status != EngineStatus.Unkown)
                {
                    if (Store != null) Store.Close();

                    Status = EngineStatus.Unkown;
                }
            }
        }

        public void Start()
        {
            Status = EngineStatus.Wait;
            Log.d("[Engine.Started] uri={0},path={1},st={2} => {3}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Stat);

        }

        public void Stop()
        {
            Status = EngineStatus.Stoped;
            Log.d("[Engine.Stoped] uri={0},path={1},st={2} => {3}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Stat);
        }

        /// <summary>
        /// Runs inside the Create or Init lock while Status is still Unkown; Status becomes Wait
        /// only after this returns, so the Assert holds.
        /// </summary>
        void OnInit()
        {
            Log.d("[Engine.Init] uri={0},path={1},st={2} => {3}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Stat);
            G.Assert(Status == EngineStatus.Unkown);

            // Each factory receives this engine. ScanContext later reads these four services
            // through Ctx.Engine.
            Ltr = SyncFactory.CreateLTR(Ctx, this);
            Rfs = SyncFactory.CreateRFS(Ctx, this);
            Lfs = SyncFactory.CreateLFS(Ctx, this);
            Opq = SyncFactory.CreateOPQ(Ctx, this);

            Paused = false;
        }

        void SyncDealErrorStatus(string root)
        {
            if (Ctx.Stat.Succeed()) return;
        }

        void CheckSyncable()
        {
            G.Verify(Ctx.Enabled, "LERR_ENGINE_DISABLED");
            G.Verify(Status != EngineStatus.Analysising, "LERR_ENGINE_ANLYSING");
        }

        internal void PeekForNext()
        {
            Ctx.ObtainSlice();
        }

        /// <summary>
        /// Catches every exception of the pass, so callers never see one; each is turned into an
        /// XResult and handed to SyncFailed. A SyncException reports its own Path, which replaces
        /// syncPath as the failing path.
        /// </summary>
        public void Execute(string syncPath, bool isRealTime = false, bool isLocalDirtry = false)
        {
            try
            {
                CheckSyncable();

                bool over = DoSync(syncPath, isRealTime, isLocalDirtry);
                SyncSucceed(syncPath, over);
            }
            catch (SyncException ex)
            {
                string path = ex.Path;
                XResult xr = XResult.Parse(ex);
                SyncFailed(path, xr);
            }
            catch (XError ex)
            {
                XResult xr = XResult.Parse(ex);
                SyncFailed(syncPath, xr);
            }
            catch (Exception ex)
            {
                XResult xr = XResult.Parse(ex);
                SyncFailed(syncPath, xr);
            }
        }

        public void UpGradeData()
        {

        }

        /// <summary>
        /// Returns what ScanOver returns: true when all transfers ended, false when the context
        /// turned dirty first. Execute passes this flag on to SyncSucceed.
        /// </summary>
        bool DoSync(string root, bool isRealTime, bool isLocalDirtry)
        {
            Log.d("[Sync.Start] uri={0},path={1},st={2} => {3} : {4}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Stat, isLocalDirtry);
            
            using (XStopWatch sw = new XStopWatch("Engine.DoSync", "Sync {0}", root))
            {
                sw.Print(true, "Sync Start {0}", root);

                // 1. scan disk
                ScanContext sctx = ScanPrepare(root);

                // The down scan runs on every pass; only the up scan is conditional.
                ScanDown(sctx);
                
                if (isRealTime)
                {
                    // A real-time pass scans up only when local changes are flagged or the remote
                    // root differs from the stored one. No stored node sets ver, and so does, for
                    // example, a stored RV of 41 against a remote Version of 42. Equal values with
                    // a clean local side skip ScanUp.
                    bool ver = sctx.NRoot == null || sctx.NRoot.RV != sctx.RRoot.Version;
                    if (isLocalDirtry || ver)
                    {
                        ScanUp(sctx);
                    }
                }
                else
                {
                    ScanUp(sctx);
                }

                return ScanOver(sctx);
            }
        }

        void SyncSucceed(string root, bool over)
        {
            Log.d("[Scan.Succeed] uri={0},path={1},st={2},enabled={3}=>{4}:{5}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Enabled, Ctx.Stat, over);
            // over is false when the context turned dirty before transfers finished; that case
            // posts ss.Analyze with the same root instead of ss.Succeed.
            if (over)
            {
                Ctx.PostMessage(new Message("ss.Succeed", root));
            }
            else
            {
                Ctx.PostMessage(new Message("ss.Analyze", root));
            }
        }

        void SyncFailed(string root, XResult ret)
        {
            Log.d("[Sync.Failed] uri={0},path={1},st={2},enabled={3}=>{4}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Enabled, ret);

            // Network failures mark the engine Failed but post ss.Idle instead of an Abort event.
            if (ret.Stat == "ERROR_UNEXP_NET_ERR" || ret.Stat == "ERROR_BAD_NET_RESP")
            {
                Status = EngineStatus.Failed;
                Ctx.PostMessage(new Message("ss.Idle", null));
            }
            else if (ret.Stat == "LERR_ENGINE_EXITED" || ret.Stat == "LERR_ENGINE_DISABLED")
            {
                G.Assert(false);
            }
            else
            {
                // A looper that has quit, or a sync refused while another scans, leaves Status as
                // it is and posts nothing.
                if (ret.Stat == "LERR_LOOPER_QUITED" || ret.Stat == "LERR_ENGINE_ANLYSING")
                {
                    return;
                }

                string path = ParsePath(ret, root);

                Status = EngineStatus.Failed;

                Ctx.PostEvent(EventType.Abort, path, ret, OpType.SyncFailed.ToString());
            }
        }

        /// <summary>
        /// Uses the path of a SyncErrorData stored under the "__sync__" key of the result. Any
        /// other value there, or none at all, falls back to root.
        /// </summary>
        string ParsePath(XResult ret, string root)
        {
            SyncErrorData md = ret.TryGet("__sync__", null) as SyncErrorData;
            if (md != null)
            {
                return md.Path;
            }
            return root;
        }

        /// <summary>
        /// Status becomes Analysising first, so CheckSyncable refuses other passes until ScanOver
        /// or SyncFailed changes it. The root is cleaned with XPath.RemoveCurrent before any
        /// lookup.
        /// </summary>
        ScanContext ScanPrepare(string root)
        {
            Status = EngineStatus.Analysising;
            SyncType type = Ctx.ST;

            ScanContext sctx = new ScanContext(Ctx);
            sctx.Path = XPath.RemoveCurrent(root);
            sctx.Uri = Ctx.Uri;
            sctx.ST = Ctx.ST;

            sctx.LRoot = Lfs.GetInfo(sctx.Path);
            G.Verify(sctx.LRoot != null, "LERR_LFS_ROOT_NOT_FOUND");

            try
            {
                // A missing remote root is reported as LERR_RFS_INVALIED_ROOT with its own
                // message; any other XError goes to G.Verify with its original status and message.
                sctx.RRoot = Rfs.GetInfo(sctx.Uri);
            }
            catch (XError ex)
            {
                if (ex.Stat == "LERR_RFS_FILE_NOT_FOUND") G.Verify("LERR_RFS_INVALIED_ROOT", "找不到云端同步目录，同步已停止");
                G.Verify(ex.Stat, ex.Message);
            }

            PeekForNext();

            // A null result here counts in DoSync as a remote change during a real-time pass.
            sctx.NRoot = Ltr.GetNode(sctx.Path);

            SyncDealErrorStatus(root);

            // Every queued operation is checked against the context before the scanners run, with
            // ObtainSlice called after each one.
            foreach (var op in Opq.ListAll())
            {
                Ctx.CheckOp(op);
                Ctx.ObtainSlice();
            }

            return sctx;
        }

        /// <summary>
        /// Loops until one of two exits: a dirty context returns false even when transfers remain,
        /// and a finished transport returns true. Dirtiness is tested first, so when both hold the
        /// result is false.
        /// </summary>
        bool ScanOver(ScanContext ctx)
        {
            Log.d("[Sync.Transporting] uri={0},path={1},st={2},enabled={3}=>{4}", Ctx.Uri, Ctx.Path, Ctx.ST, Ctx.Enabled, Ctx.Stat);

            Status = EngineStatus.Transporting;

            while (true)
            {
                Ctx.ObtainSlice();

                if (Ctx.IsDirty)
                {
                    return false;
                }
                if (Ctx.IsTranported())
                {
                    return true;
                }

                Ctx.WaitSlice(-1);
            }
        }

        void ScanDown(ScanContext ctx)
        {
            DownScaner dts = new DownScaner(this, ctx);
            dts.Start(ctx);
        }

        void ScanUp(ScanContext ctx)
        {
            UpScanner dts = new UpScanner(this, ctx);
            dts.Start(ctx);
        }

        /// <summary>
        /// Takes a finished upload and compares it with the queued operation for the same path. A
        /// missing or non-Upload operation is only logged, and a vanished local file drops the
        /// operation. Otherwise the error or success handler runs and its result goes to G.Verify.
        /// </summary>
        public void DoneUpload(UploadItem upi)
        {
            XResult xret = XResult.OK;
            NodeInfo ni = Ltr.GetNode(upi.Path);
            LFileInfo lfi = Lfs.GetInfo(upi.Path);
            OpInfo oi = Opq.Get(upi.Path);

            if (oi == null || oi.Op != OpType.Upload)
            {
                Log.d("[DoneUpload] {0} op missing or not matched", upi.Path);
            }
            else if (lfi == null)
            {
                Opq.TryRemove(upi.Path, false);
                Log.d("[DoneUpload] {0} lfi missing", upi.Path);
            }
            else if (!upi.Stat.Succeed())
            {
                Log.d("[DoneUpload] {0} failed:{1}", upi.Path, upi.Stat);

                xret = ProcUploadError(upi, lfi, ni, oi);
                G.Verify(xret);
            }
            else
            {
                Log.d("[DoneUpload] {0} succeed:{1}", upi.Path, upi.Stat);
                
                xret = ProcUploadSucceed(upi, lfi, ni, oi);
                G.Verify(xret);
            }
        }

        /// <summary>
        /// Returns OK for outcomes fully handled here and a failing result otherwise. Local-file
        /// errors drop the operation and the file node, keeping directory nodes. Rejections by rule
        /// or access are recorded and returned unchanged. Other errors save their status on the
        /// queued operation and record it.
        /// </summary>
        XResult ProcUploadError(UploadItem it, LFileInfo lfi, NodeInfo lni, OpInfo op)
        {
            XResult ret = it.Stat;

            if (ret.Stat == "LERR_LFS_INVALIED_DIRECTORY" || ret.Stat == "LERR_LFS_FILE_NOT_FOUND")
            {
                Opq.TryRemove(op.Path, false);
                if (lni != null && !lni.IsDirectory()) Ltr.RemoveNode(lni);
                Ctx.CreateRecord(it.Path, OpType.Upload, op.Stat, 0, 0, default(XUri));
                return XResult.OK;
            }
            else if (ret.Stat == "LERR_UPLOAD_OP_NOT_FOUND")
            {
                return XResult.OK;
            }
            else if (ret.Stat == "LERR_PROC_EXITED" || ret.Stat == "LERR_PROC_ABORTED")
            {
                return ret;
            }
            else if (ret.Stat == "LERR_UPLOAD_FILE_CHANGED")
            {
                op = Opq.UpdateEventStat(it.Path, ret);
                Ctx.CreateRecord(it.Path, OpType.Upload, op.Stat, 0, 0, default(XUri));

                // Inside this branch ret.Is always matches, so OK is returned once the status is
                // saved.
                return ret.Is("LERR_UPLOAD_FILE_CHANGED") ? XResult.OK : ret;
            }
            else if (ret.Stat == "ERR_INVALID_SUFFIX" || ret.Stat == "ERR_SIZE_LIMITED" || 
                     ret.Stat == "ERR_ACL_ACCESS_DENIED" || ret.Stat == "ERR_ACCESS_PROTOCOL_DENIED")
            {
                Ctx.CreateRecord(it.Path, OpType.Upload, it.Stat, 0, 0, default(XUri));
                return ret;
            }
            else if (ret.Stat == "ERROR_INTERNAL_ERROR" || ret.Stat == "ERROR_UNEXP_NET_ERR" || ret.Stat == "ERROR_BAD_NET_RESP")
            {
                // Transient errors are counted on the item. While ErrorCount is 0 to 5 it is only
                // increased and it.Stat returned. At 6 or more the count is reset to 0 and the
                // error is saved, recorded and alerted; only ERROR_INTERNAL_ERROR is then turned
                // into OK.
                if (it.ErrorCount > 5)
                {
                    it.ErrorCount = 0;
                    
                    op = Opq.UpdateEventStat(it.Path, ret);
                    Ctx.CreateRecord(it.Path, OpType.Upload, op.Stat, 0, 0, default(XUri));
                    Ctx.PostEvent(EventType.Alert, it.Path, op.Stat, op.ToString());
                    return ret.Is("ERROR_INTERNAL_ERROR") ? XResult.OK : ret;
                }

                it.ErrorCount++;
            }
            else
            {
                op = Opq.UpdateEventStat(it.Path, ret);
                Ctx.CreateRecord(it.Path, OpType.Upload, op.Stat, 0, 0, default(XUri));

                // Alerts only when the context's own status differs from this error, so an error
                // already shown for the pair is not alerted again for each file.
                if (!Ctx.Stat.Is(ret.Stat))
                {
                    Ctx.PostEvent(EventType.Alert, it.Path, op.Stat, op.ToString());
                }
            }

            return it.Stat;
        }

        /// <summary>
        /// The node and queue are updated only when the operation's LV still equals the uploaded
        /// MTime. If the file was queued again with a newer version, that operation stays for its
        /// own upload. The record is written in both cases.
        /// </summary>
        XResult ProcUploadSucceed(UploadItem it, LFileInfo lfi, NodeInfo lni, OpInfo op)
        {
            if (op.LV == it.MTime)
            {
                if (lni == null)
                {
                    lni = Ltr.CreateNode(it.Path, lfi.Attr, it.MTime, it.Item.RSMTime, it.Item.Size, it.Item.Stor);
                }
                else
                {
                    Ltr.UpdateFileNode(lni, it.MTime, it.Item.RSMTime, it.Item.Size, it.Item.Stor, 0);
                }
                Opq.TryRemove(op.Path, false);
            }

            Ctx.CreateRecord(it.Path, OpType.UpRFileCreated, op.Stat, 0, 0, default(XUri));
            return XResult.OK;
        }

        /// <summary>
        /// Mirrors DoneUpload for downloads, except that the tree node must exist rather than the
        /// local file; without a node the operation is dropped.
        /// </summary>
        public void DoneDownload(DownloadItem item)
        {
            XResult xret = XResult.OK;
            NodeInfo ni = Ltr.GetNode(item.Path);
            OpInfo op = Opq.Get(item.Path);

            if (op == null || op.Op != OpType.Download)
            {
                Log.d("DoneDownload {0} op missing or not matched.", item.Path);
            }
            else if (ni == null)
            {
                Log.d("DoneDownload {0} lni missing.", item.Path);
                Opq.TryRemove(item.Path, false);
            }
            else if (!item.Stat.Succeed())
            {
                xret = ProcDownloadFailed(item, ni, op);
                G.Verify(xret);
            }
            else
            {
                xret = ProcDownloadSucceed(item, ni, op);
                G.Verify(xret);
            }
        }
        
        /// <summary>
        /// Follows ProcUploadError with two differences: a repeated network error posts Notify
        /// rather than Alert, and LERR_DOWNLOAD_NOT_FOUND returns OK with no change.
        /// </summary>
        XResult ProcDownloadFailed(DownloadItem it, NodeInfo lni, OpInfo op)
        {
            XResult ret = it.Stat;
            
            if (ret.Stat == "LERR_LFS_INVALIED_DIRECTORY" || ret.Stat == "LERR_LFS_FILE_NOT_FOUND")
            {
                Opq.TryRemove(op.Path, false);
                if (lni != null && !lni.IsDirectory()) Ltr.RemoveNode(lni);
                Ctx.CreateRecord(it.Path, OpType.Download, op.Stat, 0, 0, default(XUri));
                return XResult.OK;
            }
            else if (ret.Stat == "LERR_PROC_EXITED" || ret.Stat == "LERR_PROC_ABORTED")
            {
                return ret;
            }
            else if (ret.Stat == "ERR_INVALID_SUFFIX" || ret.Stat == "ERR_SIZE_LIMITED" || 
                     ret.Stat == "ERR_ACL_ACCESS_DENIED" || ret.Stat == "ERR_ACCESS_PROTOCOL_DENIED")
            {
                Ctx.CreateRecord(it.Path, OpType.Download, it.Stat, 0, 0, default(XUri));
                return ret;
            }
            else if (ret.Stat == "LERR_DOWNLOAD_NOT_FOUND")
            {
                return XResult.OK;
            }
            else if (ret.Stat == "ERROR_INTERNAL_ERROR" || ret.Stat == "ERROR_UNEXP_NET_ERR" || ret.Stat == "ERROR_BAD_NET_RESP")
            {
                if (it.ErrorCount > 5)
                {
                    it.ErrorCount = 0;
                    
                    op = Opq.UpdateEventStat(it.Path, it.Stat);
                    Ctx.CreateRecord(it.Path, OpType.Download, op.Stat, 0, 0, default(XUri));
                    Ctx.PostEvent(EventType.Notify, it.Path, op.Stat, op.ToString());
                    return ret.Is("ERROR_INTERNAL_ERROR") ? XResult.OK : ret;
                }

                it.ErrorCount++;
            }
            else
            {
                op = Opq.UpdateEventStat(it.Path, it.Stat);
                Ctx.CreateRecord(it.Path, OpType.Download, op.Stat, 0, 0, default(XUri));

                if (!Ctx.Stat.Is(ret.Stat))
                {
                    Ctx.PostEvent(EventType.Notify, it.Path, op.Stat, op.ToString());
                }
            }

            return it.Stat;
        }

        XResult ProcDownloadSucceed(DownloadItem it, NodeInfo lni, OpInfo op)
        {
            // Both versions must still match the operation. A download finished for an older queue
            // entry returns OK and changes nothing, leaving the newer operation queued.
            if (op.RV != it.MTime || op.LV != it.LMTime)
            {
                Log.e("ProcDownloadSucceed {0} rv not matched, {1} != {2}", it.Path, lni.RV, op.RV);
                return XResult.OK;
            }

            LFileInfo lfi = Lfs.GetInfo(it.Path);

            if (Ctx.ST == SyncType.Both || Ctx.ST == SyncType.Down)
            {
                // When the local file still matches the version seen at queue time (and one was
                // seen, LMTime not 0), the cache is moved over with no backup.
                if (lfi != null && it.LMTime != 0 && it.LMTime == lfi.Version)
                {
                    lfi = MoveCacheToFile(it.Path);

                    Ltr.UpdateFileNode(lni, lfi.Version, it.MTime, it.Size, it.Stor, 0);
                    Opq.TryRemove(it.Path, false);

                    Ctx.CreateRecord(it.Path, OpType.DownRFileCreated, op.Stat, 0, 0, default(XUri));

                    return XResult.OK;
                }
            }

            // Any other existing local file is first removed with a backup. If that fails, its
            // result is returned before the cache is moved, so the node and queue stay unchanged.
            if (lfi != null)
            {
                XResult ret = Lfs.RemoveFileWithBackUp(lfi);
                if (ret.Stat != XResult.OK.Stat)
                {
                    return ret;
                }
            }

            lfi = MoveCacheToFile(it.Path);

            // The node takes the local version read after the move, together with the remote
            // MTime, size and Stor of the download.
            Ltr.UpdateFileNode(lni, lfi.Version, it.MTime, it.Size, it.Stor, 0);
            Opq.TryRemove(it.Path, false);

            Ctx.CreateRecord(it.Path, OpType.DownRFileCreated, op.Stat, 0, 0, default(XUri));
            return XResult.OK;
        }

        /// <summary>
        /// Moves the downloaded cache into place, then reads the file again so callers get its new
        /// local version.
        /// </summary>
        LFileInfo MoveCacheToFile(string syncPath)
        {
            Ctx.MoveCacheTo(syncPath);
            return Lfs.GetInfo(syncPath);
        }

        /// <summary>
        /// PeekForNext is handed to XStor.Calc as its callback, which lets the engine call
        /// ObtainSlice while a stream is hashed; the digest is returned as URL-safe Base64.
        /// </summary>
        public string CalcStor(System.IO.Stream stream, Action verify = null)
        {
            byte[] mds = XStor.Calc(stream, 8388608, Nano.Xapi.Netdisk.Api.XUfa.EMPTY, PeekForNext);
            return XCrypt.ToUrlBase64(mds);
        }

        /// <summary>
        /// Remote entries are filtered by their path relative to the sync root, using the same name
        /// rules as local files.
        /// </summary>
        internal bool DoFilterRFI(RFileInfo rfi)
        {
            string syncpath = Ctx.UriToSyncPath(rfi.Uri);
            return FilterByFileName(syncpath);
        }

        /// <summary>
        /// Skips only the ".calvinor-sync" directory node. File nodes always pass.
        /// </summary>
        internal bool DoFilterLNI(NodeInfo lni)
        {
            if (lni.IsDirectory())
            {
                return lni.Name != ".calvinor-sync";
            }

            return true;
        }
        
        /// <summary>
        /// Any exception from the name rules, such as a NullReferenceException on a null path,
        /// turns into false, so the path is skipped.
        /// </summary>
        internal bool FilterLFI(string syncPath)
        {
            try
            {
                return FilterByFileName(syncPath);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Converts the full local name to a sync path before applying the name rules; unlike
        /// FilterLFI, exceptions are not caught here.
        /// </summary>
        internal bool DoFilterLFI(LFileInfo lfi)
        {
            string syncpath = Ctx.GetSyncPath(lfi.FullName);
            return FilterByFileName(syncpath);
        }

        /// <summary>
        /// Returns false for paths to skip: anything starting with ".calvinor-sync", anything ending in
        /// ".tmp", and files named "~$…" with an office document extension. The "~$" prefix is
        /// matched case-insensitively, but the extension match is case-sensitive.
        /// </summary>
        internal bool FilterByFileName(string syncPath)
        {
            if (syncPath.StartsWith(".calvinor-sync"))
            {
                return false;
            }

            if (syncPath.EndsWith(".tmp"))
            {
                return false;
            }

            string fileName = XPath.GetFileName(syncPath);

            if (fileName.ToLower().StartsWith("~$"))
            {
                string ext2 = XPath.GetExtension(syncPath);
                if (ext2 == ".docx" || ext2 == ".doc"
                 || ext2 == ".xls" || ext2 == ".xlsx"
                 || ext2 == ".ppt" || ext2 == ".pptx"
                 || ext2 == ".et" || ext2 == ".wps"
                 || ext2 == ".wpt" || ext2 == ".dps"
                 || ext2 == ".dpt")
                {
                    return false;
                }
            }

            return true;
        }
    }
}
