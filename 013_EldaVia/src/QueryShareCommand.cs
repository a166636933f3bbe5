using System;
using System.Linq;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace EldaVia
{
    /// <summary>
    /// Polls a share by the share_query_id from CreateShareCommand until the link, password and
    /// expiry come back.
    /// </summary>
    public class QueryShareCommand : ICommand
    {
        public class Result : IResult
        {
            public class Data
            {
                public string url;
                public string passwd;
                /// <summary>
                /// Kept as the client's text and passed to Common.GetLinks unparsed.
                /// </summary>
                public string expire_time;
            }

            public Data data;
        }

        public Result result;
        private string share_query_id;
        public QueryShareCommand(string shareID)
        {
            this.apiName = "query_share";
            this.share_query_id = shareID;
        }

        public override string encodeJson()
        {
            JObject data = new JObject
            (
                new JProperty("share_query_id", share_query_id)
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

            this.result = JsonConvert.DeserializeObject<QueryShareCommand.Result>(content);
            return true;
        }
    }
}
