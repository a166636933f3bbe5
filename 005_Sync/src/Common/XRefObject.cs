/*
 * Reference-counted disposable: the count starts at 1, Acquire adds one, and each Dispose removes
 * one under a lock, running OnDispose only when the count reaches 0. For example, new, Acquire,
 * Dispose leaves the count at 1, and a second Dispose cleans up.
 */
using System;

namespace Sync.Common
{
    public class XRefObject : IDisposable
    {
        public int Ref { get; private set; }
        public bool Disposed { get; protected set; }
        private object m_refMetux = new object();
        public XRefObject()
        {
            Ref = 1;
            m_refMetux = new object();
            Disposed = false;
        }

        public void Acquire()
        {
            lock (m_refMetux) { Ref++; }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                OnDispose();
                Disposed = true;
                Ref = 0;
            }
        }
        protected virtual void OnDispose() { }

        public void Dispose()
        {
            lock (m_refMetux)
            {
                Ref = (Ref > 0) ? Ref - 1 : 0;
                Dispose(Ref == 0);
            }
        }
    }
}
