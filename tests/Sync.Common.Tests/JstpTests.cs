using System;
using System.Diagnostics;
using System.Linq;
using System.Net.NetworkInformation;
using System.Threading;
using Nano.Ext.Error;
using Nano.Json;
using Sync.IPC.Jstp;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Sync.Common.Tests
{
    public class JstpTests
    {
        class EchoService : IJstpService
        {
            public JNode Posted;
            public ManualResetEvent PostedEvent = new ManualResetEvent(false);

            public bool Service(JsonRequest req, JsonResponse resp)
            {
                if (req.Action == "echo")
                    resp.Done("OK", req.Data);
                else if (req.Action == "note")
                {
                    Posted = req.Data;
                    PostedEvent.Set();
                }
                else
                    return false;
                return true;
            }
        }

        static JstpServer Serve(string name, JstpType type, IJstpService service = null)
        {
            var server = new JstpServer(name, type);
            if (service != null)
                server.AddService(service);
            server.Init();
            server.Start(2);
            // a TCP server binds on its own thread: wait until its port listens
            var sw = Stopwatch.StartNew();
            while (type == JstpType.Sockets && sw.ElapsedMilliseconds < 10000
                && !IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Any(e => e.Port == int.Parse(name.Split(':')[1])))
                Thread.Sleep(50);
            return server;
        }

        [Theory]
        [InlineData(JstpType.Pipes, "sync-test-server", "sync-test-client")]
        [InlineData(JstpType.Sockets, "127.0.0.1:47311", "127.0.0.1:47312")]
        public void ServerAnswersInvokeAndTakesPostedMessages(JstpType type, string serverName, string clientName)
        {
            var service = new EchoService();
            var server = Serve(serverName, type, service);
            var client = Serve(clientName, type);
            try
            {
                var resp = client.Invoke(server.Name, "echo", JNode.Create(new { text = "hello" }), 10000);
                Assert.Equal("OK", (string)resp["stat"]);
                Assert.Equal("hello", (string)resp["data"]["text"]);

                resp = client.Invoke(server.Name, "unknown", "x", 10000);
                Assert.Equal(JstpStat.JSTP_ERR_FORBIDEN, (string)resp["stat"]);

                client.PostMessage(server.Name, "note", "one way", 10000);
                Assert.True(service.PostedEvent.WaitOne(10000));
                Assert.Equal("one way", (string)service.Posted);
            }
            finally
            {
                client.Uninit();
                server.Uninit();
            }
        }

        [Fact]
        public void TcpCarriesALongMessageWhole()
        {
            var server = Serve("127.0.0.1:47313", JstpType.Sockets, new EchoService());
            var client = Serve("127.0.0.1:47314", JstpType.Sockets);
            try
            {
                var text = new string('x', 1 << 20);
                var resp = client.Invoke(server.Name, "echo", JNode.Create(new { text }), 10000);
                Assert.Equal(text, (string)resp["data"]["text"]);
            }
            finally
            {
                client.Uninit();
                server.Uninit();
            }
        }

        [Fact]
        public void InvokeToAnAbsentHostTimesOut()
        {
            var client = Serve("sync-test-lonely", JstpType.Pipes);
            try
            {
                var err = Assert.Throws<XError>(() => client.Invoke("sync-test-nobody", "echo", "x", 1000));
                Assert.Equal(JstpStat.JSTP_ERR_CONNECTION_TIMEOUT, err.Stat);
            }
            finally
            {
                client.Uninit();
            }
        }
    }
}
