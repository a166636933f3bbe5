using Calvinor.Common;
using Calvinor.Office;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.IO;

namespace Calvinor
{
    /// <summary>
    /// The monitor's start. Talks with its peer, the desktop client, in JSON lines
    /// {"name": ..., "data": {...}} on standard input and output; end of input stops the watch.
    /// </summary>
    class Program
    {
        static void Main(string[] args)
        {
            Run(Console.In, Console.Out);
        }

        public static void Run(TextReader input, TextWriter output)
        {
            OfficeManager manager = new OfficeManager();
            // Init also starts the polling thread.
            manager.Init((id, path) => Send(output, ServerName.FILE_CLOSED, new JObject { ["id"] = id, ["path"] = path }));
            string line;
            while ((line = input.ReadLine()) != null)
            {
                JObject message = JObject.Parse(line);
                JObject data = (JObject)message["data"];
                string name = (string)message["name"];
                if (name == ServerName.OPEN_FILE)
                {
                    bool stat = manager.AddPath((string)data["id"], (string)data["path"], (bool?)data["readOnly"] ?? false, out JObject ret);
                    Send(output, ServerName.OPEN_FILE_RET, new JObject { ["stat"] = stat, ["data"] = ret });
                }
                else if (name == ServerName.CHECK_FILE_OPEN)
                {
                    bool stat = manager.CheckFileIsOpen((string)data["path"], (string)data["info"]);
                    Send(output, ServerName.CHECK_FILE_OPEN_RET, new JObject { ["stat"] = stat, ["path"] = data["path"] });
                }
                else if (name == ServerName.FILE_CLOSED_RET)
                    manager.RemovePath((string)data["id"], (string)data["path"], false);
            }
            manager.Stop();
        }

        static void Send(TextWriter output, string name, JObject data)
        {
            string line = new JObject { ["name"] = name, ["data"] = data }.ToString(Formatting.None);
            lock (output)
            {
                output.WriteLine(line);
                output.Flush();
            }
        }
    }
}
