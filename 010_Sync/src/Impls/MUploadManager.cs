/*
 * Adapts the transport queue to the upload interface. Items are stored in the controller's upload
 * set, turned into UfaUploadContext objects with their local path filled in, and posted as
 * MUploadProcesser objects to MTransportManager. Init sets Ctrl and Set and must come first;
 * MTransportManager.CreateUploadManager calls it. Unlike downloads, no Start message is sent, and
 * completion is reported through a posted message.
 */
using Sync.Common;
using Sync.Controls;
using Sync.Database;
using Sync.Models;
using Sync.Transport;
using Sync.Transport.UFA;
using System;

namespace Sync.Impls
{
    internal class MUploadManager : IUploadManager
    {
        MTransportManager Manager { get; }

        SyncControler Ctrl { get; set; }
        IUploadSet Set { get; set; }

        public MUploadManager(MTransportManager mgr)
        {
            Manager = mgr;
        }

        public void Init(SyncControler ctrl)
        {
            Ctrl = ctrl;
            Set = ctrl.Store.Uploads;
        }

        public void Uninit()
        {
        }

        public UploadItem Create(OpInfo it)
        {
            var id = Ctrl.Ctx.Generate(it.Path);
            // Stores only id, path, uri and local version. LocalPath is recomputed from the sync
            // path each time a context is built, here and in the lookup helpers.
            var iup = Set.CreateItem(id, it.Path, it.Uri, it.LV);
            var ctx = UploadMetaDb.ToContext(iup, Set);
            ctx.LocalPath = Ctrl.GetFullPath(it.Path);
            return ctx;
        }

        public UploadItem GetById(string id)
        {
            return GetByIdX(id);
        }

        public bool IsPosted(string id)
        {
            return Manager.GetUploadById(id) != null;
        }

        public bool Stop(string id)
        {
            // Takes the processor off the queue only; the stored item stays in the set.
            var it = Manager.RemoveUploadById(id);
            return it != null;
        }

        public void Abort(string id)
        {
            Manager.AbortUploadById(id);
        }

        public void Wait(string id)
        {
            var up = Manager.GetUploadById(id);
            if (up != null) up.Wait();
        }

        public void RemoveById(string id)
        {
            // Removes the stored item first. The queue is cleared only if an item was found.
            var it = RemoveByIdX(id);
            if (it != null)
                Manager.RemoveUploadById(it.Id);
        }

        public bool Post(UploadItem it)
        {
            try
            {
                var up = Manager.CreateUpload(it, Ctrl);
                up.Proc = new DoneUploadProc(DoneUpload);
                // The result of PostUpload is not used, so a duplicate id still makes Post return
                // true.
                Manager.PostUpload(up);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private void DoneUpload(UploadItem up)
        {
            // Posts the Done message, unlike downloads, which send theirs. MUploadProcesser calls
            // Proc when it has run.
            Ctrl.Ctx.PostMessage(new Message("ss.up.Done", up));
        }

        private UfaUploadContext RemoveByIdX(string id)
        {
            var it0 = Set.RemoveItemById(id);
            if (it0 == null) return null;
            var ctx = UploadMetaDb.ToContext(it0, Set);
            ctx.LocalPath = Ctrl.GetFullPath(it0.Path);
            return ctx;
        }

        private UfaUploadContext GetByIdX(string id)
        {
            var it0 = Set.GetItemById(id);
            if (it0 == null) return null;
            // Performs the same conversion as Create, including LocalPath, but for an item already
            // in the set.
            var ctx = UploadMetaDb.ToContext(it0, Set);
            ctx.LocalPath = Ctrl.GetFullPath(it0.Path);
            return ctx;
        }
    }
}
