// Stand-in for the desktop client's side for the sync service: it starts Sync.Win.Service.exe, takes the service's calls on a Jstp server of its own and sends it actions, each a JSON {action, data}.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using Nano.Json;
using Sync.IPC.Jstp;

namespace DesktopClient
{
    public class ServiceSide : IJstpService
    {
        public JstpServer Server;
        public string ServiceName;
        public Process ServiceProcess;
        public readonly List<JNode> Pops = new List<JNode>();
        public readonly ManualResetEvent Created = new ManualResetEvent(false);
        public readonly ManualResetEvent Destroyed = new ManualResetEvent(false);

        /// <summary>
        /// DesktopClient.exe service SERVICE_EXE pipes|tcp FOLDER [ACTION_JSON ...]; further actions come one a line on
        /// stdin, and its end stops the service.
        /// </summary>
        public static int Run(string[] args)
        {
            var side = new ServiceSide();
            if (!side.Start(args[0], args[1], args[2]))
                return 1;
            for (var i = 3; i < args.Length; i++)
                side.Send(args[i]);
            for (var line = Console.ReadLine(); line != null; line = Console.ReadLine())
            {
                if (line.Trim() != "")
                    side.Send(line);
            }
            return side.Stop();
        }

        /// <summary>
        /// Serves under a name of its own (a pipe, or 127.0.0.1:10001 for tcp), starts the service with that name and
        /// waits for its on_service_create.
        /// </summary>
        public bool Start(string exe, string type, string folder, int timeout = 60000)
        {
            var name = type == "pipes" ? "desktop-client-" + Guid.NewGuid() : "127.0.0.1:10001";
            Server = new JstpServer(name, type == "pipes" ? JstpType.Pipe : JstpType.Tcp);
            Server.AddService(this);
            Server.Init();
            Server.Start(4);
            var info = new ProcessStartInfo(System.IO.Path.GetFullPath(exe), string.Format("start {0} {1} \"{2}\"", type, name, folder));
            info.UseShellExecute = false;
            info.RedirectStandardInput = true;
            ServiceProcess = Process.Start(info);
            for (var waited = 0; !Created.WaitOne(100); waited += 100)
            {
                if (ServiceProcess.HasExited || waited > timeout)
                {
                    Console.WriteLine("the service did not announce itself");
                    Stop();
                    return false;
                }
            }
            return true;
        }

        public JNode Send(string json)
        {
            var request = JNode.Parse(json);
            var reply = Server.Invoke(ServiceName, (string)request["action"], request["data"], 120000);
            Console.WriteLine("reply " + request["action"] + " " + reply.Dump());
            return reply;
        }

        /// <summary>
        /// Sends exit and waits for the service to end; its exit code.
        /// </summary>
        public int Stop()
        {
            try
            {
                ServiceProcess.StandardInput.WriteLine("exit");
                ServiceProcess.StandardInput.Flush();
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }
            ServiceProcess.WaitForExit();
            Server.Uninit();
            return ServiceProcess.ExitCode;
        }

        public bool Service(JsonRequest req, JsonResponse resp)
        {
            Console.WriteLine(req.Action + " " + req.Data.Dump());
            switch (req.Action)
            {
                case "on_service_create":
                    ServiceName = (string)req.Data;
                    Created.Set();
                    break;
                case "on_service_destory":
                    Destroyed.Set();
                    break;
                case "show_sync_pop":
                    lock (Pops)
                        Pops.Add(req.Data);
                    break;
                default:
                    return false;
            }
            resp.Done("OK", "");
            return true;
        }
    }
}
