/*
 * Host process for the sync service. Main hands the command line to MainServer.Loop, which starts
 * the singleton MainServer, blocks reading standard input until "exit" or end of input, and then
 * stops it. Starting sets up file logging, creates a Jstp server on TCP or a named pipe, and
 * registers one SyncService. It then tells the client host, with on_service_create, which name to
 * call back on. SyncService maps request action names onto SyncManager operations and pushes sync
 * events to the client as show_sync_pop. IPCService wraps two IPCManagers and a router around two
 * local listeners.
 */
using Nano.Ext.Error;
using Nano.Ext.Logs;
using Nano.Json;
using Nano.Xapi.Netdisk;
using Sync.Common;
using Sync.Cores;
using Sync.IPC;
using Sync.IPC.Jstp;
using Sync.IPC.Pipe;
using Sync.Models;
using Sync.Win;
using System;


namespace Sync.Win.Service
{
    class Program
    {
        /// <summary>
        /// The exit code from Loop becomes the process exit code.
        /// </summary>
        static void Main(string[] args)
        {
            var ret = MainServer.Loop(args);
            Environment.ExitCode = ret;
        }


        /// <summary>
        /// PingFirst and PingSecond call each other recursively, each inside its own lock, printing
        /// and incrementing the shared counter. Starting from 0, the chain prints 0 through 999 and
        /// stops when the counter reaches 1000 after an increment.
        /// </summary>
        class PingPong
        {
            private object L1 = new object();
            private object L2 = new object();

            private long i = 0;

            public void PingFirst() {
                lock (L1) {
                    Console.WriteLine("ll1 {0}", i++);
                    if (i == 1000) {
                        return;
                    }
                    PingSecond();
                }
            }

            public void PingSecond() {
                lock (L2) {
                    Console.WriteLine("ll2 {0}", i++);
                    if (i == 1000) {
                        return;
                    }
                    PingFirst();
                }
            }
        }
    }

    
    
    /// <summary>
    /// Sends requests through an internal and an outer IPCManager and receives replies on
    /// InnerName. If Start finds no server answering under the service name, this instance begins
    /// serving that name itself.
    /// </summary>
    public class IPCService
    {
        public string Name { get; private set; }
        public string InnerName { get; private set; }
        public string OuterName { get; private set; }

        LocalServer m_server = new LocalServer();
        LocalServer m_client = new LocalServer();
        IPCManager m_interalIPC;
        IPCManager m_outIPC;
        IRouter m_router;

        public void Init(string service, string outer, string inner, IRouter router)
        {
            System.Diagnostics.Debug.Assert(m_interalIPC == null);
            Name = service;
            OuterName = outer;
            InnerName = inner;
            m_router = router;
            // Both managers use InnerName as their reply channel, so replies to internal and outer
            // requests arrive at the same m_client listener.
            m_interalIPC = new IPCManager(service, InnerName);
            m_outIPC = new IPCManager(outer, InnerName);
            m_client.Register(OnReceive);
            m_client.AsyncListen(InnerName);
        }

        public void Uninit()
        {
            m_server.Close();
            m_client.Close();
        }

        /// <summary>
        /// Probes with __start__. An IPC_NOT_CONNECTED reply means no server holds the service
        /// name, so this instance listens on it and reports true. isSingle is read as soon as
        /// Invoke returns.
        /// </summary>
        public bool Start(int timeout = 100)
        {
            bool isSingle = false;
            Invoke("__start__", "", ret => {
                if (ret["c"] == "IPC_NOT_CONNECTED") {
                    m_server.Register(OnService);
                    m_server.AsyncListen(m_interalIPC.ServerName);
                    isSingle = true;
                }
            }, timeout);
            return isSingle;
        }

        public void Stop()
        {
            Invoke("__exit__", "");
        }

        public void Invoke(string action, JNode data, Action<JNode> callback = null, int timeout = 5000)
        {
            m_interalIPC.Invoke(action, data, callback, timeout);
        }

        public void Request(string action, JNode data, Action<JNode> callback = null, int timeout = 5000)
        {
            m_outIPC.Invoke(action, data, callback, timeout);
        }

        bool OnReceive(string data)
        {
            var json = JNode.Parse(data);
            // Messages without a text action are rejected before reaching the manager.
            if (!json["action"].IsText) {
                return false;
            }
            if (m_interalIPC.Handle(json)) {
                return true;
            }
            return false;
        }

        bool OnService(string data)
        {
            try { 
                var rsp = IPCProtocol.MakeResponse(Name, data);
                switch (rsp.Name) {
                    // The probe and exit actions are answered with OK directly; every other action
                    // goes to the router.
                    case "__start__":
                    case "__exit__": {
                            rsp.Resopnse("OK", "");
                        }
                        break;
                    default:
                        return OnSerice(rsp);

                }

            } catch (Exception e) {
                Log.e(e, "OnSevice");
            }
            return false;
        }

        /// <summary>
        /// Router exceptions are turned into an error reply carrying the parsed stat and message,
        /// and the method then returns false.
        /// </summary>
        bool OnSerice(IPCResponse action)
        {
            try {
                return m_router.Handle(action);

            } catch (Exception e) {
                var err = XResult.Parse(e);
                action.Resopnse(err.Stat, "", err.Message);
            }
            return false;
        }

    }


    /// <summary>
    /// Singleton that owns the Jstp server for the lifetime of the process and forwards calls to
    /// the client host recorded at start.
    /// </summary>
    public class MainServer : ILogFilter
    {
        JstpServer Jstp;
        public string ClientHost;

        static MainServer Instance { get; } = new MainServer();

        private MainServer() {
        }
        

        /// <summary>
        /// Start may run once: the Verify fails if a server already exists. On any exception it
        /// runs Stop and returns false.
        /// </summary>
        public bool Start(string host, string path, JstpType type)
        {
            G.Verify(Jstp == null, "ERROR_INTERNAL_ERROR");

            // Log files go to a "log" subdirectory of the given path.
            path = XPath.EnableSubDirectory(path, "log");
            var logger = new FileLogger(path);
            logger.Filter = this;
            Log.SetLogger(logger);

            string serverHost;
            // TCP mode uses a fixed loopback endpoint; pipe mode uses a new GUID as the server
            // name.
            if (type == JstpType.Tcp) {
                serverHost = "127.0.0.1:10000";
            } else {
                serverHost = $"{Guid.NewGuid().ToString()}";
            }
            Jstp = new JstpServer(serverHost, type);

            try {
                Jstp.Init();
                Log.d("Server Inited...");

                // Services are registered before the server starts.
                InitServices();
                Log.d("Service Inited...");

                Jstp.Start(10);
                Log.d("Server Started...");


                // ClientHost is set before the callback so Stop can send on_service_destory even
                // when this call throws.
                ClientHost = host;
                Jstp.Invoke(host, "on_service_create", Jstp.Name, 30000);
                Log.d("Service Created...");
                return true;

            } catch (Exception e) {
                Log.e(e, "[MainServer] Start failed");
                Stop();
                return false;
            }
        }

        /// <summary>
        /// Does nothing if Start never created the server. Otherwise it notifies the client when a
        /// host is known, uninitialises services, then the server. Failures are logged and not
        /// rethrown.
        /// </summary>
        public void Stop()
        {
            if (Jstp == null)
                return;
            try {
                Log.d("[Server] Server Stoping");

                if (ClientHost != null) {
                    Log.d("[Server]  Post Destroy");
                    Jstp.Invoke(ClientHost, "on_service_destory", Jstp.Name, 5000);
                }

                Log.d("[Server]  Uninit Services");
                UninitServices();

                Jstp.Uninit();
                Log.d("[Server]  Stopped");

            } catch (Exception e) {
                Log.e(e, $"[MainServer] Stop failed");
            }
        }

        public void Invoke(string action, JNode data, int timeout = 30000)
        {
            G.Verify(Jstp != null, "ERROR_INTERNAL_ERROR");
            Jstp.Invoke(ClientHost, action, data, timeout);
        }
        

        void InitServices()
        {
            if (Jstp == null)
                return;
            var service = new SyncService();
            service.Init(this);
            Jstp.AddService(service);
        }

        /// <summary>
        /// Every registered service must implement IService, or the Verify throws.
        /// </summary>
        void UninitServices()
        {
            if (Jstp == null)
                return;
            foreach (var svc in Jstp.Services) {
                var x = svc as IService;
                G.Verify(x != null, "ERROR_INTERNAL_ERROR");
                x.Uninit(this);
            }
        }

        /// <summary>
        /// Expects exactly four arguments: command, transport, client host and log path. Returns -1
        /// for a wrong argument count, -2 if the command is not "start", -3 if Start fails, and 0
        /// after a normal exit. Any transport other than "pipes" selects TCP; for example "start
        /// pipes H ./data" starts a pipe server that calls back host H.
        /// </summary>
        public static int Loop(string[] args)
        {
            if (args.Length != 4) {
                return -1;
            }

            var cmd = args[0];
            var type = args[1];
            var host = args[2];
            var path = args[3];
            if (cmd != "start") {
                return -2;
            }

            var svr = Instance;
            if (!svr.Start(host, path, type == "pipes" ? JstpType.Pipe : JstpType.Tcp)) {
                return -3;
            }



            while (true) {
                var line = Console.ReadLine();
                // End of input (null) is treated like "exit", so closing the parent's end of
                // standard input also stops the service.
                if (line == null || line == "exit") {
                    svr.Stop();
                    break;
                }
            }

            return 0;
        }

        /// <summary>
        /// Returns false for every action; Start installs this object as the file logger's filter.
        /// </summary>
        public bool IsActionEnabled(string action)
        {
            return false;
        }
    }


    /// <summary>
    /// Request handler for the Jstp server and event sink for the SyncManager.
    /// </summary>
    class SyncService : IService, IJstpService, Sync.Controls.IEventHandler
    {
        SyncManager Manager;
        MainServer Svr;

        /// <summary>
        /// A manager exists from construction, so Uninit and the replacement in InitSync always
        /// have an instance to uninitialise.
        /// </summary>
        public SyncService() {
            Manager = new SyncManager();
        }

        public void Init(MainServer svr)
        {
            Svr = svr;
        }

        public void Uninit(MainServer svr)
        {
            Manager.Uninit();
        }

        /// <summary>
        /// Forwards each sync event to the client as show_sync_pop. The data field is added only
        /// when the event carries one, and the method always returns true.
        /// </summary>
        public bool HandleEvent(Models.SyncEvent evt)
        {
            var rsp = JNode.Create(new {
                syncId   = evt.SyncId,
                type     = evt.Type.ToString(),
                uri      = evt.Uri.ToString(),
                eventBrief   = ToEventBrief(evt),
                eventDetail  = ToEventDetail(evt),
                path     = evt.Path,
                stat     = evt.Stat.Stat,
                message  = evt.Stat.Message
            });
            if (!evt.Data.IsUndefined)
                rsp["data"] = evt.Data;
            Svr.Invoke("show_sync_pop", rsp);
            return true;
        }

        string ToEventBrief(Models.SyncEvent evt)
        {
            return evt.Stat.Stat;
        }

        string ToEventDetail(Models.SyncEvent evt)
        {
            return evt.Stat.Message;
        }

        /// <summary>
        /// Always returns true, because every outcome gets a reply: OK with the result, an XError's
        /// own stat and message, or ERROR_INTERNAL_ERROR for other exceptions.
        /// </summary>
        public bool Service(JsonRequest req, JsonResponse resp)
        {
            try {
                var data = DoService(req.Action, req.Data);
                resp.Done("OK", data);
                return true;

            } catch (XError e) {
                resp.Done(e.Stat, "", e.Message);
                return true;

            } catch (Exception e) {
                resp.Done("ERROR_INTERNAL_ERROR", "", e.Message);
                return true;
            }
        }

        JNode DoService(string name, JNode data)
        {
            switch (name) {
                case "InitSync":            return InitSync(data);
                case "UninitSync":          return UninitSync(data);
                case "AddSync":             return AddSync(data);
                case "ChangeSync":          return ChangeSync(data);
                case "RemoveSync":          return RemoveSync(data);
                case "EnableSync":          return EnableSync(data);
                case "DisableSync":         return DisableSync(data);
                case "ListSyncs":           return ListSyncs(data);
                case "GetSync":             return GetSync(data);
                case "ResumeCurrentSync":   return ResumeCurrentSync(data);
                case "GetRecord":           return GetRecord(data);
                case "ListRecords":         return ListRecords(data);
                case "DeleteRecord":        return DeleteRecord(data);
                default:
                    // Unknown actions become an IPC_NOT_SUPPORTED reply through Service's XError
                    // branch.
                    throw new XError("IPC_NOT_SUPPORTED", "", null);
            }
        }

        /// <summary>
        /// Rebuilds the whole sync setup from the client's config. It registers status messages,
        /// points the API at the configured server with the user's token, and moves the data path
        /// into a subdirectory named after the host. The old manager is then replaced with a new
        /// one started on these settings.
        /// </summary>
        public JNode InitSync(JNode data)
        {
            var Cfg = new SyncSettings();
            Cfg.FromJson(data);

            XStatLang.Init();
            CalviNor.Init(Cfg.Server);
            CalviNor.Agent.Context.Pathable = Cfg.NewPath;
            CalviNor.SetToken(Cfg.User.Token);
            Cfg.Path = XPath.EnableSubDirectory(Cfg.Path, Cfg.Server.Host);
            Manager.Uninit();
            Manager = new SyncManager();
            // The handler is set before Init and Start so events raised from then on reach
            // HandleEvent.
            Manager.Handler = this;
            Manager.Init(Cfg);
            Manager.Start();
            return "";
        }

        public JNode UninitSync(JNode data)
        {
            Manager.Uninit();
            return "";
        }
        

        public JNode AddSync(JNode data)
        {
            var uid = (long)data["uid"];
            var ssv = (long)data["ssv"];
            var path = (string)data["path"];
            var name = (string)data["name"];
            var uri = XUri.Parse((string)data["uri"]);
            var fullpath = (string)data["fullpath"];

            SyncType st;
            // st and sst must parse as SyncType and ScheduleType names; otherwise the Verify fails
            // with the matching LERR code.
            var ok = Enum.TryParse((string)data["st"], out st);
            G.Verify(ok, "LERR_SM_SYNCTYPE_NOTVALID");

            ScheduleType sst;
            ok = Enum.TryParse((string)data["sst"], out sst);
            G.Verify(ok, "LERR_SM_SYNC_SCHEDULE_TYPE_NOTVALID");

            var schedule = Manager.CreateSchedule(path, name, uri, st, sst, ssv, fullpath);
            try {
                Manager.CreateSync(schedule);
            } catch (Exception e) {
                Log.e(e, "AddSync Failed {0} => {1}", uri, path);
                schedule.SetFailed(XResult.Parse(e));
                Manager.CleanSync(schedule);
                Manager.RemoveSchedule(schedule);
                throw;
            }

            return EngineToJson(schedule);
        }

        public JNode RemoveSync(JNode data)
        {
            var syncId = (string)data["syncId"];
            var withUserData = (bool)data["withUserData"];

            var schedule = Manager.GetSchedule(syncId, true);
            // Stored sync data is cleaned only when withUserData is true; the schedule is removed
            // either way.
            if (withUserData)
                Manager.CleanSync(schedule);
            Manager.RemoveSchedule(schedule);
            return "";
        }

        public JNode ChangeSync(JNode data)
        {
            var syncId = (string)data["syncId"];
            var ssv = (long)data["ssv"];
            ScheduleType sst;
            var ok = Enum.TryParse((string)data["sst"], out sst);
            G.Verify(ok, "LERR_SM_SYNC_SCHEDULE_TYPE_NOTVALID");

            var schedule = Manager.GetSchedule(syncId, true);
            schedule.ChangeScheduleType(sst, ssv);
            return "";
        }

        public JNode EnableSync(JNode data)
        {
            var syncId = (string)data["syncId"];

            var schedule = Manager.GetSchedule(syncId, true);
            schedule.Enable();
            return "";
        }

        public JNode DisableSync(JNode data)
        {
            var syncId = (string)data["syncId"];

            var schedule = Manager.GetSchedule(syncId, true);
            schedule.Disable();
            return "";
        }

        public JNode ResumeCurrentSync(JNode data)
        {
            var syncId = (string)data["syncId"];
            var evt = new Message("ss.Resume", null);

            var schedule = Manager.GetSchedule(syncId, true);
            schedule.PostMessage(evt);

            // Blocks this request until the posted resume message is waited out.
            evt.Wait();
            return "";
        }

        public JNode GetSync(JNode data)
        {
            var syncId = (string)data["syncId"];

            var schedule = Manager.GetSchedule(syncId, true);
            return EngineToJson(schedule);
        }

        public JNode ListSyncs(JNode data)
        {
            var ret = JNode.NewArray();
            var lst = Manager.ListSchedules();
            foreach (var schedule in lst) {
                var val = EngineToJson(schedule);
                ret.Add(val);
            }
            return ret;
        }

        public JNode GetRecord(JNode data)
        {
            var syncId = (string)data["syncId"];
            var path = (string)data["path"];

            var schedule = Manager.GetSchedule(syncId, true);
            var rec = schedule.GetRecord(path);
            return RecordToJson(rec);
        }

        public JNode DeleteRecord(JNode data)
        {
            var syncId = (string)data["syncId"];
            var path = (string)data["path"];

            var schedule = Manager.GetSchedule(syncId, true);
            return schedule.DeleteRecord(path);
        }

        /// <summary>
        /// Passes pageIndex and pageSize straight to the schedule and replies with an object
        /// holding total and an items array of records.
        /// </summary>
        public JNode ListRecords(JNode data)
        {
            var ret = JNode.NewObject();
            var syncId = (string) data["syncId"];
            var pageIndex = (long)data["pageIndex"];
            var pageSize = (long) data["pageSize"];
            long total;

            var schedule = Manager.GetSchedule(syncId, true);
            var lst = schedule.ListRecords(pageIndex, pageSize, out total);
            ret["total"] = total;
            var items = ret["items"] = JNode.NewArray();
            foreach (var rec in lst) {
                var val = RecordToJson(rec);
                items.Add(val);
            }
            return ret;
        }

        /// <summary>
        /// Shape of a sync in every reply that returns one; GetSync, AddSync and ListSyncs all use
        /// it, and the client reads id from it.
        /// </summary>
        static JNode EngineToJson(SyncSchedule2 ss)
        {
            var json = JNode.NewObject();
            json["id"] = ss.Id;
            json["path"] = ss.Path;
            json["uri"] = ss.Uri.ToString();
            json["enabled"] = ss.Enabled;
            json["status"] = ss.ToStatus().ToString();
            json["stat"] = ss.Stat.Stat;
            json["message"] = ss.Stat.Message;
            json["st"] = ss.ST.ToString();
            json["ctime"] = ss.CTime;
            json["name"] = ss.Name;
            json["fullpath"] = ss.FullPath;
            json["cfg"] = JNode.Create(ss.Cfg);
            return json;
        }

        static JNode RecordToJson(Models.RecordInfo rec)
        {
            var ret = JNode.NewObject();
            ret["path"] = rec.Path;
            ret["uri"] = rec.Uri.ToString();
            ret["op"] = rec.Op;
            ret["time"] = rec.Time;
            ret["lv"] = rec.LV;
            ret["rv"] = rec.RV;
            ret["stat"] = rec.Stat.Stat;
            ret["message"] = rec.Stat.Message;
            return ret;
        }
    }


    /// <summary>
    /// Registers the display message for each status code before a sync manager is created.
    /// </summary>
    class XStatLang
    {
        public static void Init()
        {
            var l = L.Instance;
            SetupStats(l);
            SetupRecordOps(l);
        }

        static void SetupRecordOps(XLange l)
        {
        }

        static void SetupStats(XLange l)
        {
            l.Set("ERROR_INTERNAL_ERROR", "内部错误");

            l.Set("LERR_ENGINE_TRANSPRTING", "同步引擎正在传输");
            l.Set("LERR_ENGINE_TRANSPRT_FAILED", "同步引擎传输失败");
            l.Set("LERR_ENGINE_EXITED", "同步引擎已经退出");
            l.Set("LERR_ENGINE_ANLYSING", "同步引擎正在分析差异");
            l.Set("LERR_ENGINE_EXISTES", "同步任务已经存在");
            l.Set("LERR_ENGINE_NOT_FOUND", "同步任务未找到");
            l.Set("LERR_ENGINE_DISABLED", "同步任务已经被禁用");
            l.Set("LERR_ENGINE_ENABLED", "同步任务启用中");

            l.Set("LERR_DATA_META_OPEN_FAILED", "配置文件打开失败");
            l.Set("LERR_DATA_ENGINE_PATH_EXISTS", "该路径已经设置为同步");
            l.Set("LERR_DATA_ENGINE_PATH_HAS_PARENT", "父文件夹已经创建过同步");
            l.Set("LERR_DATA_ENGINE_PATH_HAS_CHILD", "该文件夹的子文件夹已经创建过同步");

            l.Set("LERR_DATA_ENGINE_URI_EXISTS", "该云端目录已经创建过同步");
            l.Set("LERR_DATA_ENGINE_URI_HAS_PARENT", "该云端目录有父目录创建过同步");
            l.Set("LERR_DATA_ENGINE_URI_HAS_CHILD", "该云端目录的子目录已经创建过同步");

            l.Set("LERR_DATA_ENGINE_EXISTS", "同步已经存在");
            l.Set("LERR_DATA_ENGINE_NOT_FOUND", "同步不存在");
            l.Set("LERR_DATA_FSID_NOT_MATCHED", "同步ID不匹配");
            l.Set("LERR_DATA_USER_ID_NOT_MATCHED", "是不同用户创建的同步");
            l.Set("LERR_DATA_URI_NOT_MATCHED", "云端文件不一致");
            l.Set("LERR_DATA_META_NOT_FOUND", "同步配置文件丢失");

            l.Set("LERR_LTR_INVALIED_DIRECTORY", "同步中间数据异常：不存在的文件路径。");
            l.Set("LERR_CACHE_FILE_NOT_FOUND", "缓存文件未找到");
            l.Set("LERR_CACHE_FILE_EXISTS", "缓存文件已经存在");
            l.Set("LERR_OPQ_ITEM_EXISTS", "已经存在的操作");
        }
    }
}
