/*
 * Connects one sync transfer to the shared TransportManager for downloads. Items are created and
 * looked up in the transfer's download set, then turned into UfaDownloadContext objects with a
 * cache path. Posting hands them to processers tracked by the manager's download service. Init
 * must run before any other call, because every method reads Ctx or Set.
 */
using Nano.Ext;
using Sync.Cores;
using Sync.Database;
using Sync.Models;
using Sync.Transport.UFA;
using System;
using Sync.Common;

namespace Sync.Transport
{
    class DownloadManager : IDownloadManager
    {
        TransportManager Manager { get; }
        SyncTransfer Ctx { get; set; }
        public IDownloadSet Set { get; protected set; }

        public DownloadManager(TransportManager mgr)
        {
            this.Manager = mgr;
        }

        public void Init(SyncTransfer ctx)
        {
            this.Ctx = ctx;
            this.Set = Ctx.DownloadSet;
        }

        public void Uninit()
        {

        }

        /// <summary>
        /// Generates an id from the path, stores a new entry in the set, then wraps it in a
        /// context, which is null only if the set returns null.
        /// </summary>
        public DownloadItem Create(OpInfo it)
        {
            string id = Ctx.Ctx.Generate(it.Path);
            var dbit = Set.CreateItem(id, it.Path, it.Uri, it.RV, it.LV, it.Stor, it.Size);
            return Create(dbit);
        }

        public DownloadItem GetById(string id)
        {
            return GetByIdX(id);
        }

        /// <summary>
        /// Deletes the stored entry first, then aborts any running processer with the same id and
        /// waits for it to finish.
        /// </summary>
        public void RemoveById(string id)
        {
            RemoveByIdX(id);
            this.Manager.RemoveDownloadById(id);
        }

        public bool IsPosted(string id)
        {
            return Manager.GetDownloadById(id) != null;
        }

        /// <summary>
        /// Start is posted before the processer exists, so if creating or entering it throws, a
        /// matching Done carrying the parsed error is posted and false is returned.
        /// </summary>
        public bool Post(DownloadItem it)
        {
            try
            {
                Ctx.Ctx.PostMessage(new Message("ss.down.Start", it));

                var proc = this.Manager.CreateDownload(it);
                proc.Proc = this.DoneDownload;
                proc.Enter();
                return true;
            }
            catch (Exception e)
            {
                it.Stat = XResult.Parse(e);
                Ctx.Ctx.PostMessage(new Message("ss.down.Done", it));
            }
            return false;
        }

        public bool Stop(string id)
        {
            var proc = this.Manager.RemoveDownloadById(id);
            return proc != null;
        }

        public void Abort(string id)
        {
            this.Manager.AbortDownloadById(id);
        }

        /// <summary>
        /// Blocks until the running processer for the id finishes, and does nothing when none is
        /// tracked.
        /// </summary>
        public void Wait(string id)
        {
            var proc = this.Manager.GetDownloadById(id);
            if (proc != null)
                proc.Wait();
        }

        private void DoneDownload(DownloadItem dl)
        {
            Ctx.Ctx.PostMessage(new Message("ss.down.Done", dl));
        }

        private bool RemoveByIdX(string id)
        {
            return Set.RemoveItemById(id) == null;
        }

        private UfaDownloadContext GetByIdX(string id)
        {
            var it = Set.GetItemById(id);
            return Create(it);
        }

        private UfaDownloadContext Create(DownloadMeta.Item it)
        {
            if (it == null)
                return null;

            var ufa = DownloadMetaDb.ToContext(it, Set);
            ufa.CachePath = Ctx.Ctx.MakeCachePath(it.Id);
            return ufa;
        }
    }
}
