/*
 * Owns one upload service, one download service and a shared XFsAgent, and routes every create,
 * remove, abort and lookup call by id to the matching service. Init builds the agent before the
 * services and must run before any other call. Uninit tears down uploads, then downloads, and
 * nulls both, so later calls reach null services. SyncM is stored for callers and not used here.
 */
using Nano.Xapi.Netdisk;
using Sync.Common;
using Sync.Database;
using Sync.Transport.UFA;
using Nano.Ext;
using System.Collections.Concurrent;
using Sync.Cores;

namespace Sync.Transport
{
    public class TransportManager
    {
        private DownloadService DlService;
        private UploadService UpService;
        private XFsAgent Api;

        public SyncManager SyncM { get; }
        public TransportManager(SyncManager sm)
        {
            this.SyncM = sm;
        }

        public void Init()
        {
            Api = new XFsAgent(CalviNor.Agent);

            this.UpService = new UploadService();
            this.UpService.Init();

            this.DlService = new DownloadService();
            this.DlService.Init();
        }

        public void Uninit()
        {
            if (UpService != null)
            {
                UpService.Uninit();
                UpService = null;
            }

            if (DlService != null)
            {
                DlService.Uninit();
                DlService = null;
            }
        }

        public IUploadProcesser CreateUpload(UploadItem it)
        {
            return UpService.CreateProcesser(it, Api);
        }

        /// <summary>
        /// Aborts and waits for the upload processer, returning it, or null when no upload with
        /// that id is tracked.
        /// </summary>
        public IUploadProcesser RemoveUploadById(string id)
        {
            return UpService.RemoveProcesserById(id);
        }

        public IUploadProcesser AbortUploadById(string id)
        {
            return UpService.AbortProcesserById(id);
        }

        public IUploadProcesser GetUploadById(string id)
        {
            return UpService.GetProcesserById(id);
        }

        public IDownloadProcesser CreateDownload(DownloadItem it)
        {
            return DlService.CreateProcesser(it, Api);
        }

        public IDownloadProcesser RemoveDownloadById(string id)
        {
            return DlService.RemoveProcesserById(id);
        }

        /// <summary>
        /// Only signals the abort and returns without waiting for the processer to stop.
        /// </summary>
        public IDownloadProcesser AbortDownloadById(string id)
        {
            return DlService.AbortProcesserById(id);
        }

        public IDownloadProcesser GetDownloadById(string id)
        {
            return DlService.GetProcesserById(id);
        }


    }

}
