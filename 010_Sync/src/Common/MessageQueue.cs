/*
 * A FIFO of Message objects shared between threads, with blocking waits. Post enqueues a message
 * and wakes a waiter, Wait sleeps only while the queue is empty, and Take and Peek return null
 * instead of blocking. Every operation holds one private lock, so the empty check in Wait and the
 * pulse in Post cannot interleave, and a message posted before Wait takes the lock stops it from
 * sleeping.
 */
using System.Collections.Concurrent;
using System.Threading;

namespace  Sync.Common
{
    public class MessageQueue
    {
        ConcurrentQueue<Message> m_messages;
        private object m_metux;

        public MessageQueue()
        {
            m_metux = new object();
            m_messages = new ConcurrentQueue<Message>();
        }

        public void Post(Message msg)
        {
            lock (m_metux)
            {
                m_messages.Enqueue(msg);
                // Pulse wakes one waiter only.
                Monitor.Pulse(m_metux);
            }
        }

        /// <summary>
        /// time is in milliseconds, with -1 meaning no limit. The method returns on a pulse or on
        /// timeout and does not report which one happened.
        /// </summary>
        public void Wait(int time)
        {
            lock (m_metux)
            {
                if (m_messages.IsEmpty)
                    Monitor.Wait(m_metux, time);
            }
        }

        public void Wait()
        {
            lock (m_metux)
            {
                if (m_messages.IsEmpty)
                    Monitor.Wait(m_metux);
            }
        }


        public Message Take()
        {
            lock (m_metux)
            {
                Message msg;
                if (m_messages.TryDequeue(out msg))
                {
                    return msg;
                }
            }
            

            return null;
        }

        public Message Peek()
        {
            lock (m_metux)
            {
                Message msg;
                if (m_messages.TryPeek(out msg))
                {
                    return msg;
                }
            }
            return null;
        }
    }
}
