/*
 * Polling request for a share created through CreateShareCommand. It carries the share_query_id,
 * and once the share is ready the reply gives url, passwd and expire_time, which
 * CreateShareLinkHandle joins into one link.
 */
using System;
using Newtonsoft.Json.Linq;

namespace AlvoLia
{
    public class QueryShareCommand : ICommand
    {
        public Result result;
        private string share_query_id;
        //构造器
        public QueryShareCommand(String shareID)
        {
            apiName = "query_share";
            share_query_id = shareID;
        }


        public override string encodeJson()
        {
            // The data is just {"share_query_id": id}, and a new random request id is drawn for
            // each poll.
            JObject datajson = new JObject(new JProperty("share_query_id", share_query_id));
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
                public string url;
                public string passwd;
                public string expire_time;
            }
        }
    }
}
