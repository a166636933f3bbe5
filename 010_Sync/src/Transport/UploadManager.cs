/*
 * Upload counterpart of the download manager for one sync transfer. Items live in the transfer's
 * upload set and are turned into UfaUploadContext objects whose LocalPath is resolved from the
 * item path. Posting creates a processer through the shared TransportManager, with DoneUpload as
 * its completion callback and Start and Done messages posted around each attempt. Init must run
 * first, as every method reads Ctx or Set.
 */
using Nano.Ext;
using Sync.Common;
using Sync.Cores;
using Sync.Database;
using Sync.Models;
using Sync.Transport.UFA;
using System;

namespace Sync.Transport
{
    class UploadManager : IUploadManager
    {
        TransportManager Manager { get; }
        public SyncTransfer Ctx { get; internal set; }
        public IUploadSet Set { get; internal set; }

        public UploadManager(TransportManager mgr)
        {
            this.Manager = mgr;
        }

        public void Init(SyncTransfer ctx)
        {
            this.Ctx = ctx;
            this.Set = ctx.UploadSet;
        }

        public void Uninit()
        {
            
        }

        /// <summary>
        /// Stores a new entry keyed by an id generated from the path and returns its context with
        /// the full local path filled in.
        /// </summary>
        public UploadItem Create(OpInfo it)
        {
            string id = Ctx.Ctx.Generate(it.Path);
            var meta = Set.CreateItem(id, it.Path, it.Uri, it.LV);

            var ufa = UploadMetaDb.ToContext(meta, Set);
            ufa.LocalPath = Ctx.Ctx.GetFullPath(it.Path);
            return ufa;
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
            return Manager.RemoveUploadById(id) != null;
        }

        public void Abort(string id)
        {
            this.Manager.AbortUploadById(id);
        }
        public void Wait(string id)
        {
            var proc = Manager.GetUploadById(id);
            if (proc != null)
                proc.Wait();
        }

        /// <summary>
        /// The running processer is aborted and awaited only when the set actually held the item.
        /// </summary>
        public void RemoveById(string id)
        {
            var it = RemoveByIdX(id);
            if (it != null)
                Manager.RemoveUploadById(it.Id);
        }

        /// <summary>
        /// On failure the parsed error goes into Stat, a Done follows the Start already posted, and
        /// false is returned.
        /// </summary>
        public bool Post(UploadItem it)
        {
            try
            {
                Ctx.Ctx.PostMessage(new Message("ss.up.Start", it));
                var proc = this.Manager.CreateUpload(it);
                proc.Proc = this.DoneUpload;
                proc.Enter();
                return true;
            }
            catch (Exception e)
            {
                it.Stat = XResult.Parse(e);
                Ctx.Ctx.PostMessage(new Message("ss.up.Done", it));
            }
            return false;
        }

        /// <summary>
        /// Exceptions from posting Done are swallowed, so a failing listener does not propagate
        /// into the processer's completion.
        /// </summary>
        private void DoneUpload(UploadItem up)
        {
            try
            {
                Ctx.Ctx.PostMessage(new Message("ss.up.Done", up));
            }
            catch (Exception) { }
        }

        private UfaUploadContext RemoveByIdX(string id)
        {
            var it = Set.RemoveItemById(id);
            if (it == null)
                return null;

            var ufa = UploadMetaDb.ToContext(it, Set);
            ufa.LocalPath = Ctx.Ctx.GetFullPath(it.Path);
            return ufa;
        }

        private UfaUploadContext GetByIdX(string id)
        {
            var it = Set.GetItemById(id);
            if (it == null)
                return null;

            var ufa = UploadMetaDb.ToContext(it, Set);
            ufa.LocalPath = Ctx.Ctx.GetFullPath(it.Path);
            return ufa;
        }
    }
}
