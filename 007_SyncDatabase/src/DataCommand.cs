/*
 * A unit of work for the data worker thread with a one-shot completion signal: Execute's result
 * goes into Stat, then NotifyAll wakes any waiter.
 */
using System.Collections.Concurrent;
using System.Threading;
using Sync.Common;
using Sync.Threadings;

namespace Sync.Database
{
    public class DataCommand : IWaitable, IExecutable
    {
        /// <summary>
        /// The worker treats 0, the default, as a quit request.
        /// </summary>
        public int What;
        public string From;
        public object Data;
        public bool Waitable;
        public XResult Stat;

        virtual public XResult Execute()
        {
            return XResult.OK;
        }

        private object m_metux = new object();
        private bool m_executed = false;
        public void NotifyAll()
        {
            lock(m_metux)
            {
                // The flag lets a Wait that starts after the signal return at once.
                if (! m_executed)
                {
                    m_executed = true;
                    Monitor.PulseAll(m_metux);
                }
            }
        }
        public void Wait()
        {
            lock(m_metux)
            {
                if (Waitable)
                {
                    if (! m_executed)
                    {
                        Monitor.Wait(m_metux);
                    }
                }
            }
        }
    }
}
