/*
 * Downloads a remote UFA file into a local cache file, part by part. Download first calls Prepare,
 * which checks download rights, asks the server for the part list and sizes the cache file, or
 * reuses part state already stored on the context. It then starts one UfaDownloadJob per part in
 * the job box and waits for all of them in Complete. Jobs send their data back through
 * OnWritePart, which writes at the part's offset and records the written range. m_writeMetux
 * guards both the shared Jobs list and every file write.
 */
namespace Sync.Transport.UFA {
    using System;
    using System.Collections.Generic;
    using System.IO;
    using Nano.Xapi.Netdisk.Api;
    using Nano.Xapi.Netdisk.Model;
    using Nano.Xapi.Netdisk.Protocal;
    using Sync;
    using Sync.Threadings;
    using Sync.Common;

    internal class UfaDownloadProcesser : Processer, IDownloadProcesser {
        public string Id { get { return Ctx.Id; } }
        public UfaDownloadContext Ctx { get; }
        public DoneDownloadProc Proc { get; set; }
        public XFsAgent Api { get; }

        /// <summary>
        /// Box that each UfaDownloadJob is created in; the processer itself runs in the box given
        /// to the base class.
        /// </summary>
        IProcessBox m_jobBox;

        public UfaDownloadProcesser(IProcessBox box, IProcessBox jobBox, UfaDownloadContext ctx, XFsAgent api)
        : base(box) {
            Ctx = ctx;
            m_jobBox = jobBox;
            Api = api;
            m_writeMetux = new object();
        }

        /// <summary>
        /// Copies the job list while holding m_writeMetux, the same lock DownloadPart adds jobs
        /// under, then aborts the copies outside the lock. A null Ctx, or a null Jobs list before
        /// Download creates it, means there is nothing to abort.
        /// </summary>
        protected override void OnAbort() {
            var c = Ctx;
            if (c != null) {
                UfaDownloadJob[] jobs = null;
                lock (m_writeMetux) {
                    if (c.Jobs != null)
                        jobs = c.Jobs.ToArray();
                }
                if (jobs == null)
                    return;
                foreach (var job in jobs) {
                    job.Abort();
                }
            }
        }

        protected override void OnExit(XResult ret) {
            // The stored status is what Prepare later reads to detect the expired-download code
            // when this context is processed again.
            Ctx.Stat = ret;
            Proc(Ctx);
        }

        protected override XResult OnExecute() {
            var c = Ctx;
            Download(c);
            return XResult.OK;
        }

        /// <summary>
        /// Prepare runs first, then one job per part is started, and Complete waits for every job.
        /// A file-exists result ends the download without starting any jobs.
        /// </summary>
        private void Download(UfaDownloadContext ctx) {
            var uri = ctx.Uri;
            var path = ctx.CachePath;
            // An expired result from Prepare sends the loop back to request again with the same
            // arguments. G.Verify rejects any other failure, and success leaves the loop.
            for (; ; ) {
                var ret = Prepare(ctx, uri,
                    path, ctx.Stor, ctx.Size);
                if (ret.Is("LERR_DOWNLOAD_UFA_FILE_EXISTS"))
                    return;
                else if (ret.Is("LERR_DOWNLOAD_UFA_DOWNLOAD_EXPIRED"))
                    continue;
                G.Verify(ret);
                break;
            }
            // A new list on each run, so jobs left over from an earlier run are never waited on
            // again.
            ctx.Jobs = new List<UfaDownloadJob>();
            var n = ctx.GetPartsCount();
            for (int i = 0; i < n; ++i) {
                var job = DownloadPart(ctx, i);
                // Checks the processer's status after each job is launched, so no further parts
                // are started once this processer is stopped.
                VerifyProcessStatus();
            }
            Complete(ctx);
        }

        /// <summary>
        /// Has three outcomes. Already prepared for this stor with an expired last status: rights
        /// are checked again and the part info is refreshed. Already prepared otherwise: only the
        /// local file is checked. Not prepared: rights are checked and parts are built from a new
        /// download request.
        /// </summary>
        private XResult Prepare(UfaDownloadContext ctx,
         XUri uri, string path, string stor, long size) {
            // ctx.Prepared holds the stor key that MakeContextPrepared recorded, so a changed stor
            // is treated as a fresh download.
            if (ctx.Prepared == stor) {
                if (ctx.Stat.Is("LERR_DOWNLOAD_UFA_DOWNLOAD_EXPIRED")) {
                    var info = Api.InfoByPath(uri);
                    if (!ACLRight.CheckRight(info.Item.Rights, Right.DOWNLOAD)) {
                        return new XResult("ERR_ACL_ACCESS_DENIED", "该文件没有下载权限");
                    }
                    var resp = Api.RequestDownloadByStor(stor, 0, size);
                    G.Verify(resp.Stat, resp.Message);
                    VerifyProcessStatus();
                    return UpdatePreparedContext(ctx,
                        resp, stor, path, size);
                } else {
                    // A missing cache file, or one whose length differs from the expected size,
                    // means the recorded ranges can't be trusted, so they are reset.
                    var fi = new FileInfo(path);
                    if (!fi.Exists || fi.Length != size) {
                        return CleanPreparedContext(ctx, stor, path, size);
                    }
                    return XResult.OK;
                }
            } else {
                var info = Api.InfoByPath(uri);
                if (!ACLRight.CheckRight(info.Item.Rights, Right.DOWNLOAD)) {
                    return new XResult("ERR_ACL_ACCESS_DENIED", "该文件没有下载权限");
                }
                var resp = Api.RequestDownloadByStor(stor, 0, size);
                // Only on this path is the expired status handed back to Download to retry; on the
                // refresh path G.Verify handles it instead.
                if (resp.Stat == "LERR_DOWNLOAD_UFA_DOWNLOAD_EXPIRED")
                    return new XResult(resp.Stat, resp.Message);
                G.Verify(resp.Stat, resp.Message);
                VerifyProcessStatus();
                return MakeContextPrepared(ctx,
                    resp, stor, path, size);
            }
        }

        private XResult CheckDownloadRight(UfaDownloadContext ctx, bool forceUpdate) {
            var ret = XResult.OK;

            return ret;
        }

        /// <summary>
        /// Keeps the part list but empties every part's Ranges, so each part counts as having no
        /// data yet. The cache file is created if needed and set to exactly size bytes.
        /// </summary>
        private XResult CleanPreparedContext(UfaDownloadContext ctx,
            string stor, string path, long size) {
            var ret = XResult.OK;
            var d = XPath.GetDirectory(path);
            d = XPath.EnableDirectory(d);

            // OpenOrCreate together with SetLength creates the file when it is missing and
            // truncates or extends it to size, so every part offset lies inside it.
            using (var fs = new FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)) {
                fs.SetLength((long)size);
            }

            var c = ctx.GetPartsCount();
            for (int j = 0; j < c; ++j) {
                var part = ctx.GetPart(j);

                part.Ranges = new XRange();
                ctx.UpdatePart(part);
            }

            return XResult.OK;
        }

        /// <summary>
        /// Replaces the stored parts with the server's list, in response order, after sizing the
        /// cache file.
        /// </summary>
        private XResult MakeContextPrepared(UfaDownloadContext ctx,
            NdRequestDownloadResponse resp, string stor, string path, long size) {
            var ret = XResult.OK;

            var parts = resp.Parts;
            var directory = XPath.GetDirectory(path);
            directory = XPath.EnableDirectory(directory);

            using (var fs = new FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)) {
                fs.SetLength((long)size);
            }
            ctx.ClearParts();
            var partContexts = new List<UfaDownloadContext.Part>();
            for (int j = 0; j < parts.Count; ++j) {
                var part = parts[j];
                ctx.AddPart(j, part.Crc, part.Id, part.Size, part.Nodes);
            }
            // Recording stor here is what lets the next Prepare call take the already-prepared
            // branch.
            ctx.Prepared = stor;
            ctx.Update();
            return XResult.OK;
        }

        /// <summary>
        /// Refreshes each stored part's Id, Nodes, Size and Crc from a new response and keeps its
        /// downloaded ranges. The only exception is when the file had to be resized, which would
        /// make those ranges invalid.
        /// </summary>
        private XResult UpdatePreparedContext(UfaDownloadContext ctx,
            NdRequestDownloadResponse resp, string stor, string path, long size) {
            var ret = XResult.OK;

            var recreated = false;
            var directory = XPath.GetDirectory(path);
            directory = XPath.EnableDirectory(directory);

            using (var fs = new FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)) {
                // The ranges are cleared only when the length was wrong. An intact file keeps its
                // progress across a refresh.
                if (fs.Length != size) {
                    recreated = true;
                    fs.SetLength((long)size);
                }
            }

            var c = ctx.GetPartsCount();
            // Parts are matched by index, so the refreshed response must have exactly as many
            // parts as the stored context.
            G.Verify(c == resp.Parts.Count, "ERROR_INTERNAL_ERROR");
            for (int j = 0; j < c; ++j) {
                var part = ctx.GetPart(j);
                var respPart = resp.Parts[j];
                if (recreated)
                    part.Ranges = new XRange();
                part.Id = respPart.Id;
                part.Nodes = respPart.Nodes;
                part.Size = respPart.Size;
                part.Crc = respPart.Crc;
                ctx.UpdatePart(part);
            }

            return XResult.OK;
        }

        /// <summary>
        /// The job is added to ctx.Jobs under the lock before Enter is called. This lets OnAbort
        /// and Complete see every job that was started.
        /// </summary>
        private UfaDownloadJob DownloadPart(UfaDownloadContext ctx, int index) {
            var job = new UfaDownloadJob(m_jobBox);
            job.Ctx = ctx;
            job.Index = index;
            job.WritePart = OnWritePart;
            lock (m_writeMetux) {
                ctx.Jobs.Add(job);
            }
            job.Enter();
            return job;
        }

        /// <summary>
        /// Serialises all jobs' writes under m_writeMetux. It opens the file again on each call,
        /// writes length bytes at the part's offset, and records [pos, pos+length) on that part.
        /// </summary>
        private int OnWritePart(int index, int pos, int length, byte[] buffer, int offset) {
            lock (m_writeMetux) {
                var size = 0x800000;
                using (var stream = OpenFile(Ctx.CachePath)) {
                    VerifyProcessStatus();
                    // The part stride is 0x800000 = 8388608 bytes. For example, index 2 and pos
                    // 100 give 2 × 8388608 + 100 = 16777316.
                    var p = (long)index * (long)size + pos;
                    stream.Seek(p, SeekOrigin.Begin);
                    stream.Write(buffer, offset, length);
                    // The range is recorded only after the write, so a failed write leaves that
                    // span marked as not downloaded.
                    Ctx.AddPartRange(index, pos, length);
                    return length;
                }
            }
        }

        /// <summary>
        /// Lock shared by OnAbort, DownloadPart and OnWritePart.
        /// </summary>
        object m_writeMetux;
        /// <summary>
        /// Waits for the jobs in list order and applies G.Verify to each job's Stat once it has
        /// finished.
        /// </summary>
        private void Complete(UfaDownloadContext ctx) {
            var uri = ctx.Uri;
            var ids = new string[ctx.Jobs.Count];
            foreach (var job in ctx.Jobs) {
                job.Wait();
                G.Verify(job.Stat);
            }
        }

        /// <summary>
        /// Opens the existing cache file for writing, sharing read, write and delete so that other
        /// handles can stay open. An IOException is rethrown as an XError with LERR_IO_EXCEPTION.
        /// </summary>
        private Stream OpenFile(string path) {
            try {
                return new FileStream(Ctx.CachePath, FileMode.Open, FileAccess.Write, FileShare.Delete | FileShare.ReadWrite | FileShare.Read);
            }
            catch (IOException e) {
                throw new Nano.Ext.Error.XError("LERR_IO_EXCEPTION", e.Message, null);
            }
        }
    }
}
