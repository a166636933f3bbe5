/*
 * Runs one procedure on a background thread and gives it an abortable wait. The procedure receives
 * the manager, sleeps in Wait between steps, and stops once Wait returns true. Stop sets the abort
 * flag, wakes every waiter and joins the thread, so it must not be called from that thread. Stop
 * does nothing if Start was never called.
 */
using Sync.Common;
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;

namespace Sync.Jobs
{
    public class TaskManager
    {
        Thread m_main;
        Action<TaskManager> m_proc;

        object m_metux;
        bool m_isAborted = false;

        public TaskManager()
        {
            m_metux = new object();
        }

        /// <summary>
        /// Start may be called only once; in debug builds the asserts reject a second call.
        /// </summary>
        public void Start(Action<TaskManager> proc)
        {
            Debug.Assert(m_main == null);
            Debug.Assert(m_proc == null);

            m_proc = proc;
            m_main = new Thread(new ThreadStart(Proc));
            m_main.IsBackground = true;
            m_main.Start();
        }

        public void Stop()
        {
            if (m_main != null)
            {
                lock (m_metux)
                {
                    m_isAborted = true;
                    Monitor.PulseAll(m_metux);
                }
                m_main.Join();
            }
        }

        public bool IsAborted()
        {
            return m_isAborted;
        }

        public void NotifyAll()
        {
            lock (m_metux)
            {
                Monitor.PulseAll(m_metux);
            }
        }

        /// <summary>
        /// Returns true at once if the manager is already aborted. Otherwise it waits up to wait
        /// milliseconds, or until NotifyAll or Stop pulses it, and then returns the abort flag.
        /// </summary>
        public bool Wait(int wait)
        {
            lock (m_metux)
            {
                if (!m_isAborted)
                {
                    Monitor.Wait(m_metux, wait);
                }
                return m_isAborted;
            }
        }

        private void Proc()
        {
            if (m_proc != null)
            {
                m_proc(this);
            }
        }
    }
}
