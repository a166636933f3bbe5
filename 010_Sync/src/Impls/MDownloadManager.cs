/*
 * Adapts the transport queue to the download interface. Items are stored in the controller's
 * download set and turned into UfaDownloadContext objects, and posting queues an
 * MDownloadProcesser in MTransportManager. Init must run before any other call because it sets
 * Ctrl and Set; MTransportManager.CreateDownloadManager does this. A posted download runs only
 * when MTransportManager.Execute is called, and its Done message is sent from the processor's
 * callback.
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
    internal class MDownloadManager : IDownloadManager
    {
        MTransportManager Manager { get; }
        SyncControler Ctrl { get; set; }

        public IDownloadSet Set { get; protected set; }

        public MDownloadManager(MTransportManager mgr)
        {
            Manager = mgr;
        }

        public void Init(SyncControler ctrl)
        {
            Ctrl = ctrl;
            Set = ctrl.Store.Downloads;
        }

        public void Uninit()
        {
        }

        public DownloadItem Create(OpInfo it)
        {
            // The id is produced from the sync path by Ctrl.Ctx.Generate. It keys the stored item
            // and, after Post, the queued processor as well.
            var id = Ctrl.Ctx.Generate(it.Path);
            var idi = Set.CreateItem(id, it.Path, it.Uri, it.RV, it.LV, it.Stor, it.Size);
            var ctx = DownloadMetaDb.ToContext(idi, Set);
            if (ctx != null)
                ctx.CachePath = Ctrl.Chm.MakeCachePath(ctx.Id);
            return ctx;
        }

        public DownloadItem GetById(string id)
        {
            return GetByIdX(id);
        }

        public void RemoveById(string id)
        {
            // Removes the stored item first, then any queued processor with the same id.
            var it = RemoveByIdX(id);
            if (it != null)
                Manager.RemoveDownloadById(it.Id);
        }

        public bool IsPosted(string id)
        {
            // True only while the processor is queued. MTransportManager.Execute dequeues each
            // processor before running it, so this returns false afterwards.
            return Manager.GetDownloadById(id) != null;
        }

        public bool Post(DownloadItem it)
        {
            try
            {
                // Start is sent before the processor is built. If a later step throws, the catch
                // block still pairs it with a Done message that carries the parsed error.
                Ctrl.Ctx.SendMessage(new Message("ss.down.Start", it));
                var dl = Manager.CreateDownload(it, Ctrl);
                // MDownloadProcesser calls Proc when it has run.
                dl.Proc = new DoneDownloadProc(DoneDownload);
                // The result of PostDownload is not used, so this returns true even when the id
                // was already queued and the earlier processor is kept.
                Manager.PostDownload(dl);
                return true;
            }
            catch (Exception e)
            {
                it.Stat = XResult.Parse(e);
                Ctrl.Ctx.SendMessage(new Message("ss.down.Done", it));
                return false;
            }
        }

        public bool Stop(string id)
        {
            // Takes the processor off the queue without touching the stored item. Once Execute has
            // dequeued the processor, this returns false.
            var dl = Manager.RemoveDownloadById(id);
            return dl != null;
        }

        public void Abort(string id)
        {
            Manager.AbortDownloadById(id);
        }

        public void Wait(string id)
        {
            var dl = Manager.GetDownloadById(id);
            if (dl != null) dl.Wait();
        }

        private void DoneDownload(DownloadItem dl)
        {
            Ctrl.Ctx.SendMessage(new Message("ss.down.Done", dl));
        }

        private UfaDownloadContext RemoveByIdX(string id)
        {
            var it0 = Set.RemoveItemById(id);
            return it0 == null ? null : DownloadMetaDb.ToContext(it0, Set);
        }

        private UfaDownloadContext GetByIdX(string id)
        {
            var it0 = Set.GetItemById(id);
            return it0 == null ? null : DownloadMetaDb.ToContext(it0, Set);
        }

        /// <summary>
        /// Performs the same conversion and cache path setup as Create(OpInfo), but starts from an
        /// item already in the store.
        /// </summary>
        private UfaDownloadContext Create(Sync.Database.DownloadMeta.Item it)
        {
            var ctx = DownloadMetaDb.ToContext(it, Set);
            if (ctx != null)
                ctx.CachePath = Ctrl.Chm.MakeCachePath(ctx.Id);
            return ctx;
        }
    }
}
