/*
 * Base class for every request to the desktop client: a subclass sets apiName, builds its JSON in
 * encodeJson and parses the reply in decodeJson into its own result field. postCommand performs
 * one exchange over two named pipes. It opens a local server pipe for the reply, writes the
 * request to the client's pipe and reads what the client writes back. Requests are an envelope of
 * from, id, action and an optional data object. Every failure, from an unreachable pipe to a
 * malformed reply, comes back only as false.
 */
using System;
using System.Text;
using Newtonsoft.Json;
using System.IO;
using System.IO.Pipes;
using Newtonsoft.Json.Linq;

namespace AlvoLia
{
    //IPC的通信协议
    public class ICommand
    {
        public static int cmdID = 0;
        public string apiName;

        /// <summary>
        /// Longest wait, 60000 ms or one minute, for the client to connect back with its reply.
        /// </summary>
        private const int reqstTimeout = 60000;
        private const string reqstMethod = "POST";
        private const string reqstContentType = "application/x-www-form-urlencoded"; 

        /// <summary>
        /// The defaults send an empty request and accept any reply; each subclass here overrides
        /// both.
        /// </summary>
        public virtual string encodeJson()
        {
            return "";
        }
        public virtual bool decodeJson(string content)
        {
            return true;
        }

        // Http请求
        public string getURL()
        {
            string ip = Common.GetConfigValue("ServerIp");
            string port = Common.GetConfigValue("ServerPort");
            return "http://" + ip + ":" + port + "/" + apiName;
        }

        public class IResult
        {
            /// <summary>
            /// stat holds one of the HttpErrorDict strings and is what the callers branch on.
            /// </summary>
            public string stat;
            public string from;
            public int id;
            public string action;
        }

        public static string encode(string from, int id, string action)
        {
            // The from value is the same name recevieMsg listens on, for example {"from": ...,
            // "id": 42, "action": "ping"}; JObject.ToString indents its output, so the request
            // text spans several lines.
            JObject json = new JObject
            {
                { "from", "calvinor-excel-x64-process-main-pipe" },
                { "id", id },
                { "action", action },  
            };
            return json.ToString();
        }
        public static string encode(string from, int id, string action, JObject data)
        {
            // Same envelope, with the command's data object nested under data.
            JObject json = new JObject
            {
                { "from", "calvinor-excel-x64-process-main-pipe" },
                { "id", id },
                { "action", action }, 
                { "data", data },
            };
            return json.ToString();

        }

        /// <summary>
        /// Opens the server pipe for the reply before sending, so a quick reply finds it. The reply
        /// is read only if the request was written.
        /// </summary>
        public bool postCommand()
        {
            // The exchange result is the decode result, so true means a reply arrived and
            // decodeJson accepted it.
            if (recevieMsg())
                return true;
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Waits up to reqstTimeout for the client to connect back. Lines are joined without
        /// separators until the client closes the pipe.
        /// </summary>
        private bool recevieMsg()
        {
            try
            {
                // A single-instance, inbound, asynchronous server pipe; while one command is
                // waiting on it, another command cannot create the same pipe, and its exchange
                // fails with false.
                using (NamedPipeServerStream pipeServer = new NamedPipeServerStream("calvinor-excel-x64-process-main-pipe", PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous))
                {
                    IAsyncResult ar = pipeServer.BeginWaitForConnection(null, null);
                    // The request is sent only after the wait has begun; if sending fails the wait
                    // is abandoned, and if no one connects within the timeout the method returns
                    // false.
                    if (!sendMsg() || !ar.AsyncWaitHandle.WaitOne(reqstTimeout))
                        return false;
                    // EndWaitForConnection completes the pending wait before the stream is read.
                    pipeServer.EndWaitForConnection(ar);
                    using (StreamReader sr = new StreamReader(pipeServer))
                    {
                        string content = "";
                        string pipeContent;
                        // JSON strings cannot hold raw line breaks, so joining the lines without
                        // separators still leaves parsable JSON.
                        while ((pipeContent = sr.ReadLine()) != null)
                            content += pipeContent;
                        return decodeJson(content);
                    }
                }
            }
            catch(Exception obj)
            {
                /// 未来可写文件日志，当前未记录任何日志
                return false;
            }
        }

        private bool sendMsg()
        {
            string strCalvinorPipeName = Common.GetConfigValue("PipeCalvinorName");
            using (NamedPipeClientStream pipeClient = new NamedPipeClientStream(".", strCalvinorPipeName, PipeDirection.Out))
            {
                try
                {
                    // A 1 ms connect timeout makes a missing client fail at once: the
                    // TimeoutException lands in the catch and gives false, which
                    // UploadAttachmentsTaskFunc reads as the client not running.
                    pipeClient.Connect(1);
                    if (pipeClient.IsConnected)
                    {
                        using (StreamWriter sw = new StreamWriter(pipeClient))
                        {
                            string json = encodeJson();
                            // The UTF-8 round trip leaves a well-formed string unchanged; the
                            // StreamWriter's default UTF-8 encoding produces the bytes on the
                            // pipe, and WriteLine adds a trailing line break.
                            byte[] byteJson = Encoding.UTF8.GetBytes(json);
                            char[] charJson = Encoding.UTF8.GetChars(byteJson);
                            sw.WriteLine(charJson);
                            sw.Flush();
                            sw.Close();

                            return true;
                        }
                    }
                    return false;
                }
                catch (Exception )
                {
                    // 没有log
                    return false;
                }
            }
        }
    }
}
