/*
 * Runs upload processers in this 6-slot ProcesserBox and gives each processer a separate 6-slot
 * box for its jobs. Processers are indexed by Id in a concurrent dictionary kept in step by OnPut
 * and OnRemove, so lookups by id see only processers the box holds. Init must come before use, and
 * Uninit stops the outer box, then the job box.
 */
using Nano.Xapi.Netdisk;
using Sync.Common;
using Sync.Threadings;
using Sync.Transport.UFA;
using System.Collections.Concurrent;
using System.Collections.Generic;
using Nano.Ext;

namespace Sync.Transport
{
    class UploadService : ProcesserBox
    {
        private ConcurrentDictionary<string, IUploadProcesser> Processers;
        private ProcesserBox m_jobBox;

        public void Init()
        {
            this.Start(6);
            this.Processers = new ConcurrentDictionary<string, IUploadProcesser>();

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

        public IUploadManager CreateManager(TransportManager tm, Cores.SyncTransfer ctrl)
        {
            var mgr = new UploadManager(tm);
            mgr.Init(ctrl);
            return mgr;
        }

        /// <summary>
        /// A non-Ufa item casts to null, and that null context is given to the processer.
        /// </summary>
        public IUploadProcesser CreateProcesser(UploadItem it, XFsAgent api)
        {
            var ufa = it as UfaUploadContext;
            var proc = new UfaUploadProcesser(this, m_jobBox, ufa, api);
            return proc;
        }

        /// <summary>
        /// Aborts, then blocks until the processer finishes; null means no processer with that id
        /// is tracked.
        /// </summary>
        public IUploadProcesser RemoveProcesserById(string id)
        {
            IUploadProcesser proc;
            if (Processers.TryGetValue(id, out proc))
            {
                proc.Abort();
                proc.Wait();
                return proc;
            }

            return null;
        }

        /// <summary>
        /// Signals the abort without waiting for the processer to stop.
        /// </summary>
        public IUploadProcesser AbortProcesserById(string id)
        {
            IUploadProcesser proc;
            if (Processers.TryGetValue(id, out proc))
            {
                proc.Abort();
                return proc;
            }

            return null;
        }

        public IUploadProcesser GetProcesserById(string id)
        {
            IUploadProcesser proc;
            if (Processers.TryGetValue(id, out proc))
            {
                return proc;
            }

            return null;
        }

        protected override void OnPut(IProcesser proc)
        {
            var p = proc as IUploadProcesser;
            Processers.TryAdd(p.Id, p);
        }

        /// <summary>
        /// Returns whether the id was present and removed.
        /// </summary>
        protected override bool OnRemove(IProcesser proc)
        {
            var p = proc as IUploadProcesser;
            return Processers.TryRemove(p.Id, out p);
        }
    }
}
