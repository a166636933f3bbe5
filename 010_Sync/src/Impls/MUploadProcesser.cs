/*
 * Completes an upload in one step against the in-memory file systems. It copies the local node's
 * attributes into a new remote node, fills the context's item and status from that node, and then
 * calls Proc.
 */
using Sync.Engines;
using Sync.Common;
using Sync.Controls;
using Sync.Models;
using Sync.Transport;
using Sync.Transport.UFA;

namespace Sync.Impls
{
    internal class MUploadProcesser
    {
        public string Id
        {
            get { return Ctx.Id; }
        }

        public UfaUploadContext Ctx { get; }

        public SyncControler Ctrl { get; }

        public DoneUploadProc Proc { get; set; }

        public MUploadProcesser(UfaUploadContext ctx, SyncControler ctrl)
        {
            Ctx = ctx;
            Ctrl = ctrl;
        }

        /// <summary>
        /// Copies the local file into the remote tree at once, then Proc reports the upload done.
        /// Fails if the local path is not present in MLfs.
        /// </summary>
        public void Execute()
        {
            var rfs = Ctrl.Ctx.Engine.Rfs as MRfs;
            var lfs = Ctrl.Ctx.Engine.Lfs as MLfs;
            var fiSrc = lfs.FindByPathX(Ctx.Path);
            // Rights is -1, MTime comes from the context rather than the local node, and the seed
            // is narrowed to a byte.
            var fiDst = rfs.Create(Ctx.Uri, fiSrc.Attr, -1, fiSrc.Size, (byte)fiSrc.Seed, fiSrc.ATime, Ctx.MTime, fiSrc.CTime);
            // The item mirrors the new remote node. SMTime and RSMTime are both set to the node's
            // RSMTime, and ParentId is 0 for a node with no parent.
            Ctx.Item = new Nano.Xapi.Netdisk.Model.NdFsListResponse.Item
            {
                ATime = fiDst.ATime,
                CTime = fiDst.CTime,
                MTime = fiDst.MTime,
                RSMTime = fiDst.RSMTime,
                Attr = fiDst.Attr,
                Fid = fiDst.Fid,
                Name = fiDst.Name,
                ParentId = fiDst.Parent == null ? 0 : fiDst.Parent.Fid,
                Stor = fiDst.Stor,
                Path = Ctx.Path,
                Size = fiDst.Size,
                SMTime = fiDst.RSMTime,
            };
            // Stat is set to OK before Proc runs, so the Done handler sees a finished upload.
            Ctx.Stat = XResult.OK;
            Proc(Ctx);
        }

        public void Wait()
        {
        }
    }
}
