// Stand-in for the cloud disk client (Nano.Xapi.Netdisk.CalviNor); its server is the folder
// $CALVINOR_DISK/<host> (the system's temp folder/calvinor-disk when CALVINOR_DISK is unset).
using System;
using System.Collections.Generic;
using System.IO;
using Nano.Xapi.Netdisk.Protocal;

namespace Nano.Xapi.Netdisk
{
    public class ServerConfig
    {
        public string Host;
        public uint Port;
        public string Protocal;
        public Dictionary<string, string> Headers;
    }

    public class XContext
    {
        public bool Pathable;
        public string Root;
        public string Token;
    }

    public class XAgent
    {
        public XContext Context { get; }
        public FileApi file { get; }
        public FsApi fs { get; }

        public XAgent(string root)
        {
            Context = new XContext { Root = root };
            file = new FileApi(Context);
            fs = new FsApi(Context);
        }
    }

    public static class CalviNor
    {
        public static XAgent Agent { get; private set; }
        public static XUfaApi ufa { get; } = new XUfaApi();
        public static AuthApi auth { get { return new AuthApi(Agent.Context); } }
        public static UserApi user { get { return new UserApi(Agent.Context); } }

        public static void Init(ServerConfig config)
        {
            var disks = Environment.GetEnvironmentVariable("CALVINOR_DISK");
            Agent = new XAgent(Path.Combine(string.IsNullOrEmpty(disks) ? Path.Combine(Path.GetTempPath(), "calvinor-disk") : disks, config.Host));
        }

        public static void SetToken(string token)
        {
            Agent.Context.Token = token;
        }
    }
}
