using Nano.Json;
using System;
using System.Collections.Concurrent;
using System.IO;
using System.IO.Pipes;
using System.Threading;
using Sync.IPC.Pipe;


namespace Sync.IPC.Pipe
{
    /// <summary>
    /// Calls the endpoint ServerName; its replies come back to the caller's own endpoint ReplyTo,
    /// whose handler passes them to Handle.
    /// </summary>
    public class IPCManager
    {
        public string ServerName { get; private set; }
        public string ReplyTo { get; private set; }

        ConcurrentDictionary<string, Waiter> m_waiters = new ConcurrentDictionary<string, Waiter>();

        class Waiter
        {
            public ManualResetEvent Event = new ManualResetEvent(false);
            public JNode Reply;
        }

        public IPCManager(string server, string replyTo)
        {
            ServerName = server;
            ReplyTo = replyTo;
        }

        /// <summary>
        /// Sends the request and blocks until its reply, which goes to callback. An endpoint that
        /// can't be reached answers {c: "IPC_NOT_CONNECTED"}; on a timeout the callback does not run.
        /// </summary>
        public void Invoke(string action, JNode data, Action<JNode> callback = null, int timeout = 5000)
        {
            var id = Guid.NewGuid().ToString();
            var waiter = m_waiters[id] = new Waiter();
            try {
                var req = JNode.Create(new { from = ReplyTo, id, action, data = data.IsUndefined ? JNode.Null : data });
                JNode ret;
                if (!IPCProtocol.Send(ServerName, req.Dump(), timeout))
                    ret = JNode.Create(new { c = "IPC_NOT_CONNECTED" });
                else if (waiter.Event.WaitOne(timeout))
                    ret = waiter.Reply;
                else
                    return;
                if (callback != null)
                    callback(ret);
            } finally {
                m_waiters.TryRemove(id, out waiter);
            }
        }

        /// <summary>
        /// Takes a reply to one of this manager's calls; anything else is left to other handlers.
        /// </summary>
        public bool Handle(JNode json)
        {
            Waiter waiter;
            if (!json["id"].IsText || !m_waiters.TryGetValue((string)json["id"], out waiter))
                return false;
            waiter.Reply = json;
            waiter.Event.Set();
            return true;
        }
    }


    public static class IPCProtocol
    {
        /// <summary>
        /// Reads a request {from, id, action, data} received by the endpoint name.
        /// </summary>
        public static IPCResponse MakeResponse(string name, string data)
        {
            return new IPCResponse(name, JNode.Parse(data));
        }

        internal static bool Send(string pipeName, string text, int timeout)
        {
            try {
                using (var pipe = new NamedPipeClientStream(".", pipeName, PipeDirection.Out)) {
                    pipe.Connect(timeout);
                    using (var writer = new StreamWriter(pipe))
                        writer.Write(text);
                }
                return true;
            } catch (Exception) {
                return false;
            }
        }
    }
}


namespace Sync.IPC
{
    /// <summary>
    /// A received request; Resopnse answers it.
    /// </summary>
    public class IPCResponse
    {
        public string Server { get; private set; }
        public JNode Request { get; private set; }
        public string Name { get { return (string)Request["action"]; } }
        public JNode Data { get { return Request["data"]; } }

        public IPCResponse(string server, JNode request)
        {
            Server = server;
            Request = request;
        }

        /// <summary>
        /// Answers {from, id, action, c, d, m} to the endpoint named in the request's "from".
        /// </summary>
        public bool Resopnse(string stat, JNode data, string msg = "")
        {
            var rsp = JNode.Create(new { from = Server, id = (string)Request["id"], action = Name, c = stat, d = data.IsUndefined ? JNode.Null : data, m = msg });
            return IPCProtocol.Send((string)Request["from"], rsp.Dump(), 5000);
        }
    }
}
