/*
 * Base for running commands one at a time on a background worker thread. Append queues a command
 * under m_cmdMetux and wakes the worker. MainProc takes commands under that lock, and Execute runs
 * each one under m_lifeMetux through the subclass's OnExecute. The worker ends when the queue is
 * empty after Stop, when OnExecute returns false or throws, or on a command named Quit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Nano.Ext.Logs;
using Sync.Common;

namespace Sync.Engines.Cmds
{
    public abstract class CommandProcesser
    {
        protected abstract void OnCommandAppend(Command cmd);
        protected abstract bool OnExecute(Command cmd);
        protected abstract bool OnCommandFailed(XResult cmd);

        /// <summary>
        /// 命令遍历缓存
        /// </summary>
        private Queue<Command> m_cmds;
        private object m_cmdMetux;
        private object m_lifeMetux;
        private Thread m_thead;

        public virtual Boolean IsAborted { get; protected set; }
        public virtual Boolean IsStoped{ get; protected set; }

        public CommandProcesser()
        {
            m_cmds = new Queue<Command>();
            m_cmdMetux = new object();
            m_lifeMetux = new object();
            IsStoped = true;
        }

        public void Start()
        {
            lock(m_lifeMetux) {
                G.Verify(IsStoped, "ERROR_INTERNAL_ERROR");
                // Cleared before the thread starts, so the worker does not exit at once on the
                // empty queue.
                IsStoped = false;
                m_thead = new Thread(MainProc);
                m_thead.IsBackground = true;
                m_thead.Start();
                OnStart();
            }
        }

        public void Stop()
        {
            NotifyStop();
            // Taking m_lifeMetux waits for any running command to finish. Join happens after the
            // lock is released, because the worker needs m_lifeMetux for its next command and
            // joining inside would block both threads.
            lock (m_lifeMetux) {
                if (!IsStoped) {
                    // Runs the stop hook, marks the processor stopped and wakes the worker so it
                    // exits once the queue is empty.
                    OnStop();
                    IsStoped = true;
                    Monitor.PulseAll(m_lifeMetux);
                    lock (m_cmdMetux) {
                        Monitor.PulseAll(m_cmdMetux);
                    }
                }
            }

            if (m_thead != null) {
                m_thead.Join();
                m_thead = null;
            }
        }

        public void Abort()
        {
        }

        public void Wait()
        {
            lock (m_lifeMetux) {
                // Returns only after a PulseAll on m_lifeMetux, which in this class only Stop
                // issues.
                Monitor.Wait(m_lifeMetux);
            }
        }

        public void Append(Command cmd)
        {
            G.Assert(cmd != null);
            lock (m_cmdMetux) {
                G.Verify(!IsAborted,"LERR_PROC_ABORTED");
                // The hook runs before enqueueing, so a hook that throws keeps the command out of
                // the queue.
                OnCommandAppend(cmd);
                m_cmds.Enqueue(cmd);
                Monitor.Pulse(m_cmdMetux);
            }
        }

        void NotifyStop()
        {
            
        }

        public bool Quit()
        {
            return true;
        }

        protected bool OnQuit()
        {
            return false;
        }

        protected void OnStart()
        {
            
        }

        protected void OnStop()
        {
            
        }

        void MainProc()
        {
            while (true) {
                Command cmd;

                lock (m_cmdMetux) {
                    cmd = Obtain();

                    // The empty check and the wait share m_cmdMetux with Stop's pulse, so a stop
                    // cannot slip between them. Queued commands still run after Stop until the
                    // queue is empty.
                    if (cmd == null) {
                        if (IsStoped)
                            return;
                        Monitor.Wait(m_cmdMetux);
                        continue;
                    }
                }

                if (!Execute(cmd))
                    return;
            }
        }

        private Command Obtain()
        {
            if (m_cmds.Count > 0)
                return m_cmds.Dequeue();
            return null;
        }

        private bool Execute(Command cmd)
        {
            try {
                lock (m_lifeMetux) {
                    // Quit returns OnQuit's false, which ends the worker and leaves any later
                    // commands in the queue.
                    if (cmd.Cmd == "Quit") {
                        return OnQuit();
                    }

                    return OnExecute(cmd);
                }
            } catch (Exception ex) {
                Log.w(ex, "Execute {0} Failed: {1}", cmd.Cmd, cmd);
                return false;
            }
        }

        
    }
}
