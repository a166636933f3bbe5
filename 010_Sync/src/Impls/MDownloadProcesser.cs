using Sync.Common;
using Sync.Engines;
using Sync.Models;
using Sync.Controls;
using Sync.Transport;
using Sync.Transport.UFA;
using System;

namespace Sync.Impls
{
    internal class MDownloadProcesser
    {
        public string Id
        {
            get { return Ctx.Id; }
        }

        public UfaDownloadContext Ctx { get; }

        public SyncControler Ctrl { get; }

        public DoneDownloadProc Proc { get; set; }

        public MDownloadProcesser(UfaDownloadContext ctx, SyncControler ctrl)
        {
            Ctx = ctx;
            Ctrl = ctrl;
        }

        /// <summary>
        /// Looks up the item's own Uri and only fills a cache entry; no content is copied. Proc
        /// then reports the download done.
        /// </summary>
        public void Execute()
        {
            var ctx = Ctrl.Ctx;
            var rfs = ctx.Engine.Rfs;
            var cm = Ctrl.Chm as MCacheManager;
            var rfi = rfs.GetInfo(Ctx.Uri);
            G.Verify(rfi != null, "LERR_RFS_FILE_NOT_FOUND");
            // Throws if this id was already cached, so Execute runs once per download id.
            var ci = cm.Create(Ctx.Id, rfi.Name, rfi.Size, 0);
            ci.MTime = rfi.MTime;
            ci.ATime = rfi.ATime;
            ci.CTime = rfi.CTime;
            Proc(Ctx);
        }

        public void Wait()
        {
        }
    }
}
