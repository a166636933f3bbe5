/*
 * Turns a sync path and status into a SyncEvent and hands it to the manager's IEventHandler,
 * reporting false when no handler is set or when the handler declines it. Handle routes events
 * that arrive through ss.Notify: marks are dropped and progress events are forwarded. Warnings
 * pause the schedule, and alerts and every other type fail it.
 */
using Nano.Json;
using Sync.Common;
using Sync.Controls;
using Sync.Models;
using Sync.Transport;
using System;

namespace Sync.Cores
{
    public class SyncNotification
    {
        private SyncSchedule2 Ctx { get; }
        private SyncLooper Looper { get; }
        public IEventHandler Handler { get; private set; }
        public SyncNotification(SyncSchedule2 schdule)
        {
            this.Ctx = schdule;
            this.Looper = schdule.Looper;
        }

        public void Init(SyncManager sm)
        {
            this.Handler = sm.Handler;
        }

        public void Start()
        {
            this.Handler = Ctx.Manager.Handler;
        }

        public void Uninit()
        {

        }

        public Boolean Abort(String syncPath, XResult stat, JNode data = default(JNode))
        {
            return Notify(EventType.Abort, syncPath, stat, data);
        }

        public Boolean Alert(String syncPath, XResult stat, JNode data = default(JNode))
        {
            return Notify(EventType.Alert, syncPath, stat, data);
        }

        public Boolean Notify(String syncPath, XResult stat, JNode data = default(JNode))
        {
            return Notify(EventType.Notify, syncPath, stat, data);
        }

        public Boolean Notify(EventType et, String syncPath, XResult stat, JNode data = default(JNode))
        {
            var uri = Ctx.SyncPathToUri(syncPath);
            var evt = new SyncEvent {
                Path = syncPath,
                SyncId = Ctx.Id,
                Uri = uri,
                Type = et,
                Stat = stat,
                Data = data
            };
            return Notify(evt);
        }

        public Boolean Notify(SyncEvent evt)
        {
            return Handler != null && Handler.HandleEvent(evt);
        }

        public Boolean Handle(SyncEvent evt)
        {
            if (evt.Type == EventType.Mark) {
                return true;
            }

            if (evt.Type == EventType.Notify || evt.Type == EventType.Pull || evt.Type == EventType.Push) {
                this.Notify(evt);
                return true;
            }

            if (evt.Type == EventType.Warn) {
                // ss.Pause is sent synchronously and posts ss.Paused to the looper; if no handler
                // accepts the warning, ss.Resume is sent as well. ObtainSlice then handles queued
                // messages, including a pending pause, on this thread.
                Ctx.SendMessage(new Message("ss.Pause", evt));
                if (!Notify(evt))
                    Ctx.SendMessage(new Message("ss.Resume", evt));
                Ctx.ObtainSlice();
                return true;
            }
            else if (evt.Type == EventType.Alert) {
                // ss.Failed makes the schedule send ss.Stop, which queues ss.Quit, and record the
                // failure. ObtainSlice then handles that quit, after which the looper counts as
                // stopped.
                Ctx.SendMessage(new Message("ss.Failed", evt.Stat));
                Notify(evt);
                Ctx.ObtainSlice();
                return true;
            }
            else {
                // Same steps as an alert.
                Ctx.SendMessage(new Message("ss.Failed", evt.Stat));
                Notify(evt);
                Ctx.ObtainSlice();
                return true;
            }
        }
    }
}
