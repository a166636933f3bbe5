using System.Collections.Concurrent;
using System.Threading;

namespace Sync.Threadings {
    /// <summary>
    /// 处理器装箱: a queue of put processers run by Start's worker threads.
    /// </summary>
    public class ProcesserBox : IProcessBox {

        private BlockingCollection<IProcesser> m_queue;
        private ConcurrentDictionary<IProcesser, bool> m_procs = new ConcurrentDictionary<IProcesser, bool>();

        public void Start(int workers) {
            var queue = m_queue = new BlockingCollection<IProcesser>();
            for (int i = 0; i < workers; i++)
                new Thread(() => Work(queue)) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Aborts every processer in the box; the workers end once the queue is drained.
        /// </summary>
        public void Stop() {
            var queue = m_queue;
            m_queue = null;
            foreach (var proc in m_procs.Keys)
                proc.Abort();
            if (queue != null)
                queue.CompleteAdding();
        }

        private void Work(BlockingCollection<IProcesser> queue) {
            foreach (var proc in queue.GetConsumingEnumerable())
                proc.Exit(proc.Execute());
        }

        public void Put(IProcesser proc) {
            m_procs.TryAdd(proc, true);
            OnPut(proc);
            var queue = m_queue;
            if (queue != null && !queue.IsAddingCompleted) {
                queue.Add(proc);
                return;
            }
            // A box that is not started or already stopped ends the processer as aborted.
            proc.Abort();
            proc.Exit(proc.Execute());
        }

        public bool Remove(IProcesser proc) {
            bool v;
            return m_procs.TryRemove(proc, out v) && OnRemove(proc);
        }

        protected virtual void OnPut(IProcesser proc) { }

        protected virtual bool OnRemove(IProcesser proc) {
            return true;
        }
    }
}
