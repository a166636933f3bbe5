using Nano.Ext.Logs;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Threading.Tasks;


namespace Sync.IPC.Pipe
{
    /// <summary>
    /// Named-pipe endpoint: every connection carries one text message, which the registered
    /// handlers get in turn until one returns true.
    /// </summary>
    public class LocalServer
    {
        List<Func<string, bool>> m_handlers = new List<Func<string, bool>>();
        NamedPipeServerStream m_pipe;

        public void Register(Func<string, bool> handler)
        {
            m_handlers.Add(handler);
        }

        public void AsyncListen(string name)
        {
            m_pipe = new NamedPipeServerStream(name, PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
            Task.Factory.StartNew(Loop, m_pipe);
        }

        public void Close()
        {
            var pipe = m_pipe;
            m_pipe = null;
            if (pipe != null)
                pipe.Dispose();
        }

        void Loop(object o)
        {
            var pipe = (NamedPipeServerStream)o;
            while (m_pipe == pipe) {
                string data;
                try {
                    pipe.EndWaitForConnection(pipe.BeginWaitForConnection(null, null));
                    data = new StreamReader(pipe).ReadToEnd();
                    pipe.Disconnect();
                } catch (Exception e) {
                    // Close disposes the pipe, which ends the wait with an error.
                    if (m_pipe == pipe)
                        Log.w(e, "[LocalServer] Receive failed");
                    continue;
                }
                // Handlers run apart from the loop, so one that waits for a reply on this
                // endpoint does not block it.
                Task.Factory.StartNew(() => Dispatch(data));
            }
        }

        void Dispatch(string data)
        {
            try {
                foreach (var handler in m_handlers.ToArray()) {
                    if (handler(data))
                        return;
                }
            } catch (Exception e) {
                Log.e(e, "[LocalServer] Handle failed: {0}", data);
            }
        }
    }
}
