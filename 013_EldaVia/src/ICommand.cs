using System;
using System.Linq;
using System.IO;
using System.IO.Pipes;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Windows.Forms;

namespace EldaVia
{
    /// <summary>
    /// Base for one pipe round trip: send the request JSON on the client's pipe, then accept its
    /// reply on a fixed local pipe. Subclasses supply apiName, encodeJson and decodeJson.
    /// </summary>
    public class ICommand
    {
        public class IResult
        {
            public string stat;
            public string from;
            public int id;
            public string action;
        }

        public static int cmdID = 0;


        public string apiName;

        private const int reqstTimeout = 60000;
        private const string reqstMethod = "POST";
        private const string reqstContentType = "application/x-www-form-urlencoded";

        public virtual string encodeJson()
        {
            string jsonContent = "";
            return jsonContent;
        }

        public virtual bool decodeJson(string content)
        {
            return true;
        }


        public string getURL()
        {


            string serverIp = Common.GetConfigValue("ServerIp");

            string serverPort = Common.GetConfigValue("ServerPort");

           

            return "http://" + serverIp + ":"
             + serverPort + "/" + apiName;
        }

        /// <summary>
        /// The from argument is ignored; the reply pipe name is written in so the client answers on
        /// the same pipe that recevieMsg listens on.
        /// </summary>
        public static string encode(string from, int id,string action)
        {
            JObject reqData = new JObject();
            // Must equal the pipe name opened in recevieMsg, or the reply has nowhere to go.
            reqData["from"] = "calvinor-outlook-x64-process-main-pipe";
            reqData["id"] = id;
            reqData["action"] = action;
            return reqData.ToString();
        }

        public static string encode(string from, int id, string action, JObject data)
        {
            JObject reqData = new JObject();
            reqData["from"] = "calvinor-outlook-x64-process-main-pipe";
            reqData["id"] = id;
            reqData["action"] = action;
            reqData["data"] = data;
            return reqData.ToString();
        }

        /// <summary>
        /// Listening starts before the send, so a quick reply finds the pipe; any failure in either
        /// step gives false.
        /// </summary>
        public bool postCommand()
        {
            if (!this.recevieMsg())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Waits up to reqstTimeout for the client to connect back, then reads until the client
        /// closes its end. Any exception, including malformed JSON thrown by decodeJson, gives
        /// false.
        /// </summary>
        private bool recevieMsg()
        {
            string readMessage;
            try
            {
                // 打开命名管道，接收数据
                using (NamedPipeServerStream pipeServer = new NamedPipeServerStream("calvinor-outlook-x64-process-main-pipe", PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous))
                {
                    // 等待客户端连接
                    IAsyncResult ar = pipeServer.BeginWaitForConnection(null, null);
                    if (!this.sendMsg() || !ar.AsyncWaitHandle.WaitOne(reqstTimeout))
                        return false;
                    pipeServer.EndWaitForConnection(ar);
                    // 读取接收到的消息
                    using (StreamReader reader = new StreamReader(pipeServer))
                    {
                        readMessage = "";
                        string line;
                        while ((line = reader.ReadLine()) != null)
                        {
                           
                            // Lines are joined without separators, which still gives valid JSON
                            // because line breaks between tokens are only whitespace.
                            readMessage += line;
                        }

                        return this.decodeJson(readMessage);

                    }
                    
                }
            
            }
            catch (Exception)
            {

               
                return false;
            }
            

            
        }
        /// <summary>
        /// Pipe name comes from config; if the key is missing, the name is empty and the resulting
        /// exception gives false.
        /// </summary>
        private bool sendMsg()
        {

            string pipeName = Common.GetConfigValue("PipeCalvinorName");
            using (NamedPipeClientStream pipeClient = new NamedPipeClientStream(".", pipeName, PipeDirection.Out))
            {
                try
                {
                    // 连接到管道服务器
                    pipeClient.Connect(1);
                    if (pipeClient.IsConnected)
                    {
                        // 打开命名管道，发送数据
                        
                        using (StreamWriter writer = new StreamWriter(pipeClient))
                        {

                            string jsonContent = this.encodeJson();
                            writer.WriteLine(jsonContent);
                            writer.Flush();
                            
                            writer.Close();
                            return true;
                        }
                    }
                    else
                    {
                        return false;
                    }
                    
                }
                catch (Exception ex)
                {

                    return false;

                }
            }
        }
    }
}
