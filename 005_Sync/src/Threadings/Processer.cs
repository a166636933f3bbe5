using System;
using System.Threading;
using Sync.Common;

namespace Sync.Threadings {
    /// <summary>
    /// 处理器: Enter puts it into its box, a worker of the box runs Execute then Exit.
    /// </summary>
    public abstract class Processer : IProcesser {

        public IProcessBox Box { get; private set; }
        public bool IsEntered { get; private set; }
        public bool IsAborted { get; private set; }
        public bool IsExited { get; private set; }
        private ManualResetEvent m_exited = new ManualResetEvent(false);

        public Processer(IProcessBox box) {
            Box = box;
        }

        public void Enter() {
            lock (this) {
                G.Verify(!IsEntered, XStat.LERR_PROC_WRONG_STATUS);
                IsEntered = true;
            }
            OnEnter();
            Box.Put(this);
        }

        public XResult Execute() {
            try {
                VerifyProcessStatus();
                return OnExecute();
            }
            catch (Exception ex) {
                return XResult.Parse(ex);
            }
        }

        public void Exit(XResult ret) {
            lock (this) {
                if (IsExited) return;
                IsExited = true;
            }
            try {
                OnExit(ret);
            }
            finally {
                Box.Remove(this);
                m_exited.Set();
            }
        }

        public void Abort() {
            lock (this) {
                if (IsAborted || IsExited) return;
                IsAborted = true;
            }
            OnAbort();
        }

        public void Wait() {
            m_exited.WaitOne();
        }

        public void VerifyProcessStatus() {
            G.Verify(!IsAborted, XStat.LERR_PROC_ABORTED);
            G.Verify(!IsExited, XStat.LERR_PROC_EXITED);
        }

        protected virtual void OnEnter() { }
        protected abstract XResult OnExecute();
        protected virtual void OnExit(XResult ret) { }
        protected virtual void OnAbort() { }
    }
}
