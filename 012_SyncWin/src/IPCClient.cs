/*
 * Runs a sync service as a child process and talks to it over named local channels. Init opens two
 * GUID-named listeners and logs in to the netdisk API to build the InitSync configuration. Start
 * then launches the child, which calls back with on_service_create carrying its own service name;
 * that callback creates m_poster and sends InitSync. Invoke only works after that callback, and
 * the required order is Init, Start, Invoke, Stop, Uninit. Stop ends the child by writing "exit"
 * to its standard input.
 */
using Nano.Ext.Logs;
using Nano.Json;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;
using Sync.Cores;
using Sync.IPC;
using Sync.IPC.Pipe;
using Sync.Common;
using Sync.Common.Test;
using Sync.Models;
using System;
using System.Collections.Generic;
using System.Diagnostics;



namespace Sync.Win
{
    class IPCClient
    {
        string ServerPath;
        string ServerName;
        string ClientName;
        /// <summary>
        /// Listen name for m_receiver, also passed to IPCManager as the reply channel for requests
        /// sent through m_poster.
        /// </summary>
        string ClientReciverName;
        LocalServer m_receiver;
        LocalServer m_server;
        IPCManager m_poster;
        Process Process;

        ServerConfig Svr;
        JNode Config;

        public void Init()
        {
            // Init must not run twice on one instance without Uninit in between.
            Assert.IsNull(m_receiver);
            // Fresh GUIDs keep both channel names unique to this client instance.
            ClientName = Guid.NewGuid().ToString();
            ClientReciverName = Guid.NewGuid().ToString();

            // m_server takes the service's lifecycle calls (on_service_create /
            // on_service_destory); its name is the one passed to the child process.
            m_server = new LocalServer();
            m_server.Register(OnService);
            m_server.AsyncListen(ClientName);

            // Messages arriving here are handed to m_poster in OnReceive, so this listener depends
            // on on_service_create having run.
            m_receiver = new LocalServer();
            m_receiver.Register(OnReceive);
            m_receiver.AsyncListen(ClientReciverName);



            var user = "demo_user";
            var pwd = "<password>";
            // Svr is kept so Test can read the host when it computes the sync id.
            var svr = Svr = new ServerConfig
            {
                Host = "192.168.1.224",
                Port = 80,
                Protocal = "http",
                Headers = new Dictionary<string, string> { },
            };

            // Payload later sent with InitSync; the block below adds token, id and nickname to its
            // user node.
            Config = JNode.Create(new
            {
                path = "./abc-sync",
                server = new
                {
                    host = svr.Host,
                    port = (int)svr.Port,
                    protocol = svr.Protocal,
                    headers = new
                    {

                    },
                },
                user = new
                {
                    name = user,
                    password = pwd,
                },
            });

            {
                // Each API response is checked with G.Verify before its fields are copied into
                // Config.
                CalviNor.Init(svr);
                var rsp = CalviNor.auth.NameLogin(user, pwd);
                G.Verify(rsp.Stat, rsp.Message);
                var jt = Config["user"];
                jt["token"] = rsp.Token;

                // The token is set before the user-info request so that call carries it.
                CalviNor.SetToken(rsp.Token);
                {
                    var rsp2 = CalviNor.user.GetUserInfo();
                    G.Verify(rsp2.Stat, rsp2.Message);
                    jt["id"] = rsp2.Uid;
                    jt["nickname"] = rsp2.NickName;
                }
            }
        }

        public bool Start(string path, string cmd, string data)
        {
            ServerPath = path;
            Process = new Process();
            Process.StartInfo.FileName = path; ;
            Process.StartInfo.Arguments = string.Format("{0} {1}", cmd, data);
            Process.StartInfo.UseShellExecute = false;
            // Standard input is redirected because Stop shuts the child down by writing "exit" to
            // it.
            Process.StartInfo.RedirectStandardInput = true;
            Process.StartInfo.RedirectStandardOutput = true;
            Process.StartInfo.RedirectStandardError = true;
            Process.StartInfo.CreateNoWindow = true;
            bool started = Process.Start();
            if (started) {
                // Reading output and error asynchronously drains the redirected streams so the
                // child does not block on full pipe buffers.
                Process.BeginOutputReadLine();
                Process.BeginErrorReadLine();
            }
            return started;
        }

        /// <summary>
        /// Blocks with no timeout until the child exits and returns its exit code; returns 0 when
        /// no process was started.
        /// </summary>
        public int Stop()
        {
            if (Process != null) {
                Process.StandardInput.WriteLine("exit");
                Process.StandardInput.Flush();
                Process.WaitForExit();
                int exitCode = Process.ExitCode;
                Process.Dispose();
                Process = null;
                return exitCode;

            } else {
                return 0;
            }
        }

        public void Uninit()
        {
            // Stop must have run first, because Stop is what clears Process.
            Assert.IsNull(Process);
            if (m_receiver != null) {
                m_receiver.Close();
                m_receiver = null;
            }

            if (m_server != null) {
                m_server.Close();
                m_server = null;
            }
        }

        public bool OnReceive(string txt)
        {
            var json = JNode.Parse(txt);
            if (m_poster.Handle(json)) {
                return true;
            }
            return false;
        }


        /// <summary>
        /// Handles the child's lifecycle calls. Unknown names and exceptions return false, and
        /// exceptions are logged.
        /// </summary>
        bool OnService(string data)
        {
            try { 
                var rsp = IPCProtocol.MakeResponse(ClientName, data);
                switch (rsp.Name) {
                    case "on_service_create": {
                            // The child's own service name arrives as the request data and becomes
                            // the target for every later Invoke.
                            ServerName = (string)rsp.Data;
                            m_poster = new IPCManager(ServerName, ClientReciverName);
                            // OK is sent before InitSync, so the child is not left waiting on this
                            // reply while it handles the InitSync request.
                            rsp.Resopnse("OK", "");

                            InitSync();
                        }
                        return true;

                    case "on_service_destory": {
                            UninitSync();
                            rsp.Resopnse("OK", "");
                        }
                        return true;

                }

            } catch (Exception e) {
                Log.e(e, "OnSevice");
            }
            return false;
        }


        /// <summary>
        /// Returns the reply node if the callback has set ret by the time m_poster.Invoke returns;
        /// otherwise the caller gets the INTERNAL_ERROR default.
        /// </summary>
        public JNode Invoke(string action, JNode data)
        {
            JNode ret = JNode.Create(new { c = "INTERNAL_ERROR", d = "Unknown Error" });
            m_poster.Invoke(action, data, x => {
                ret = x;
                Log.d("Invoke:{0}", x);
            });
            return ret;
        }

        public void InitSync()
        {
            Assert.IsTrue(Invoke("InitSync", Config)["c"] == "OK");
        }

        public void UninitSync()
        {
            var rsp = Invoke("UninitSync", "");
        }



        /// <summary>
        /// Manual check: start the service, wait for Enter, then fetch the sync derived from uid,
        /// path and host, or add a download sync if it is missing. It waits for Enter again before
        /// stopping and uninitialising.
        /// </summary>
        public static void Test()
        {
            var svr = @"Sync.Win.Service.exe";
            var ipc = new IPCClient();
            ipc.Init();

            var user = ipc.Config["user"];
            var ret = ipc.Start(svr, "start", ipc.ClientName);
            Assert.IsTrue(ret);

            Console.WriteLine("started");
            Console.ReadLine();


            var uid = (long)user["id"];
            var syncPath = XPath.GetFullPath("./test-disk");
            var host = ipc.Svr.Host;
            var syncUri = XUri.Create("gid", 0, "/abc-sync");
            var syncId = SyncManager.GenSyncId(uid, syncPath, host);


            var rsp2 = ipc.Invoke("GetSync", JNode.Create(new { syncId }));
            if (rsp2["c"] == "OK") {
                Assert.AreEqual((string)rsp2["d"]["id"], syncId, true);
            } else {
                var rsp1 = ipc.Invoke("AddSync", JNode.Create(new {
                    uid, path = syncPath, uri = syncUri.ToString(), st = SyncType.Down.ToString(), only_on_no_sync = true
                }));
                Assert.AreEqual((string)rsp1["c"], "OK", false);
                Assert.AreEqual((string)rsp1["d"]["id"], syncId, true);
            }

            Console.ReadLine();

            Console.WriteLine("stop ---------------");
            ipc.Stop();
            Console.WriteLine("stop xxxxxxxxxxxxxxxxxxxx");
            ipc.Uninit();
            Console.WriteLine("stop 000000000000000000000");
        }
    }
}
