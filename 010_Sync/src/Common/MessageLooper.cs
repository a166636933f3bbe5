/*
 * Runs a message loop: callers put Message objects into a MessageQueue, and the looping thread
 * drains it. Each message goes first to OnDispatch, then to the registered IMessageDispatcher
 * objects, then up to a parent looper. A child looper built from a parent shares the parent's
 * queue, and Loop locks the root looper's mutex, so nested loops run on the root's loop thread.
 * SendMessage blocks until the message is notified, while PostMessage returns at once. A message
 * named Quit ends the loop.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace Sync.Common
{
    public class MessageLooper
    {
        /// <summary>
        /// Parent looper, or null for a root. Dispatch falls back to it for any message nothing in
        /// this looper claimed.
        /// </summary>
        public MessageLooper Looper { get; }

        private List<IMessageDispatcher> m_dispatchers;
        private MessageQueue m_messages { get; }

        private object m_metux;

        /// <summary>
        /// Held while SendMessage or PostMessage checks IsReady and enqueues, and while StopLoop or
        /// a loop failure clears IsReady, so those steps do not interleave.
        /// </summary>
        private object m_lifeMetux;
        /// <summary>
        /// The thread running Loop. SendMessage compares the caller against it and dispatches
        /// inline, because posting and then waiting on the loop thread itself would block forever.
        /// </summary>
        private Thread Current;
        public bool IsReady { get; set; }

        /// <summary>
        /// Walks up the parent chain. For example, for C whose parent is B, where B's parent is A
        /// and A has no parent, this returns A.
        /// </summary>
        public MessageLooper Root
        {
            get
            {
                MessageLooper loop = this;
                while (loop != null)
                {
                    if (loop.Looper == null) return loop;
                    loop = loop.Looper;
                }

                return loop;
            }
        }

        public MessageLooper()
        {
            Looper = null;

            m_metux = new object();
            m_lifeMetux = new object();

            m_dispatchers = new List<IMessageDispatcher>();
            m_messages = new MessageQueue();
        }

        /// <summary>
        /// Shares the parent's queue instead of creating its own, so messages posted through either
        /// looper reach the same loop.
        /// </summary>
        public MessageLooper(MessageLooper looper)
        {
            Looper = looper;

            m_metux = new object();
            m_lifeMetux = new object();

            m_messages = looper.m_messages;
            m_dispatchers = new List<IMessageDispatcher>();
        }

        public void SendMessage(Message msg)
        {
            lock (m_lifeMetux)
            {
                G.Verify(IsReady, "LERR_LOOPER_NOT_READY");
                if (Current == Thread.CurrentThread)
                    Dispatch(msg);
                else
                    m_messages.Post(msg);
            }
            // On the loop thread, Dispatch has already notified msg in its finally block, so this
            // returns at once. On any other thread it blocks with no timeout until the loop
            // handles the message.
            msg.Wait();
        }

        public void PostMessage(Message msg)
        {
            lock (m_lifeMetux)
            {
                G.Verify(IsReady, "LERR_LOOPER_NOT_READY");
                m_messages.Post(msg);
            }
        }

        public void Register(IMessageDispatcher disp)
        {
            lock (m_dispatchers)
            {
                m_dispatchers.Add(disp);
            }
        }

        public void Unregister(IMessageDispatcher disp)
        {
            lock (m_dispatchers)
            {
                m_dispatchers.Remove(disp);
            }
        }

        public void Start()
        {
        }

        /// <summary>
        /// With async set to true, Loop runs as a thread-pool task and this method returns at once.
        /// Otherwise the calling thread becomes the loop thread until Loop exits.
        /// </summary>
        public void StartLoop(bool async = false)
        {
            if (async)
                Task.Factory.StartNew(Loop);
            else
                Loop();
        }

        /// <summary>
        /// Only clears IsReady, so later readiness checks in SendMessage and PostMessage see false.
        /// It neither posts Quit nor wakes the loop.
        /// </summary>
        public void StopLoop()
        {
            lock (m_lifeMetux)
            {
                if (IsReady)
                {
                    IsReady = false;
                }
            }
        }

        /// <summary>
        /// time is in milliseconds, with -1 meaning no limit. The queue is waited on only while it
        /// is empty.
        /// </summary>
        public void WaitLoop(int time)
        {
            G.Verify(IsReady || m_messages.Peek() != null, "LERR_LOOPER_NOT_READY");
            m_messages.Wait(time);
        }

        public Message TakeMessage()
        {
            return m_messages.Take();
        }

        private delegate bool MessageDispatcher(Message msg);

        private void Loop()
        {
            // Locking the root's mutex serialises the loops of one looper tree. Monitor locks are
            // re-entrant, so a child started on the root's loop thread can nest inside the root's
            // loop, and the check below rejects a child on any other thread.
            lock (Root.m_metux)
            {
                try
                {
                    G.Verify(Looper == null || Root.Current == Thread.CurrentThread, "Not Ready");

                    Current = Thread.CurrentThread;
                    var par = OnLoopStart();

                    while (SliceLoop())
                    {
                        // Waiting without a timeout relies on Post pulsing the queue.
                        WaitLoop(-1);
                    }
                }
                catch (Exception exp)
                {
                    System.Console.WriteLine(exp);
                    // A failure marks the looper not ready under the same lock that senders use,
                    // then calls OnLoopError with no message. OnLoopExit runs in the finally block
                    // in both cases.
                    lock (m_lifeMetux)
                    {
                        IsReady = false;
                    }
                    OnLoopError(null);
                }
                finally
                {
                    OnLoopExit();
                }
            }
        }

        /// <summary>
        /// Drains the queue until it is empty, returning true so that Loop waits again, or until a
        /// Quit message arrives, returning false. Quit never reaches a dispatcher: OnQuit runs and
        /// the sender is released with OK.
        /// </summary>
        public bool SliceLoop()
        {
            bool alive = true;
            while (alive)
            {
                Message m = TakeMessage();

                if (m == null)
                {
                    break;
                }

                if (m.What == "Quit")
                {
                    OnQuit(m);
                    m.Notify(XResult.OK);
                    alive = false;
                    break;
                }

                Dispatch(m);
            }

            return alive;
        }

        protected virtual bool OnLoopStart()
        {
            return true;
        }

        protected virtual void OnLoopExit()
        {
        }

        /// <summary>
        /// Each stage returns true to claim the message. An exception from any stage is caught,
        /// turned into the result and reported as handled. The finally block always notifies msg,
        /// with OK if nothing claimed it. When a parent handles the message, the parent's Notify
        /// comes first, so this one is ignored.
        /// </summary>
        public bool Dispatch(Message msg)
        {
            XResult ret = XResult.OK;
            try
            {
                System.Console.WriteLine("{0}:{1}", msg.What, msg.ToString());

                if (OnDispatch(msg))
                {
                    return true;
                }

                // The dispatcher list is locked for the whole walk, so Register and Unregister
                // calls from other threads wait until it ends.
                lock (m_dispatchers)
                {
                    foreach (var disp in m_dispatchers)
                    {
                        if (disp.Dispatch(msg)) return true;
                    }
                }

                if (Looper != null)
                {
                    return Looper.Dispatch(msg);
                }

                return false;
            }
            catch (Exception exp)
            {
                ret = XResult.Parse(exp);
                return true;
            }
            finally
            {
                msg.Notify(ret);
            }
        }

        /// <summary>
        /// Override to claim a message before any registered dispatcher sees it. Returning true
        /// stops further routing.
        /// </summary>
        protected virtual bool OnDispatch(Message msg)
        {
            return false;
        }

        protected virtual bool OnLoopError(Message msg)
        {
            return false;
        }

        protected virtual bool OnQuit(Message msg)
        {
            return false;
        }

        protected virtual bool OnSleep()
        {
            return true;
        }
    }

    public class MessageLooper2
    {
        private MessageQueue m_messages { get; }
        private object m_metux;

        public MessageLooper2()
        {
            m_metux = new object();
            m_messages = new MessageQueue();
        }

        public void PostMessage(Message msg)
        {
            m_messages.Post(msg);
        }

        public Message TakeMessage()
        {
            return m_messages.Take();
        }

        private delegate bool DispatchMessage(Message msg);

        public void Start()
        {
        }

        public void Stop()
        {
        }

        public void Dispatch(Message msg)
        {
        }

        public void Wait(int time)
        {
        }

        public void Idle()
        {
        }
    }

    public abstract class MessageProcessor : MessageLooper
    {
        public MessageProcessor() : base()
        {
        }

        public MessageProcessor(MessageLooper looper) : base(looper)
        {
        }
    }
}
