/*
 * Runs one schedule's messages on a background thread, handling pause and quit itself and passing
 * every other message to SyncSchedule2.Dispatch. Start creates a fresh queue and thread. MainProc
 * dispatches ss.Start at once, then MainLoop takes queued messages; when none are waiting it calls
 * Idle, which either posts ss.Analyze or waits for the schedule's delay. Stop posts ss.Stop, whose
 * handling in the schedule calls Quit, and the resulting ss.Quit ends MainLoop so the thread
 * resets Status to Normal. Slice lets another thread drain the queue.
 */
using System;
using System.Linq;
using System.Threading;
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Sync.Common;
using Sync.Models;

namespace Sync.Cores
{
    /// <summary>
    /// 维护流程时序(主处理)
    /// </summary>
    public class SyncLooper
    {
        /// <summary>
        /// Start sets Running, ss.Paused and ss.Resumed switch to Paused and back, Quit sets
        /// Stopping, a handled ss.Quit sets Stoped, and the exiting thread returns the looper to
        /// Normal.
        /// </summary>
        enum LooperStatus
        {
            Normal,
            Running,
            Paused,
            Stopping,
            Stoped,
            Exited
        }

        /// <summary>
        /// Start replaces this on every launch, so messages posted before Start are discarded.
        /// </summary>
        MessageQueue m_messages { get; set; }
        Object m_metux;
        LooperStatus Status { get; set; }

        Thread m_thread;
        SyncSchedule2 Ctx;

        /// <summary>
        /// True from Quit until the quit message is handled.
        /// </summary>
        public bool IsStopping { get { lock (this.m_metux) { return Status == LooperStatus.Stopping; } } }
        public bool IsStoped { get { return Status == LooperStatus.Stoped; } }
        public bool IsReady { get { return Status == LooperStatus.Exited || Status == LooperStatus.Normal; } }
        public bool IsPaused { get { return Status == LooperStatus.Paused; } }

        public SyncLooper(SyncSchedule2 ss)
        {
            Ctx = ss;
            m_metux = new Object();
            m_messages = new MessageQueue();
            Status = LooperStatus.Normal;
        }

        public void PostMessage(Message msg)
        {
            G.Verify(Status != LooperStatus.Stopping, "LERR_LOOPER_QUITED");
            G.Verify(!IsStoped, "LERR_LOOPER_QUITED");
            m_messages.Post(msg);
        }

        public void SendMessage(Message msg)
        {
            G.Verify(Status != LooperStatus.Stopping, "LERR_LOOPER_QUITED");
            G.Verify(!IsStoped, "LERR_LOOPER_QUITED");
            this.Dispatch(msg);
        }

        public Message TakeMessage()
        {
            return m_messages.Take();
        }

        public Message PeekMessage()
        {
            return m_messages.Peek();
        }

        public void Start()
        {
            lock (m_metux) {
                // IsReady is true again once MainProc's finally restores Normal, so a looper can
                // be started again after its thread ends.
                G.Verify(IsReady, "ERROR_INTERNAL_ERROR");
                m_messages = new MessageQueue();
                m_thread = new Thread(MainProc);
                m_thread.IsBackground = true;
                Status = LooperStatus.Running;
                m_thread.Start();
            }
        }

        public void Stop()
        {
            // Stop is only queued for a running or paused loop; Join then waits for the thread to
            // exit.
            if (Status == LooperStatus.Running || IsPaused)
                PostMessage(new Message("ss.Stop"));
            if (m_thread != null) {
                m_thread.Join();
                m_thread = null;
            }
        }

        public void Paused()
        {
            if (!IsPaused)
                PostMessage(new Message("ss.Paused"));
        }

        public void Resumed()
        {
            if (IsPaused)
                PostMessage(new Message("ss.Resumed"));
        }

        public void Quit()
        {
            lock (m_metux) {
                if (Status != LooperStatus.Stopping) {
                    // The post comes before the status change because PostMessage refuses messages
                    // once Status is Stopping; the reverse order would reject ss.Quit itself.
                    PostMessage(new Message("ss.Quit"));
                    Status = LooperStatus.Stopping;
                }
            }
        }

        /// <summary>
        /// Dispatches queued messages on the calling thread until the queue is empty. Dispatch
        /// results are ignored here, so a handled ss.Quit only shows up as IsStoped, which callers
        /// check afterwards.
        /// </summary>
        public void Slice()
        {
            while (true) {
                var msg = TakeMessage();
                if (msg != null) {
                    Dispatch(msg);
                }
                else
                    return;
            }
        }

        public void Wait(int time)
        {
            m_messages.Wait(time);
        }

        private void MainProc()
        {
            try {
                //先处理一次创建
                SendMessage(new Message("ss.Start"));

                MainLoop();
            } catch (Exception ex) {
                // An exception from the initial ss.Start, rethrown by Dispatch, lands here and
                // marks the schedule Failed; MainLoop catches its own errors, so later ones are
                // only logged.
                var stat = XResult.Parse(ex);
                Log.e(ex,"MainProc");

                Ctx.SetFailed(stat);
            } finally {
                lock (m_metux) {
                    Status = LooperStatus.Normal;
                }
            }
        }

        /// <summary>
        /// Nested loop on the looper thread: messages are still dispatched, ss.Resumed returns to
        /// MainLoop, and a false result from ss.Quit is passed up so MainLoop ends too. Errors end
        /// the pause with true, so MainLoop carries on.
        /// </summary>
        bool OnPaused(Message msg)
        {
            Status = LooperStatus.Paused;

            while (true) {
                try {
                    var it = TakeMessage();
                    if (it == null) {
                        Wait(-1);
                        continue;
                    }

                    switch (it.What) {
                        // An ss.Pause arriving while paused is acknowledged here and then still
                        // dispatched below to the schedule.
                        case "ss.Pause":
                            msg.Notify(XResult.OK);
                            break;
                        case "ss.Resumed":
                            return OnResumed(msg);
                        default:
                            break;
                    }
                    // A false result, from quit, ends the pause and the loop.
                    if (!Dispatch(it))
                        return false;
                } catch (XError ex) {
                    if (ex.Stat != "LERR_LOOPER_QUITED")
                        Log.w(ex, "Schedule Fatal");
                    return true;
                } catch (Exception ex) {
                    Log.w(ex, "Schedule Fatal");
                    return true;
                }
            }
        }

        bool OnResumed(Message msg)
        {
            Status = LooperStatus.Running;
            msg.Notify(XResult.OK);
            return true;
        }

        bool OnStoped(Message msg)
        {
            Status = LooperStatus.Stoped;
            msg.Notify(XResult.OK);
            return false;
        }

        void MainLoop()
        {
            while (true) {
                try {
                    var msg = TakeMessage();
                    if (msg != null) {
                        if (Dispatch(msg))
                            continue;
                        return;
                    } else {
                        Idle();
                        continue;
                    }
                } catch (XError ex) {
                    // Errors with status LERR_LOOPER_QUITED end the loop without a log entry; any
                    // other error is logged as fatal first.
                    if (ex.Stat != "LERR_LOOPER_QUITED")
                        Log.w(ex, "Schedule Fatal");
                    return;
                } catch (Exception ex) {
                    Log.w(ex, "Schedule Fatal");
                    return;
                }
            }
        }

        public Boolean Dispatch(Message msg)
        {
            try {
                Log.ad("looper.dispath", "{0}:{1}", msg.What, msg.ToString());
                // ss.Quit and ss.Paused are handled by the looper itself. Every other name goes to
                // the schedule, whose return value is ignored, so unknown names do not end the
                // loop.
                switch (msg.What) {
                    case "ss.Quit":
                        return OnStoped(msg);
                    case "ss.Paused":
                        return OnPaused(msg);
                    default:
                        Ctx.Dispatch(msg);
                        return true;
                }
            } catch (Exception e) {
                // SyncSchedule2.OnDispatchError returns false for every message, so the exception
                // is rethrown to the caller.
                if (!Ctx.OnDispatchError(msg, e))
                    throw;
                return true;
            } finally {
                // Runs on every path, so each message is notified OK even when a handler failed or
                // already notified it.
                msg.Notify(XResult.OK);
            }
        }

        public void Idle()
        {
            // A quit taken inside a slice stops the looper too, even when no run is due.
            G.Verify(!IsStoped, "LERR_LOOPER_QUITED");
            var idle = Ctx.CalcDelay();
            if (idle <= 0) {
                PostMessage(new Message("ss.Analyze","./"));
                return;
            }

            m_messages.Wait(idle);
        }
    }
}
