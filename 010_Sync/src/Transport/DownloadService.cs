/*
 * Runs download processers in this ProcesserBox, started with 6 slots, and gives each processer a
 * second 6-slot box for its part jobs. Processers are indexed by Id in a concurrent dictionary
 * that OnPut and OnRemove keep in step with the box. Lookups, aborts and removals by id therefore
 * see only processers the box currently holds. Init must come before use, and Uninit stops the
 * outer box before the job box.
 */
using Nano.Xapi.Netdisk;
using Sync.Common;
using Sync.Database;
using Sync.Threadings;
using Sync.Transport.UFA;
using System.Collections.Concurrent;
using System.Collections.Generic;
using Nano.Ext;

namespace Sync.Transport
{
    class DownloadService : ProcesserBox
    {
        private ConcurrentDictionary<string, IDownloadProcesser> Processers;
        private ProcesserBox m_jobBox;

        public void Init()
        {
            this.Start(6);
            this.Processers = new ConcurrentDictionary<string, IDownloadProcesser>();

            this.m_jobBox = new ProcesserBox();
            this.m_jobBox.Start(6);
        }

        public void Uninit()
        {
            this.Stop();

            if (m_jobBox != null)
            {
                m_jobBox.Stop();
                this.m_jobBox = null;
            }
        }

        public IDownloadManager CreateManager(TransportManager tm, Cores.SyncTransfer ctrl)
        {
            var mgr = new DownloadManager(tm);
            mgr.Init(ctrl);
            return mgr;
        }

        /// <summary>
        /// Casts the item to UfaDownloadContext, so any other DownloadItem subtype gives the
        /// processer a null context.
        /// </summary>
        public IDownloadProcesser CreateProcesser(DownloadItem it, XFsAgent api)
        {
            var ufa = it as UfaDownloadContext;
            var proc = new UfaDownloadProcesser(this, m_jobBox, ufa, api);
            return proc;
        }

        /// <summary>
        /// Aborts, then blocks until the processer finishes; returns null when the id is not
        /// tracked.
        /// </summary>
        public IDownloadProcesser RemoveProcesserById(string id)
        {
            IDownloadProcesser proc;
            if (Processers.TryGetValue(id, out proc))
            {
                proc.Abort();
                proc.Wait();
                return proc;
            }

            return null;
        }

        public IDownloadProcesser AbortProcesserById(string id)
        {
            IDownloadProcesser proc;
            if (Processers.TryGetValue(id, out proc))
            {
                proc.Abort();
                return proc;
            }

            return null;
        }

        public IDownloadProcesser GetProcesserById(string id)
        {
            IDownloadProcesser proc;
            if (Processers.TryGetValue(id, out proc))
            {
                return proc;
            }

            return null;
        }

        /// <summary>
        /// Keyed by the processer's Id; a second processer with an id already present is not added.
        /// </summary>
        protected override void OnPut(IProcesser proc)
        {
            var p = proc as IDownloadProcesser;
            Processers.TryAdd(p.Id, p);
        }

        protected override bool OnRemove(IProcesser proc)
        {
            var p = proc as IDownloadProcesser;
            return Processers.TryRemove(p.Id, out p);
        }
    }
}
