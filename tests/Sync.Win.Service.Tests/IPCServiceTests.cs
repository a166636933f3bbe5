using System;
using Nano.Json;
using Sync.IPC;
using Xunit;

namespace Sync.Win.Service.Tests
{
    /// <summary>
    /// The older named-pipe IPC layer (Sync.IPC.Pipe) as IPCService joins it.
    /// </summary>
    public class IPCServiceTests
    {
        class EchoRouter : IRouter
        {
            public bool Handle(IPCResponse resp)
            {
                return resp.Resopnse("OK", resp.Data);
            }
        }

        [Fact]
        public void OnlyTheFirstInstanceServesAndOthersInvokeIt()
        {
            var name = "sync-win-test-" + Guid.NewGuid();
            var first = new IPCService();
            var second = new IPCService();
            first.Init(name, name + "-outer", name + "-a", new EchoRouter());
            second.Init(name, name + "-outer", name + "-b", new EchoRouter());
            try {
                Assert.True(first.Start());
                Assert.False(second.Start());

                JNode reply = JNode.Undefined;
                second.Invoke("echo", JNode.Create(new { text = "hello" }), x => reply = x);
                Assert.Equal("OK", (string)reply["c"]);
                Assert.Equal("hello", (string)reply["d"]["text"]);

                second.Request("echo", "x", x => reply = x, 500);
                Assert.Equal("IPC_NOT_CONNECTED", (string)reply["c"]);
            } finally {
                first.Uninit();
                second.Uninit();
            }
        }
    }
}
