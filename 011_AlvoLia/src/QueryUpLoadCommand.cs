/*
 * Polling request for an upload started by CreateUpLoadCommand, sent with its upload_id. The reply
 * lists each file with a numeric status, and adds a server path and gid once that file is done.
 */
using System;
using Newtonsoft.Json.Linq;

namespace AlvoLia
{
    public class QueryUpLoadCommand : ICommand
    {
        public Result result;
        private string upload_id;
        //构造器
        public QueryUpLoadCommand(String uploadID)
        {
            apiName = "query_upload";
            upload_id = uploadID;
        }


        public override string encodeJson()
        {
            JObject datajson = new JObject(new JProperty("upload_id", upload_id));
            string pipeName = Common.GetConfigValue("PipeName");
            Random r = new Random();
            int iCmdId = r.Next();
            return ICommand.encode(pipeName, iCmdId, apiName, datajson);
        }
        public override bool decodeJson(string content)
        {
            if (content.Length == 0) return false;
            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }

        public class Result : IResult
        {
            public Data data;
            public class Data
            {
                /// <summary>
                /// UploadFileHandle matches these numeric status codes against UploadStatus by
                /// casting the enum values to int.
                /// </summary>
                public UploadFileInfo[] uploads;
               
                public struct UploadFileInfo
                {
                    public String path;
                    public int status;
                    public String serverpath;
                    public long gid;
                };
            }
        }
        /// <summary>
        /// The codes are not contiguous, and a code missing here, such as 2, falls to the default
        /// error branch in UploadFileHandle. Queueing, running, paused and the 100 to 102 codes
        /// mean still pending; 5 means done; 3, 4 and 20 end the upload.
        /// </summary>
        public enum UploadStatus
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
            STAT_COMMIT = 102,
        };
    }
}
