/*
 * Uploads a single part of a UfaUploadContext as a job. It hands itself to ufa.UploadPart as the
 * delegate that reads data and reports progress. On success it stores the returned commit id on
 * both the job and the saved part, which lets a later run skip that part.
 */
namespace Sync.Transport.UFA {
    using System;
    using static Nano.Xapi.Netdisk.Api.XUfa;
    using Nano.Xapi.Netdisk.Model;
    using Nano.Ext.Logs;
    using Sync;
    using Sync.Common;
    using Sync.Threadings;

    public class UfaUploadJob : Processer, IUploadPartDelegate {
        public string CommitId;
        public UfaUploadContext Ctx;
        public PartReadHandler ReadPart;
        public ProgressHandler Process;

        public int Index;
        public XResult Stat;

        public IUfaPartUploader Uploader {get;set;}

        public UfaUploadJob(IProcessBox box)
        : base(box) {
        }

        /// <summary>
        /// The FileNotFoundException handler has to come before the IOException handler, since it
        /// is a subclass of IOException. Other exceptions are logged and rethrown unchanged.
        /// </summary>
        public int OnReadPart(int index, int pos, int length, byte[] buffer, int offset) {
            try {
                return ReadPart(index, pos, length, buffer, offset);
            }
            catch (System.IO.FileNotFoundException e) {
                Log.e(e, "OnReadPart {0}:{1}", Ctx.Path, Index);
                throw new Nano.Ext.Error.XError("ERR_FILE_NOT_FOUND", e.Message, null);
            }
            catch (System.IO.IOException e) {
                Log.e(e, "OnReadPart {0}:{1}", Ctx.Path, Index);
                throw new Nano.Ext.Error.XError("LERR_IO_EXCEPTION", e.Message, null);
            }
            catch (Exception e) {
                Log.e(e, "OnReadPart {0}:{1}", Ctx.Path, Index);
                throw;
            }
        }

        public void OnProgress(int index, int pos) {
            if (Process != null) Process(index, pos);
        }

        protected override XResult OnExecute() {
            // Reads the part again from the context so that a CommitId saved by an earlier run is
            // seen.
            var uploadContext = Ctx;
            var index = Index;
            var part = uploadContext.GetPart(index);
            var addr = uploadContext.Nodes[0].Addr;
            var uploadId = uploadContext.UploadId;
            VerifyProcessStatus();

            // A part that already has a commit id is not uploaded again. Its stored id is reused
            // for the final commit.
            if (part.CommitId != null && part.CommitId.Length > 0) { // skip
                CommitId = part.CommitId;
                Log.ad("ufa.UploadPart", "{0} Skip {1}", uploadContext.Path, index);
                return XResult.OK;
            }

            VerifyProcessStatus();

            var resp = Nano.Xapi.Netdisk.CalviNor.ufa.UploadPart(
                addr, uploadId, index, part.Size,
                1048576, part.Sha1,
                this
            );

            if (resp.Succeeded) {
                // The commit id is saved through UpdatePart before OK is returned, so that an
                // interrupted upload can resume past this part.
                CommitId = part.CommitId = resp.CommitId;
                uploadContext.UpdatePart(part);
                return XResult.OK;
            }
            else {
                Log.e("[UploadPart] {0} => {1}:{2} Failed: {3}", index, addr, uploadId, resp.Stat);
                return new XResult(resp.Stat, resp.Message);
            }
        }

        protected override void OnExit(XResult ret) {
            // WaitForCompleted in UfaUploadProcesser reads this Stat after Wait.
            Stat = ret;
        }

        protected override void OnAbort() {
            if (Uploader != null) {
                Uploader.Abort();
                Uploader = null;
            }
        }
    }
}
