using System;
using System.Linq;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace EldaVia
{
    /// <summary>
    /// Polls one upload by the upload_id from CreateUpLoadCommand; the reply lists per-file status,
    /// server path and gid.
    /// </summary>
    public class QueryUpLoadCommand : ICommand
    {
        /// <summary>
        /// Values below 100 come from the client; 100 and above are for local use only. Members are
        /// not in numeric order, so the values count, not their position.
        /// </summary>
        public enum UploadStatus
        {
            STAT_QUEUEING = 0,	//0	排队中
            STAT_RUNING = 1, 	//1	正在运行
            STAT_ERROR = 4,	//4 出错状态
            STAT_DONE = 5,	    //5 完成
            STAT_DEL = 3,   //删除
            STAT_NO_ACCESS = 20,
            STAT_PAUSED = 6, //6
            /*以下为本地状态*/
            STAT_PREPARE = 100,
            STAT_REQUEST = 101,
            STAT_COMMIT = 102
        
        }
        public class Result : IResult
        {
            public class Data
            {
                public struct  UploadFileInfo
                {
                    public string path;
                    /// <summary>
                    /// Raw int matching UploadStatus; cast it before comparing.
                    /// </summary>
                    public int status;
                    public string serverpath;
                    public long gid;
                }
                public UploadFileInfo[] uploads;
            }

            

            public Data data;
        }

        public Result result;
        private string upload_id;
        public QueryUpLoadCommand(string uploadID)
        {
            this.apiName = "query_upload";
            this.upload_id = uploadID;
        }

        public override string encodeJson()
        {
            JObject data = new JObject
            (
                new JProperty("upload_id", upload_id)
            );
            string from = Common.GetConfigValue("PipeName");
            int id = new Random().Next();
            string jsonContent = ICommand.encode(from, id, this.apiName, data);
            return jsonContent;
        }

        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
            {
                return false;
            }

            this.result = JsonConvert.DeserializeObject<QueryUpLoadCommand.Result>(content);
            return true;
        }
    }
}
