/*
 * Uploads a local file to UFA storage in 8388608-byte parts. Prepare hashes the file with
 * XUfa.MakeAllParts and compares the hashes with the parts stored on the context. If they match,
 * the stored upload is reused, and a new upload id and nodes are fetched when the last status was
 * the expired-upload-id code. If not, a new upload is requested. Upload then runs one UfaUploadJob
 * per part, waits for all of them, and checks that the file hasn't changed. Commit then sends the
 * jobs' commit ids in index order. The first failed job's status is kept in m_ret, and
 * VerifyContinuable then stops further reads and launches.
 */
namespace Sync.Transport.UFA {
    using System;
    using System.Collections.Generic;
    using System.IO;
    using Nano.Xapi.Netdisk.Api;
    using Nano.Xapi.Netdisk.Model;
    using Nano.Xapi.Netdisk.Protocal;
    using Nano.Ext.Logs;
    using Sync;
    using Sync.Threadings;
    using Sync.Common;

    public class UfaUploadProcesser : Processer, IUploadProcesser {
        public string Id { get { return Ctx.Id; } }
        public UfaUploadContext Ctx { get; }
        public XFsAgent Api { get; }
        public DoneUploadProc Proc { get; set; }

        public UfaUploadProcesser(IProcessBox box, IProcessBox jobBox, UfaUploadContext ctx, XFsAgent api)
        : base(box) {
            Ctx = ctx;
            Api = api;
            m_jobBox = jobBox;
        }

        protected override void OnEnter() {
            m_ret = XResult.OK;
        }

        protected override void OnAbort() {
            var jobs = Ctx.Jobs;
            if (jobs != null) {
                UfaUploadJob[] all;
                lock (jobs) {
                    all = jobs.ToArray();
                }
                foreach (var job in all) {
                    job.Abort();
                }
            }
        }

        protected override void OnExit(XResult ret) {
            // m_ret goes back to OK so that a failure left over from this run can't block the next
            // one.
            Ctx.Stat = ret;
            m_ret = XResult.OK;
            Proc(Ctx);
        }

        /// <summary>
        /// FileNotFoundException comes, for example, from FileInfo.Length in Upload when the local
        /// file is missing. Exceptions thrown through OpenFile reach here as XError instead.
        /// </summary>
        protected override XResult OnExecute() {
            try {
                return Upload(Ctx);
            }
            catch (FileNotFoundException e) {
                return new XResult("LERR_LFS_FILE_NOT_FOUND");
            }
            catch (DirectoryNotFoundException e) {
                return new XResult("LERR_LFS_INVALIED_DIRECTORY");
            }
        }

        private XResult Upload(UfaUploadContext ctx) {
            var uri = ctx.Uri;
            var path = ctx.LocalPath;
            var fi = new FileInfo(path);
            long ctime = XFileTime.ToTimeValue(fi, FileTimeType.Creation);
            long mtime = XFileTime.ToTimeValue(fi, FileTimeType.Write);
            long mtimestamp = XFileTime.ToTimestamp(fi, FileTimeType.Write);
            long size = fi.Length;

            // FILE_EXISTS counts as success with nothing uploaded, because the server already has
            // the content. An expired upload id leads to another Prepare call.
            for (; ; ) {
                var ret = Prepare(ctx,
                    uri, size, ctime, mtime);
                if (ret.Is("LERR_UPLOAD_UFA_FILE_EXISTS"))
                    return XResult.OK;
                else if (ret.Is("LERR_UPLOAD_UFA_UPLOADID_EXPIRED")) {
                    continue;
                } else {
                    G.Verify(ret);
                    break;
                }
            }

            ctx.Jobs = new List<UfaUploadJob>();
            var n = ctx.GetPartsCount();
            for (int i = 0; i < n; ++i) {
                var job = UploadPart(ctx, i);
                VerifyContinuable();
            }

            // Each job has to finish before the file check below. Commit then goes through
            // WaitForCompleted to collect the results.
            foreach (var job in ctx.Jobs) {
                job.Wait();
            }
            // The size and times were taken before hashing. Any change since then means the
            // uploaded parts may not match the file.
            G.Verify(CheckFileModify(ctx, size, ctime, mtime));

            var commit_ret = Commit(ctx);
            return commit_ret;
        }

        private XResult CheckFileModify(UfaUploadContext ctx, long size, long ctime, long mtime) {
            var fi = new FileInfo(ctx.LocalPath);
            long c2 = XFileTime.ToTimeValue(fi, FileTimeType.Creation, XTime.UtcNow);
            long m2 = XFileTime.ToTimeValue(fi, FileTimeType.Write, XTime.UtcNow);
            // All three values must match. For example, the same length with a newer write time
            // still returns LERR_UPLOAD_FILE_CHANGED.
            if (fi.Length == size && c2 == ctime && m2 == mtime) {
                return XResult.OK;
            }
            return new XResult("LERR_UPLOAD_FILE_CHANGED");
        }

        private XResult Prepare(UfaUploadContext ctx,
         XUri uri, long size, long ctime, long mtime) {
            // Must equal the stride in OnReadPart, because both compute offsets as index ×
            // partSize + pos. For example, index 3 and pos 0 give 25165824.
            var partSize = 8388608;
            VerifyContinuable();
            List<NdRequestUploadPartInfo> parts;
            // The reader callback captures this stream, so MakeAllParts has to finish hashing
            // before the using block disposes it.
            using (var stream = OpenFile(ctx.LocalPath)) {
                parts = XUfa.MakeAllParts(size, partSize, (int index, int pos, int length, byte[] buffer, int offset) => {
                    var p = (long)index * (long)partSize + pos;
                    stream.Seek(p, SeekOrigin.Begin);
                    VerifyContinuable();
                    return stream.Read(buffer, offset, length);
                });
            }
            VerifyContinuable();
            if (VerifyPartsPrepared(ctx, parts)) {
                if (ctx.Stat.Is("LERR_UPLOAD_UFA_UPLOADID_EXPIRED")) {
                    var ret = Api.RequestUploadByPath(
                        uri, true, true, size, ctime, mtime, parts);
                    // FILE_EXISTS is allowed past G.Verify here. UpdatePreparedContext then turns
                    // resp.Existed into that status for Upload.
                    if (ret.Stat != "LERR_UPLOAD_UFA_FILE_EXISTS") {
                        G.Verify(ret.Stat, ret.Message);
                    }
                    return UpdatePreparedContext(ctx, ret, parts);
                } else {
                    return XResult.OK;
                }
            } else {
                VerifyContinuable();
                var ret = Api.RequestUploadByPath(
                    uri, true, true, size, ctime, mtime, parts);
                if (ret.Stat != "LERR_UPLOAD_UFA_FILE_EXISTS") {
                    G.Verify(ret.Stat, ret.Message);
                }
                return MakeContextPrepared(ctx, ret, parts);
            }
        }

        /// <summary>
        /// Returns true only if the context has stored parts, the counts are equal, and every
        /// stored Sha1 matches the new hash byte for byte. With no stored parts it returns false,
        /// which leads to a new upload request.
        /// </summary>
        private bool VerifyPartsPrepared(UfaUploadContext ctx, List<NdRequestUploadPartInfo> parts) {
            var c = ctx.GetPartsCount();
            if (c == 0 || c != parts.Count) return false;
            for (int i = 0; i < c; ++i) {
                var part = ctx.GetPart(i);
                var reqPart = parts[i];
                G.Verify(part != null && reqPart != null, "ERROR_INTERNAL_ERROR");
                if (part.Sha1 == null) return false;
                if (part.Sha1.Length != reqPart.Sha1.Length) return false;
                if (!XBufferKit.ArrayEquals(part.Sha1, 0, reqPart.Sha1, 0, reqPart.Sha1.Length))
                    return false;
            }
            return true;
        }

        private XResult MakeContextPrepared(UfaUploadContext ctx,
            NdRequestUploadResponse resp, List<NdRequestUploadPartInfo> parts) {
            var ret = XResult.OK;
            // When the server already has the file, its item is recorded and the status is reset
            // before FILE_EXISTS is returned, so Upload finishes without any jobs.
            if (resp.Existed) {
                ctx.Item = resp.Item;
                ctx.Update();
                ctx.Stat = XResult.OK;
                return new XResult("LERR_UPLOAD_UFA_FILE_EXISTS");
            }
            // Earlier parts are dropped along with their commit ids and ranges, and the new hashes
            // are registered under the new upload id.
            ctx.ClearParts();
            var partContexts = new List<UfaUploadContext.Part>();
            for (int j = 0; j < parts.Count; ++j) {
                var part = parts[j];
                ctx.AddPart(j, part.Sha1, part.Size);
            }
            ctx.Item = null;
            ctx.Nodes = resp.Nodes;
            ctx.UploadId = resp.UploadId;
            ctx.Update();
            return XResult.OK;
        }

        private XResult UpdatePreparedContext(UfaUploadContext ctx,
            NdRequestUploadResponse resp, List<NdRequestUploadPartInfo> parts) {
            var ret = XResult.OK;
            if (resp.Existed) {
                ctx.Item = resp.Item;
                ctx.Update();
                return new XResult("LERR_UPLOAD_UFA_FILE_EXISTS");
            }
            // The stored parts, including any commit ids, are kept. Only the upload id and nodes
            // are replaced.
            ctx.Item = null;
            ctx.Nodes = resp.Nodes;
            ctx.UploadId = resp.UploadId;
            ctx.Update();
            return XResult.OK;
        }

        IProcessBox m_jobBox;

        private UfaUploadJob UploadPart(UfaUploadContext ctx, int index) {
            var job = new UfaUploadJob(m_jobBox);
            job.Ctx = ctx;
            job.Index = index;
            job.ReadPart = OnReadPart;
            job.Process = OnProgress;
            // Locks the list object itself, the same lock OnAbort takes while it copies the list.
            lock (ctx.Jobs) {
                ctx.Jobs.Add(job);
            }
            job.Enter();
            return job;

        }

        /// <summary>
        /// Opens a new read stream on each call, so concurrent jobs never share a stream position.
        /// The offset formula matches Prepare's.
        /// </summary>
        private int OnReadPart(int index, int pos, int length, byte[] buffer, int offset) {
            var partSize = 8388608;
            VerifyContinuable();
            using (var stream = OpenFile(Ctx.LocalPath)) {
                var p = (long)index * (long)partSize + pos;
                stream.Seek(p, SeekOrigin.Begin);
                return stream.Read(buffer, offset, length);
            }
        }

        private void OnProgress(int index, int pos) {
            // Records the reported position as the range [0, pos) from the start of the part.
            Ctx.AddPartRange(index, 0, pos);
        }

        private XResult Commit(UfaUploadContext ctx) {
            var uri = ctx.Uri;
            var ids = default(string[]);
            var ret = WaitForCompleted(ctx, out ids);
            if (!ret.Succeed())
                return ret;
            var fi = new FileInfo(ctx.LocalPath);
            var size = fi.Length;
            var ctime = XFileTime.ToTimeValue(fi, FileTimeType.Creation, XTime.UtcNow);
            var mtime = XFileTime.ToTimeValue(fi, FileTimeType.Write, XTime.UtcNow);
            // Size and times are read again at commit time and sent along with the upload id and
            // the commit ids ordered by part index.
            var resp = Api.CommitUploadByPath(uri, true, true, size, ctx.UploadId, ctime, mtime, ids);
            if (!resp.Succeeded)
                Log.d("Commit {0} Failed", ctx.Uri);
            G.Verify(resp.Stat, resp.Message);
            ctx.Item = resp.Item;
            ctx.Update();
            return XResult.OK;
        }

        private XResult WaitForCompleted(UfaUploadContext ctx, out string[] ids) {
            var aborted = false;
            var ret = XResult.OK;
            // Each slot is indexed by job.Index, so ids stays in part order whatever order the
            // jobs finish in.
            ids = new string[ctx.Jobs.Count];
            foreach (var job in ctx.Jobs) {
                job.Wait();
                if (job.Stat.Succeed()) {
                    ids[job.Index] = job.CommitId;
                    continue;
                }
                else if (!aborted) {
                    ret = job.Stat;
                    m_ret = ret;
                    AbortJobs(ctx);
                    aborted = true;
                }
            }
            return ret;
        }

        private void AbortJobs(UfaUploadContext ctx) {
            foreach (var job in ctx.Jobs) {
                job.Abort();
            }
        }

        XResult m_ret;

        /// <summary>
        /// m_ret is OK from OnEnter until a job fails, so this call rejects the upload once any
        /// part has failed, and also checks the processer's own status.
        /// </summary>
        private void VerifyContinuable() {
            G.Verify(m_ret.Stat, m_ret.Message);
            VerifyProcessStatus();
        }

        /// <summary>
        /// Opens the file read-only while sharing write and delete, so other programs can keep
        /// using it. CheckFileModify detects any change made in the meantime. An IOException is
        /// wrapped with the original exception kept as the inner exception.
        /// </summary>
        private FileStream OpenFile(string path) {
            try {
                return new FileStream(Ctx.LocalPath, FileMode.Open, FileAccess.Read, FileShare.Delete | FileShare.ReadWrite | FileShare.Read);
            }
            catch (IOException e) {
                throw new Nano.Ext.Error.XError("LERR_IO_EXCEPTION", e.Message, e);
            }
        }
    }
}
