// Stand-in for the desktop client's side for the Office add-ins: requests come as JSON on its named pipe; an upload puts the files on the cloud disk (stubs/Netdisk) through its own calls, a share is a link to files on it; each reply goes to the request's own pipe.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using Microsoft.Win32;
using Nano.Xapi;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Api;
using Nano.Xapi.Netdisk.Model;
using Newtonsoft.Json.Linq;

namespace DesktopClient
{
    public class AddinSide
    {
        public const string PipeName = "calvinor-client-main-pipe";

        /// <summary>
        /// The space the uploads go to, as the sync names it (gid:0).
        /// </summary>
        const long Space = 0;
        readonly bool LoggedIn;
        readonly bool install;

        readonly Dictionary<string, JArray> uploads = new Dictionary<string, JArray>();
        readonly Dictionary<string, JObject> shares = new Dictionary<string, JObject>();

        /// <summary>
        /// As the client's setup does: its folder becomes InstallPath under HKLM\SOFTWARE\[Wow6432Node\]Calvinor, where the add-ins look for it.
        /// </summary>
        void Install()
        {
            string key = Environment.Is64BitOperatingSystem ? @"SOFTWARE\Wow6432Node\Calvinor" : @"SOFTWARE\Calvinor";
            using (RegistryKey setup = Registry.LocalMachine.CreateSubKey(key))
                setup.SetValue("InstallPath", AppDomain.CurrentDomain.BaseDirectory);
            Console.WriteLine(@"HKLM\" + key + " InstallPath=" + AppDomain.CurrentDomain.BaseDirectory);
        }

        public AddinSide(string[] args)
        {
            // The cloud disk of the host named first (127.0.0.1, the add-ins' ServerIp, when none): $CALVINOR_DISK/<host>.
            CalviNor.Init(new ServerConfig { Host = args.FirstOrDefault(a => !a.StartsWith("--")) ?? "127.0.0.1" });
            LoggedIn = !args.Contains("--not-logged-in");
            install = args.Contains("--install");
        }

        /// <summary>
        /// Serves one request after another until the process ends; with --install, only installs.
        /// </summary>
        public void Run()
        {
            if (install)
            {
                Install();
                return;
            }
            NamedPipeServerStream server = new NamedPipeServerStream(PipeName, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances);
            Console.WriteLine("add-in side on pipe " + PipeName + ", disk " + CalviNor.Agent.Context.Root);
            while (true)
            {
                JObject request;
                server.WaitForConnection();
                // The next request may come at once and an add-in gives the pipe 1 ms, so the next
                // instance listens before this one is read.
                using (NamedPipeServerStream current = server)
                {
                    server = new NamedPipeServerStream(PipeName, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances);
                    request = JObject.Parse(new StreamReader(current).ReadToEnd());
                }
                JObject reply = new JObject { { "from", PipeName }, { "id", request["id"] }, { "action", request["action"] } };
                try
                {
                    reply["stat"] = Handle((string)request["action"], request["data"] as JObject ?? new JObject(), reply);
                }
                catch (Exception e)
                {
                    reply["stat"] = "ERR_SERVER_EXCEPTION";
                    Console.WriteLine(e.Message);
                }
                Console.WriteLine(request.ToString(Newtonsoft.Json.Formatting.None) + " -> " + reply.ToString(Newtonsoft.Json.Formatting.None));
                try
                {
                    // The add-in opens its pipe only once its request is sent, so the reply waits for it.
                    using (NamedPipeClientStream client = new NamedPipeClientStream(".", (string)request["from"], PipeDirection.Out))
                    {
                        client.Connect(5000);
                        using (StreamWriter writer = new StreamWriter(client))
                            writer.WriteLine(reply.ToString(Newtonsoft.Json.Formatting.None));
                    }
                }
                catch (Exception e)
                {
                    Console.WriteLine("no reply to " + request["from"] + ": " + e.Message);
                }
            }
        }

        string Handle(string action, JObject data, JObject reply)
        {
            if (action == "ping")
            {
                reply["data"] = new JObject { { "randstr", Guid.NewGuid().ToString("N") } };
                return "OK";
            }
            if (action == "show_main_win")
                return "OK";
            if (!LoggedIn)
                return "ERR_CLIENT_NOT_LOGINED";
            switch (action)
            {
                case "create_upload":
                case "create_upload_and_share":
                    string uploadId = Guid.NewGuid().ToString("N");
                    uploads[uploadId] = new JArray(data["src_paths"].Select(path => Upload((string)path)));
                    reply["data"] = new JObject { { "upload_id", uploadId } };
                    return "OK";
                case "query_upload":
                    if (!uploads.ContainsKey((string)data["upload_id"]))
                        return "ERR_UPLOAD_ID_NOT_FOUND";
                    reply["data"] = new JObject { { "uploads", uploads[(string)data["upload_id"]] } };
                    return "OK";
                case "create_share":
                case "create_upload_share":
                    string shareId = Guid.NewGuid().ToString("N");
                    NdFsInfoResponse[] items = data["server_paths"].Select(p => CalviNor.Agent.fs.InfoByPath((long)data["gid"], (string)p)).ToArray();
                    // A share made from an upload is open; one made on its own gets a password. One file's link is its content.
                    shares[shareId] = !items.Any() || !items.All(i => i.Succeeded) ? null : new JObject
                    {
                        { "url", new Uri(items.Length == 1 ? Path.Combine(CalviNor.Agent.Context.Root, "blobs", items[0].Item.Stor) : CalviNor.Agent.Context.Root).AbsoluteUri },
                        { "passwd", action == "create_share" ? new Random().Next(1000, 10000).ToString() : "" },
                        { "expire_time", DateTime.Now.AddDays(7).ToString("yyyy-MM-dd HH:mm:ss") }
                    };
                    reply["data"] = new JObject { { "share_query_id", shareId } };
                    return "OK";
                case "query_share":
                    if (!shares.ContainsKey((string)data["share_query_id"]))
                        return "ERR_SHARE_ID_NOT_FOUND";
                    if (shares[(string)data["share_query_id"]] == null)
                        return "ERR_SHARE_FAILED";
                    reply["data"] = shares[(string)data["share_query_id"]];
                    return "OK";
            }
            return "ERR_NOT_SUPPORTED";
        }

        /// <summary>
        /// Uploads the file to the top of the disk as the sync does, part by part: status 5 (done) with its server path, or 4 (error).
        /// </summary>
        JObject Upload(string path)
        {
            JObject file = new JObject { { "path", path }, { "gid", Space } };
            try
            {
                Content content = new Content { Data = File.ReadAllBytes(path) };
                string serverPath = "/" + Path.GetFileName(path);
                List<NdRequestUploadPartInfo> parts = XUfa.MakeAllParts(content.Data.Length, XDisk.PartSize, content.OnReadPart);
                NdRequestUploadResponse rsp = CalviNor.Agent.fs.RequestUploadByPath(Space, serverPath, true, true, content.Data.Length, XDisk.Now, XDisk.Now, parts, false);
                if (rsp.Succeeded && !rsp.Existed)
                    rsp.Stat = CalviNor.Agent.fs.CommitUploadByPath(Space, serverPath, true, true, content.Data.Length, rsp.UploadId, XDisk.Now, XDisk.Now,
                        parts.Select((p, i) => CalviNor.ufa.UploadPart(rsp.Nodes[0].Addr, rsp.UploadId, i, p.Size, p.Size, p.Sha1, content).CommitId).ToList(), false).Stat;
                if (!rsp.Succeeded)
                    throw new IOException(rsp.Stat + " " + path);
                file["status"] = 5;
                file["serverpath"] = serverPath;
            }
            catch (Exception e)
            {
                file["status"] = 4;
                Console.WriteLine(e.Message);
            }
            return file;
        }

        class Content : XUfa.IUploadPartDelegate
        {
            public byte[] Data;

            public int OnReadPart(int index, int pos, int length, byte[] buffer, int offset)
            {
                Array.Copy(Data, (long)index * XDisk.PartSize + pos, buffer, offset, length);
                return length;
            }

            public void OnProgress(int index, int pos)
            {
            }
        }
    }
}
