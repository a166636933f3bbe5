/*
 * Carries request and reply messages to the local client over named pipes. Each ICommand subclass
 * sets apiName, builds its JSON request in encodeJson and parses the reply into its own result
 * field in decodeJson. postCommand opens an inbound server pipe, writes the request to the
 * client's pipe named by the PipeCalvinorName setting, waits for the client to connect back, reads
 * the reply until the stream ends and hands it to decodeJson. Callers check postCommand's return
 * before reading result and then branch on result.stat, whose values are collected in
 * HttpErrorDict.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Newtonsoft.Json.Linq;
using System.IO;
using System.IO.Pipes;

namespace CalvinorPPTPlugin_x64
{
    /// <summary>
    /// The text values the client puts in stat; the callers compare against string literals with
    /// the same text.
    /// </summary>
    public class HttpErrorDict
    {

        public const string OK = "OK";
        public const string ERR_CLIENT_NOT_LOGINED = "ERR_CLIENT_NOT_LOGINED";
        public const string ERR_SERVER_EXCEPTION = "ERR_SERVER_EXCEPTION";
        public const string ERR_UI_BUSY = "ERR_UI_BUSY";
        public const string ERR_UPLOAD_ID_NOT_FOUND = "ERR_UPLOAD_ID_NOT_FOUND";
        public const string ERR_SHARE_ID_NOT_FOUND = "ERR_SHARE_ID_NOT_FOUND";
        public const string ERR_UPLOAD_CANCEL = "ERR_UPLOAD_CANCEL";
        public const string ERR_SHARE_CANCEL = "ERR_SHARE_CANCEL";
        public const string ERR_UPLOAD_NOT_DONE = "ERR_UPLOAD_NOT_DONE";
        public const string ERR_SHARE_NOT_DONE = "ERR_SHARE_NOT_DONE";  //正在生成外链
        public const string ERR_SHARE_NOT_CHOOSE = "ERR_SHARE_NOT_CHOOSE";  //whether default upload
        public const string ERR_UPLOAD_FAILED = "ERR_UPLOAD_FAILED";
        public const string ERR_SHARE_FAILED = "ERR_SHARE_FAILED";



    }

    /// <summary>
    /// Base for pipe commands: subclasses override encodeJson and decodeJson, while the base
    /// supplies an empty request and a decode that always succeeds.
    /// </summary>
    public class ICommand
    {

        /// <summary>
        /// Set by each subclass constructor; it becomes the action field of the request and the
        /// last path part in getURL.
        /// </summary>
        public string apiName;
        /// <summary>
        /// Upper bound on how long recevieMsg waits for the client to connect back to the reply
        /// pipe.
        /// </summary>
        private const int reqstTimeout = 60000; //ms
        private const string reqstMethod = "POST";
        private const string reqstContentType = "application/x-www-form-urlencoded";
        static public int cmdID = 0;

        public virtual string encodeJson()
        {
            return "";
        }

        public virtual bool decodeJson(string content)
        {
            return true;
        }

        /// <summary>
        /// Fields shared by every reply; Json.NET fills them by matching JSON property names to
        /// these field names.
        /// </summary>
        public class IResult
        {
            public string stat;
            public string from;
            public Int32 id;
            public string action;
        }

        /// <summary>
        /// Joins the scheme, the ServerIp and ServerPort settings and apiName; a missing key
        /// appears as an empty part in the result.
        /// </summary>
        public string getURL()
        {

            string strServerIP = Common.GetConfigValue("ServerIp");
            string strServerPort = Common.GetConfigValue("ServerPort");
            string uri = "http://" + strServerIP + ":" + strServerPort + "/" + apiName;

            return uri;

        }

        /// <summary>
        /// Builds the request envelope; the from field is always the fixed name that recevieMsg
        /// creates its server pipe with, and id is the caller's value.
        /// </summary>
        public static string encode(string from, int id, string action)
        {

            JObject jsonContent = new JObject
            {
                { "from", "calvinor-ppt-x64-process-main-pipe" },
                { "id", id },
                { "action", action }
            };
            return jsonContent.ToString();
        }

        /// <summary>
        /// Same envelope with an extra data object that carries the command's arguments.
        /// </summary>
        public static string encode(string from, int id, string action, JObject data)
        {

            JObject jsonContent = new JObject
            {
                { "from", "calvinor-ppt-x64-process-main-pipe" },
                { "id", id },
                { "action",  action},
                {"data",data}
            };
            return jsonContent.ToString();
        }


        public bool postCommand()
        {
            // The reply pipe is opened before the send, so a quick answer from the client finds it.
            return recevieMsg();
        }

        /// <summary>
        /// Reads lines until the client closes its end and joins them with no separator, so a
        /// multi-line JSON reply arrives as one string, and decodeJson then decides the return
        /// value. A failed send, a connection that does not arrive in time, or any exception gives
        /// false.
        /// </summary>
        private bool recevieMsg()
        {
            try
            {
                // The wait for the client to connect is limited by reqstTimeout. Only one instance
                // is allowed, so two requests at once in this process cannot both wait here.
                using (NamedPipeServerStream pipeServer = new NamedPipeServerStream("calvinor-ppt-x64-process-main-pipe", PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous))
                {
                    IAsyncResult ar = pipeServer.BeginWaitForConnection(null, null);
                    if (!sendMsg() || !ar.AsyncWaitHandle.WaitOne(reqstTimeout))
                        return false;
                    // Completes the connection that was started above; reached only after the wait
                    // handle has been signalled.
                    pipeServer.EndWaitForConnection(ar);
                    using (StreamReader sr = new StreamReader(pipeServer))
                    {
                        string rsMsg = "";
                        string temp;
                        while ((temp = sr.ReadLine()) != null)
                        {
                            rsMsg += temp;
                        }
                        return decodeJson(rsMsg);
                    }
                }
            }
            catch (Exception)
            {
                return false;
            }


        }

        /// <summary>
        /// Connects as a client to the pipe named by PipeCalvinorName with a 1 ms timeout, so if
        /// the client is not listening right then the connect throws and the send fails at once.
        /// The request is written as one UTF-8 line, and closing the writer also closes the pipe
        /// end, which tells the client the request is complete.
        /// </summary>
        private bool sendMsg()
        {
            string rPipeName = Common.GetConfigValue("PipeCalvinorName");
            using (NamedPipeClientStream pipeClient = new NamedPipeClientStream(".", rPipeName, PipeDirection.Out))
            {
                // Connect to the pipe or wait until the pipe is available.         
                try
                {
                    pipeClient.Connect(1);
                    if (pipeClient.IsConnected)
                    {

                        using (StreamWriter sw = new StreamWriter(pipeClient))
                        {
                            string reqEncode = encodeJson();
                            byte[] reqEncodeBytes = Encoding.UTF8.GetBytes(reqEncode);
                            Char[] charArray = Encoding.UTF8.GetChars(reqEncodeBytes);

                            sw.WriteLine(charArray);
                            sw.Flush();
                            sw.Close();
                            return true;
                        }
                    }
                    return false;
                }

                catch (Exception)
                {
                    return false;
                }
            }
        }






    }

    /// <summary>
    /// Liveness check run before each upload; the reply's stat must be OK for the upload to go
    /// ahead.
    /// </summary>
    public class PingCommand : ICommand
    {

        public class Result : IResult
        {
            public class Data
            {
                public string randstr { get; set; }
            }
            public Data data;
        }
        public Result result;
        public PingCommand()
        {
            apiName = "ping";
        }

        /// <summary>
        /// Random.Next gives a non-negative int that becomes the request id; a new Random is
        /// created for each request.
        /// </summary>
        public override string encodeJson()
        {
            string rPipeName = Common.GetConfigValue("PipeName");
            Random ran = new Random();
            int randKey = ran.Next();

            return encode(rPipeName, randKey, apiName);

        }

        /// <summary>
        /// An empty reply is a failure; otherwise the JSON is deserialized into result and true is
        /// returned, and malformed JSON throws, which recevieMsg turns into false.
        /// </summary>
        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
                return false;

            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }




    }

    /// <summary>
    /// Asks the client to bring up its main window; the reply carries only the common fields.
    /// </summary>
    public class ShowMainWinCommand : ICommand
    {

        public class Result : IResult
        {

        }
        public Result result;
        public ShowMainWinCommand()
        {
            apiName = "show_main_win";
        }

        public override string encodeJson()
        {
            string rPipeName = Common.GetConfigValue("PipeName");
            Random ran = new Random();
            int randKey = ran.Next();

            return encode(rPipeName, randKey, apiName);

        }

        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
                return false;

            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }




    }

    /// <summary>
    /// Starts an upload of the listed local files; the upload_id in the reply's data is what
    /// QueryUpLoadCommand then polls.
    /// </summary>
    public class CreateUpLoadCommand : ICommand
    {

        public class Result : IResult
        {
            public class Data
            {
                public string upload_id { get; set; }
            }
            public Data data;
        }
        public Result result;
        public FileList filelist;
        public CreateUpLoadCommand(FileList ls)
        {
            apiName = "create_upload";
            filelist = ls;
        }

        /// <summary>
        /// Sends data as an object with src_paths, an array holding each Action.Name in list order;
        /// an empty list sends an empty array.
        /// </summary>
        public override string encodeJson()
        {

            JArray arrArgument = new JArray();
            foreach (Action i in filelist.Actions)
            {
                JValue jSrcPath = new JValue(i.Name);
                arrArgument.Add(jSrcPath);
            }

            JObject joData = new JObject(
               new JProperty("src_paths", arrArgument)
            );

            string rPipeName = Common.GetConfigValue("PipeName");
            Random ran = new Random();
            int randKey = ran.Next();

            return encode(rPipeName, randKey, apiName, joData);

        }

        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
                return false;

            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);

            return true;
        }



    }

    /// <summary>
    /// Polls the state of an upload that CreateUpLoadCommand started, identified by its upload_id.
    /// </summary>
    public class QueryUpLoadCommand : ICommand
    {

        public class Result : IResult
        {
            public class Data
            {
                /// <summary>
                /// One entry per file; status holds an UploadStatus value as a plain int, which is
                /// why UploadFileHandle casts the enum members in its switch.
                /// </summary>
                public struct UploadFileInfo
                {
                    public string path;
                    public Int32 status;
                    public string serverpath;
                    public Int64 gid;
                };
                public UploadFileInfo[] uploads;
            }
            public Data data;
        }


        /// <summary>
        /// Values as the client sends them; they are not consecutive, so compare against the named
        /// members rather than ranges.
        /// </summary>
        public enum UploadStatus : int
        {
            STAT_QUEUEING = 0,
            STAT_RUNING = 1,
            STAT_ERROR = 4,
            STAT_DONE = 5,
            STAT_DEL = 3,
            STAT_NO_ACCESS = 20,
            STAT_PAUSED = 6,
            STAT_PREPARE = 100,
            STAT_REQUEST = 101,
            STAT_COMMIT = 102
        }


        public Result result;
        private string upload_id;
        public QueryUpLoadCommand(string uploadID)
        {
            apiName = "query_upload";
            upload_id = uploadID;
        }

        public override string encodeJson()
        {

            JObject joData = new JObject(
                new JProperty("upload_id", this.upload_id)
            );
            string rPipeName = Common.GetConfigValue("PipeName");
            Random ran = new Random();
            int randKey = ran.Next();
            return encode(rPipeName, randKey, apiName, joData);

        }

        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
                return false;

            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }



    }

    /// <summary>
    /// Requests share links for uploaded server paths under a gid; a true flag selects
    /// create_upload_share and false selects create_share.
    /// </summary>
    public class CreateShareCommand : ICommand
    {

        public class Result : IResult
        {
            public class Data
            {
                public string share_query_id;
            }
            public Data data;
        }
        public Result result;
        private Int64 gid;
        private List<string> server_paths;
        public CreateShareCommand(Int64 gid_t, List<string> paths, bool bUpload)
        {
            if (bUpload)
                apiName = "create_upload_share";
            else
                apiName = "create_share";

            gid = gid_t;
            server_paths = paths;
        }

        /// <summary>
        /// Sends data with gid as a JSON number and server_paths as an array of strings in list
        /// order.
        /// </summary>
        public override string encodeJson()
        {
            JArray arrArgument = new JArray();
            foreach (string i in this.server_paths)
            {
                JValue jSrcPath = new JValue(i);
                arrArgument.Add(jSrcPath);
            }
            JObject joData = new JObject(
                new JProperty("gid", this.gid),
                new JProperty("server_paths", arrArgument)
            );
            string rPipeName = Common.GetConfigValue("PipeName");
            Random ran = new Random();
            int randKey = ran.Next();
            return encode(rPipeName, randKey, apiName, joData);

        }

        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
                return false;

            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }



    }

    /// <summary>
    /// Polls a share request by share_query_id; on OK, data holds the url, passwd and expire_time
    /// that GetLinks joins.
    /// </summary>
    public class QueryShareCommand : ICommand
    {

        public class Result : IResult
        {
            public class Data
            {
                public string url;
                public string passwd;
                public string expire_time;
            }
            public Data data;
        }
        public Result result;
        private string share_query_id;
        public QueryShareCommand(string shareID)
        {
            apiName = "query_share";
            share_query_id = shareID;
        }

        public override string encodeJson()
        {

            JObject joData = new JObject(
                new JProperty("share_query_id", this.share_query_id)
            );
            string rPipeName = Common.GetConfigValue("PipeName");
            Random ran = new Random();
            int randKey = ran.Next();
            return encode(rPipeName, randKey, apiName, joData);

        }

        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
                return false;

            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }



    }
}
