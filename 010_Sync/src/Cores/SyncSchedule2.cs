/*
 * Holds one sync schedule's settings and status, read from a meta item and written back through
 * Meta.UpdateSchedule, and owns the engine, control, looper, notification and transfer parts that
 * work on it. Public lifecycle calls take m_lifeMetux and start or stop the looper. The looper
 * thread then calls Dispatch for each message, starting with ss.Start, which runs OnStart. Between
 * runs the looper calls CalcDelay, and a zero delay posts ss.Analyze to start the engine;
 * ss.Succeed and ss.Idle then set NextTime through CalcNextTime. Failures arrive as ss.Failed,
 * which stops the looper and persists the Failed status.
 */
using System;
using Nano.Ext.Logs;
using Sync.Common;
using Sync.Controls;
using Sync.Database;
using Sync.Engines;
using Sync.Models;
using Sync.Transport;
using Nano.Json;
using Nano.Extensive;

namespace Sync.Cores
{
    public class SyncSchedule2 : SyncContext
    {
        /// <summary>
        /// Meta DB里面的一个关联引用
        /// </summary>
        public IMainSet Meta { get; }
        /// <summary>
        /// 当前的状态
        /// </summary>
        public ScheduleStatus Status { get; protected set; }
        /// <summary>
        /// Failed counts as enabled only while the looper thread is still running. Once that thread
        /// has ended and the looper is ready again, a Failed schedule reports false, as do Normal
        /// and Disabled.
        /// </summary>
        public override Boolean Enabled { get {
            if (Status == ScheduleStatus.Disabled
                || Status == ScheduleStatus.Normal)
                return false;

            if (Status == ScheduleStatus.Failed && Looper.IsReady)
                return false;

            return true;
        } }
        /// <summary>
        /// 当前状态是否发生了致命错误
        /// </summary>
        public Boolean IsFatal { get { return Status == ScheduleStatus.Failed; } }
        public override Boolean IsDirty { get { return ModifyStatus == ModifyType.Dirty; } }
        public override Boolean IsMonitable { get { return SST == ScheduleType.RealTime; } }
        /// <summary>
        /// 后台处理引擎
        /// </summary>
        public SyncLooper Looper;
        /// <summary>
        /// 生命周期协作锁
        /// </summary>
        private Object m_lifeMetux;
        /// <summary>
        /// 同步处理类型
        /// </summary>
        public ScheduleType SST { get; protected set; }
        /// <summary>
        /// 同步处理参数
        /// </summary>
        public Int64 SSV { get; protected set; }
        /// <summary>
        /// 上次同步时间(一天一次的情况判定用)
        /// </summary>
        public Int64 SSM { get; protected set; }
        /// <summary>
        /// 下次执行时间
        /// </summary>
        public Int64 NextTime;
        public Int64 CTime;
        public ModifyType ModifyStatus;
        public String FullPath;

        public SyncSchedule2(SyncManager mgr, IMainSet meta, MainMeta.Item it)
        {
            Manager = mgr;

            Meta = meta;
            Id = it.FsId;
            Uri = it.Uri;
            Stat = it.Stat;
            Path = it.Path;
            Name = it.Name;

            // Enum.Parse with ignoreCase true accepts any casing of a member name and throws for a
            // name that is not a member.
            Status = (ScheduleStatus)Enum.Parse(typeof(ScheduleStatus), it.Status, true);

            ST = (SyncType)Enum.Parse(typeof(SyncType), it.ST, true);
            SST = (ScheduleType)Enum.Parse(typeof(ScheduleType), it.SST, true);
            SSV = it.SSV;
            SSM = it.SSM;

            CTime = it.CTime;
            FullPath = it.FullPath;
            Cfg = MainMetaDb.FromJson(it.Cfg, mgr.DefaultConfig());

            m_lifeMetux = new Object();
            Engine = new SyncEngine(this);
            Control = new SyncControler(this);
            // Looper is created before Notification because the SyncNotification constructor reads
            // this schedule's Looper.
            Looper = new SyncLooper(this);
            Notification = new SyncNotification(this);
            Transfer = new SyncTransfer(this);

            // Starting as Dirty makes CalcNextTime return 0 for real-time and other non-timed
            // types until a run finishes clean.
            ModifyStatus = ModifyType.Dirty;
        }

        public void Create()
        {
            // Enable calls this while already holding m_lifeMetux; C# locks are reentrant on the
            // same thread, so the nested lock does not block.
            lock (this.m_lifeMetux) {
                G.Verify(Status == ScheduleStatus.Normal, "Wrong Status:Unkown");

                Stat = OnCreate();
                G.Verify(Stat);

                SetStatus(Stat, ScheduleStatus.Ready);

                Start();
            }
        }

        public void Destroy(Boolean withUserData = true)
        {
            lock (m_lifeMetux) {
                Uninit();
                OnDestroy(withUserData);
                // Status is set in memory only, without Meta.UpdateSchedule. OnDestroy removes
                // user data only when withUserData is true.
                Status = ScheduleStatus.Normal;
            }
        }

        public void Init()
        {
            lock (m_lifeMetux) {
                // OnInit returns false for a schedule never created or a Disabled one, so the
                // looper stays off. A schedule whose init failed returns true, so the looper
                // starts and OnStart deals with the Failed status.
                if (OnInit()) {
                    Start();
                }
            }
        }

        public void Test()
        {
            lock (m_lifeMetux) {
                if (OnInit())
                    OnStart();
            }
        }

        public void Uninit()
        {
            lock (m_lifeMetux) {
                Stop();
                OnUninit();
            }
        }

        

        public void Enable()
        {
            lock (m_lifeMetux) {
                // Normal goes through Create. Failed is restarted as is, and OnStart later decides
                // whether to reset it to Ready or abort. Disabled is persisted as Ready first.
                G.Verify(Status != ScheduleStatus.Ready, "LERR_ENGINE_ENABLED");
                if (Status == ScheduleStatus.Normal) {
                    Create();
                } else if (Status == ScheduleStatus.Failed) {
                    Start();
                } else {
                    G.Assert(Status == ScheduleStatus.Disabled);
                    SetStatus(XResult.OK,ScheduleStatus.Ready);
                    Start();
                }
            }
        }

        public void Disable()
        {
            lock (m_lifeMetux) {
                Stop();
                SetStatus(XResult.OK ,ScheduleStatus.Disabled);
            }
        }

        void Start()
        {
            ModifyStatus = ModifyType.Dirty;
            this.Looper.Start();
        }

        void Stop()
        {
            this.Looper.Stop();
        }
        
        public override void ObtainSlice()
        {
            // Handles queued messages on the calling thread; if one of them was ss.Quit, the
            // looper is stopped when this returns.
            Looper.Slice();
            G.Verify(!Looper.IsStoped,"LERR_LOOPER_QUITED");
        }

        public override void WaitSlice(int time)
        {
            G.Verify(!Looper.IsStoped,"LERR_LOOPER_QUITED");
            Looper.Wait(time);
            G.Verify(!Looper.IsStoped,"LERR_LOOPER_QUITED");
        }

        public override void PostMessage(Message msg)
        {
            this.Looper.PostMessage(msg);
        }

        public override void SendMessage(Message msg)
        {
            this.Looper.SendMessage(msg);
        }

        public override void SetFailed(XResult stat)
        {
            SetStatus(stat, ScheduleStatus.Failed);
        }

        public void SetStatus(XResult stat , ScheduleStatus status)
        {
            // Stat and Status change in memory only when the stored update reports success, so
            // after a failed write they keep their old values.
            var ret = Meta.UpdateSchedule(Id, (x) => {
                x.Status = status.ToString();
                x.Stat = stat;
                return true;
            });

            if (ret) {
                this.Stat = stat;
                this.Status = status;
            }
        }

        public void ChangeScheduleType(ScheduleType sst, Int64 ssv)
        {
            Stop();
            // The looper is stopped first. The in-memory SST, SSV, SSM and NextTime are assigned
            // inside the update callback alongside the stored values, and the looper restarts only
            // when Enabled.
            Meta.UpdateSchedule(Id, x => {
                x.SST = sst.ToString();
                x.SSV = ssv;
                // Resetting SSM and NextTime to 0 lets the schedule run again at once under the new
                // setting.
                x.SSM = 0;

                this.SST = sst;
                this.SSV = ssv;
                this.SSM = 0;
                this.NextTime = 0;
                return true;
            });

            if (Enabled) {
                Start();
            }
        }

        public SyncStatus ToStatus()
        {
            // Order matters: schedule status wins over the engine, and a paused engine wins over
            // its own status. Example: a Ready schedule whose engine is Transporting and not
            // paused reports Transporting; an engine status not listed gives Ready.
            if (this.Status == ScheduleStatus.Normal)
                return SyncStatus.Disabled;

            if (this.Status == ScheduleStatus.Disabled)
                return SyncStatus.Disabled;

            if (this.Status == ScheduleStatus.Failed)
                return SyncStatus.Failed;

            if (this.Engine.Paused)
                return SyncStatus.Paused;

            switch (this.Engine.Status) {
                case EngineStatus.Analysising:
                    return SyncStatus.Analysising;
                case EngineStatus.Failed:
                    return SyncStatus.Failed;
                case EngineStatus.Completed:
                    return SyncStatus.Completed;
                case EngineStatus.Transporting:
                    return SyncStatus.Transporting;
            }

            return SyncStatus.Ready;
        }

        protected XResult OnCreate()
        {
            // Errors are returned as an XResult rather than thrown. The steps run in the order
            // control, transfer, engine.
            try {
                Control.Create(Manager);
                Transfer.Init(Manager);
                Engine.Create(Manager);
            } catch (Exception ex) {
                return XResult.Parse(ex);
            }
            return XResult.OK;
        }

        protected void OnDestroy(Boolean withUserData)
        {
            if (withUserData) {
                Engine.Destroy();
                Control.Destroy(Manager);
                RemoveMetaPath(Manager);
            }
        }

        protected Boolean OnInit()
        {
            try {
                if (Status == ScheduleStatus.Normal) {
                    return false;
                }

                Notification.Init(Manager);
                Control.Init(Manager);
                Transfer.Init(Manager);
                Engine.Init(Manager);

                if (this.CheckUpdate()) {
                }

                // Rewrites the current status with an OK result, and the return is false only for
                // Disabled. On an exception the schedule is marked Failed, but true is still
                // returned so the looper starts.
                SetStatus(XResult.OK,Status);
                return Status != ScheduleStatus.Disabled;
            } catch (Exception ex) {
                Stat = XResult.Parse(ex);
                SetFailed(Stat);
                return true;
            }
        }

        protected void OnUninit()
        {
            Engine.Uninit(Manager);
            Transfer.Uninit();
            Control.Uninit(Manager);
            Notification.Uninit();
        }

        protected void OnStart()
        {
            G.Verify(Status != ScheduleStatus.Normal, "LERR_ENGINE_NOT_READY", "同步还未创建完成");
            G.Verify(Status != ScheduleStatus.Disabled, "LERR_ENGINE_DISABLED", "同步已经被禁用");

            // Runs on the looper thread through ss.Start. A Failed schedule whose store could not
            // open, or whose stored ids no longer match, is reported through Abort and stopped.
            // Any other failure is reset to Ready and the start continues.
            if (Status == ScheduleStatus.Failed) {
                if (Stat.Is("LERR_DATA_STORE_OPEN_FAILED")) {
                    Notification.Abort("", Stat, OpType.SyncFatal.ToString());
                    // ss.Stop runs OnStop at once, which queues ss.Quit, so MainLoop ends when it
                    // takes that quit.
                    SendMessage(new Message("ss.Stop"));
                    return;
                } else if (Stat.Is("LERR_DATA_USER_ID_NOT_MATCHED") || Stat.Is("LERR_DATA_URI_NOT_MATCHED") || Stat.Is("LERR_DATA_FSID_NOT_MATCHED")) {
                    Notification.Abort("", new XResult(Stat.Stat, "本地同步配置已被修改，同步失效"), OpType.SyncFatal.ToString());
                    SendMessage(new Message("ss.Stop"));
                    return;
                } else {
                    SetStatus(XResult.OK, ScheduleStatus.Ready);
                }
            }

            Notification.Start();
            Control.Start();
            Transfer.Start();
            Engine.Start();
        }

        protected void OnPaused()
        {
        }

        protected void OnResume()
        {
        }

        protected void OnStop()
        {
            // Shutdown and quit run only once, while the looper is not yet stopping.
            if (!Looper.IsStopping) {
                Engine.Stop();
                Transfer.Stop();
                Control.Stop();
                Looper.Quit();
            }
        }

        public void OnQuit()
        {
        }

        /// <summary>
        /// Routes looper messages by name. The boolean is ignored by SyncLooper.Dispatch, which
        /// returns true after calling here, so an unknown name or a false result is simply dropped.
        /// </summary>
        public Boolean Dispatch(Message msg)
        {
            switch (msg.What) {
                //Engine
                case "ss.Analyze":
                    return OnAnalyze(msg);
                case "ss.Idle":
                    return OnIdle(msg);
                case "ss.Succeed":
                    return OnSucceed(msg);
                case "ss.Failed":
                    return OnFailed(msg);

                //Schedule
                case "ss.Start":
                    OnStart();
                    return true;
                case "ss.Stop":
                    OnStop();
                    return true;
                case "ss.Pause":
                    return OnPausing(msg);
                case "ss.Resume":
                    return OnResuming(msg);
                case "ss.Notify":
                    return OnNotify(msg);
                
                //Cache Notify
                case "ss.Modify":
                    return OnModify(msg);

                //transfer
                case "ss.up.Start":
                    return OnUploadStart(msg);
                case "ss.up.Done":
                    return OnUploaded(msg);
                case "ss.down.Start":
                    return OnDownloadStart(msg);
                case "ss.down.Done":
                    return OnDownloaded(msg);

                default:
                    return false;
            }
        }

        public Boolean OnDispatchError(Message msg, Exception ex)
        {
            // Every case returns false, so any exception from a handler is rethrown by
            // SyncLooper.Dispatch to its caller.
            switch (msg.What) {
                //Schedule
                case "ss.Start":
                case "ss.Analyze":
                case "ss.Transfer":
                    return false;
                case "ss.Idle":
                case "ss.Stop":
                    return false;
                case "ss.Pause":
                case "ss.Paused":
                case "ss.Resume":
                case "ss.Resumed":
                case "ss.Modify":
                case "ss.Notify":
                    return false;
                case "ss.up.Start":
                case "ss.up.Done":
                    return false;
                case "ss.down.Start":
                case "ss.down.Done":
                    return false;
                default:
                    return false;
            }
        }

        Boolean OnFailed(Message msg)
        {
            // ss.Stop is sent before the status is stored, so the looper already has ss.Quit
            // queued. msg.Data is cast to XResult, which is what Handle passes with ss.Failed.
            SendMessage(new Message("ss.Stop"));

            Stat = (XResult)msg.Data;
            SetFailed(Stat);
            return true;
        }

        Boolean OnSucceed(Message msg)
        {
            Engine.Status = EngineStatus.Completed;
            // OnAnalyze sets Unknow when a run starts, and a real-time ss.Modify sets Dirty during
            // the run; only a run with no such change becomes Clean. Example: Clean makes the next
            // real-time time now plus 5000, while Dirty makes it 0, so another analysis follows at
            // once.
            if (ModifyStatus == ModifyType.Unknow)
                ModifyStatus = ModifyType.Clean;
            NextTime = CalcNextTime();
            return true;
        }

        Boolean OnIdle(Message msg)
        {
            NextTime = CalcNextTime();
            return true;
        }

        Boolean OnAnalyze(Message msg)
        {
            bool sinceAnalyze = true;
            bool sinceRealtime = SST == ScheduleType.RealTime;

            if (SST == ScheduleType.Regular) {
                // Regular schedules record today in SSM, both stored and in memory, so CalcDelay
                // and CalcNextTime treat today's run as done.
                if (SSM != XTime.UtcToday) {
                    Meta.UpdateSchedule(Id, (x) => { x.SSM = SSM = XTime.UtcToday; return true; });
                }
            }

            this.ModifyStatus = ModifyType.Unknow;
            Engine.Execute("./", sinceRealtime, sinceAnalyze);
            return true;
        }

        Boolean OnPausing(Message msg)
        {
            // Looper.Paused only posts ss.Paused; the pause loop begins when the looper takes that
            // message.
            if (!Looper.IsPaused) {
                OnPaused();
                Looper.Paused();
            }
            return true;
        }

        Boolean OnResuming(Message msg)
        {
            // ss.Resumed is posted only when the looper is already paused, and the pause loop is
            // what takes it.
            if (Looper.IsPaused) {
                OnResume();
                Looper.Resumed();
            }
            return true;
        }

        Boolean OnNotify(Message msg)
        {
            SyncEvent evt = msg.Data as SyncEvent;
            return Notification.Handle(evt);
        }

        Boolean OnModify(Message msg)
        {
            // Only real-time schedules react to changes; other types keep their ModifyStatus.
            if (SST == ScheduleType.RealTime) {
                ModifyStatus = ModifyType.Dirty;
            }
            return true;
        }

        Boolean OnDownloadStart(Message msg)
        {
            // The as cast yields null when Data holds another type; the item is passed on as is.
            DownloadItem it = msg.Data as DownloadItem;
            Transfer.OnDownloadStart(it);
            return true;
        }

        Boolean OnDownloaded(Message msg)
        {
            DownloadItem it = msg.Data as DownloadItem;
            Transfer.OnDownloadDone(it);
            return true;
        }

        Boolean OnUploadStart(Message msg)
        {
            UploadItem it = msg.Data as UploadItem;
            Transfer.OnUploadStart(it);
            return true;
        }

        Boolean OnUploaded(Message msg)
        {
            UploadItem it = msg.Data as UploadItem;
            Transfer.OnUploadDone(it);
            return true;
        }

        public int CalcDelay()
        {
            const Int64 IDLE_MAX = 1000 * 5;
            if (SST == ScheduleType.Regular) {
                // Example for a Regular schedule with SSV 3600000: UtcNow at UtcToday plus 1000000
                // gives a delta of 2600000, capped to 5000. At UtcToday plus 3601000 the delta is
                // -1000, clamped to 0, and Idle posts ss.Analyze.
                var  delta = SSV + XTime.UtcToday - XTime.UtcNow;

                
                if (SSM != XTime.UtcToday) {
                    delta = delta > 0 ? delta : 0;
                    return (int)(IDLE_MAX > delta ? delta : IDLE_MAX);
                }
                // Already ran today, also before a restart: waits for tomorrow.
                return (int)IDLE_MAX;
            }

            // Other types only use NextTime: a due time gives 0 and anything later gives 5000, so
            // the looper checks again at least every 5000 whatever the remaining gap.
            var delay = NextTime - XTime.UtcNow;
            if (delay <= 0) return 0;
            return (int)IDLE_MAX;
        }

        Int64 CalcNextTime()
        {
            const Int64 IDLE_MAX = 1000 * 5;
            switch (SST) {
                // Interval counts SSV from now. Regular targets SSV past the start of today, or
                // past the start of the next day once SSM shows today's run.
                case ScheduleType.Interval: return SSV + XTime.UtcNow;
                case ScheduleType.Regular: 
                    if (SSM != XTime.UtcToday) {
                        return SSV + XTime.UtcToday;
                    } 
                    // Already ran today: the same time tomorrow.
                    return SSV + XTime.UtcToday + 86400000;
            }
            
            //realtime or intime
            return ModifyStatus != ModifyType.Clean ? 0 : (IDLE_MAX + XTime.UtcNow);
        }

        /// <summary>
        /// Compares each value-type property of Cfg with the manager's default config by reflection
        /// and returns true at the first difference. Reference-type properties are skipped, and
        /// equal values everywhere give false.
        /// </summary>
        public override bool CheckUpdate()
        {
            var m = Manager.DefaultConfig();
            var props = typeof(SyncConfig).GetProperties();
            int c = props.Length;
            foreach (var prop in props) {
                String key = prop.Name;
                Object s = prop.GetValue(Cfg, null);
                Object n = prop.GetValue(m, null);
                if (prop.PropertyType.IsValueType) {
                    if (!s.Equals(n)) {
                        return true;
                    }
                }
            }

            return false;
        }
    }
}
