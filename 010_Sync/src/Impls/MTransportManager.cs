/*
 * Holds pending download and upload processors in two concurrent queues keyed by item id; the
 * managers it creates share these queues. Managers post processors here and can look them up, stop
 * or abort them by id. Execute later dequeues and runs whatever is pending. Instance is a single
 * shared object built by the static constructor, but the public constructor also allows separate
 * instances, each with its own queues.
 */
using Nano.Xapi;
using Sync.Common;
using Sync.Controls;
using Sync.Database;
using Sync.Transport;
using Sync.Transport.UFA;
using System.Collections.Generic;
using System.Collections.Concurrent;

namespace Sync.Impls
{
    internal class MTransportManager
    {
        public static MTransportManager Instance { get; }

        static MTransportManager()
        {
            Instance = new MTransportManager();
        }

        public MTransportManager()
        {
            DlProcs = new ConcurrentDictionary<string, MDownloadProcesser>();
            UpProcs = new ConcurrentDictionary<string, MUploadProcesser>();
        }

        public void Init()
        {
            // Init and Uninit both drop any queued processors without running them.
            DlProcs.Clear();
            UpProcs.Clear();
        }

        public void Uninit()
        {
            DlProcs.Clear();
            UpProcs.Clear();
        }

        #region Blockers

        /// <summary>
        /// Runs downloads before uploads. Processors are dequeued as they run, so a second call
        /// runs only work posted since the previous one.
        /// </summary>
        public void Execute()
        {
            // Enumerating a ConcurrentDictionary while removing from it does not throw. Running
            // only what TryRemove returns means a processor taken out concurrently by Stop or
            // Abort is not run.
            foreach (var kv in DlProcs)
            {
                MDownloadProcesser dl;
                if (DlProcs.TryRemove(kv.Key, out dl))
                    dl.Execute();
            }
            foreach (var kv in UpProcs)
            {
                MUploadProcesser up;
                if (UpProcs.TryRemove(kv.Key, out up))
                    up.Execute();
            }
        }

        #endregion

        #region Downloads

        private ConcurrentDictionary<string, MDownloadProcesser> DlProcs;

        /// <summary>
        /// Returns a manager already bound to ctrl, so the caller needs no further Init call.
        /// </summary>
        public IDownloadManager CreateDownloadManager(SyncControler ctrl)
        {
            var mgr = new MDownloadManager(this);
            mgr.Init(ctrl);
            return mgr;
        }

        public MDownloadProcesser CreateDownload(DownloadItem it, SyncControler ctrl)
        {
            return new MDownloadProcesser(it as UfaDownloadContext, ctrl);
        }

        public bool PostDownload(MDownloadProcesser up)
        {
            // TryAdd rejects a second processor with the same id and returns false, leaving the
            // first one queued.
            return DlProcs.TryAdd(up.Id, up);
        }

        public MDownloadProcesser RemoveDownloadById(string id)
        {
            MDownloadProcesser dl;
            if (DlProcs.TryRemove(id, out dl))
                return dl;
            else return null;
        }

        /// <summary>
        /// Behaves the same as RemoveDownloadById: the processor is just taken off the queue.
        /// </summary>
        public MDownloadProcesser AbortDownloadById(string id)
        {
            MDownloadProcesser dl;
            if (DlProcs.TryRemove(id, out dl))
                return dl;
            else return null;
        }

        public MDownloadProcesser GetDownloadById(string id)
        {
            MDownloadProcesser dl;
            // Returns null once Execute has dequeued the processor, including while that processor
            // is running.
            if (DlProcs.TryGetValue(id, out dl))
                return dl;
            else return null;
        }

        #endregion

        #region Uploads

        private ConcurrentDictionary<string, MUploadProcesser> UpProcs;

        public IUploadManager CreateUploadManager(SyncControler ctrl)
        {
            var mgr = new MUploadManager(this);
            mgr.Init(ctrl);
            return mgr;
        }

        public MUploadProcesser CreateUpload(UploadItem it, SyncControler ctrl)
        {
            return new MUploadProcesser(it as UfaUploadContext, ctrl);
        }

        public bool PostUpload(MUploadProcesser up)
        {
            // As with downloads, a duplicate id is rejected and false is returned.
            return UpProcs.TryAdd(up.Id, up);
        }

        public MUploadProcesser RemoveUploadById(string id)
        {
            MUploadProcesser dl;
            if (UpProcs.TryRemove(id, out dl))
                return dl;
            else return null;
        }

        /// <summary>
        /// Behaves the same as RemoveUploadById.
        /// </summary>
        public MUploadProcesser AbortUploadById(string id)
        {
            MUploadProcesser up;
            if (UpProcs.TryRemove(id, out up))
                return up;
            else return null;
        }

        public MUploadProcesser GetUploadById(string id)
        {
            MUploadProcesser up;
            if (UpProcs.TryGetValue(id, out up))
                return up;
            else return null;
        }

        #endregion
    }
}
