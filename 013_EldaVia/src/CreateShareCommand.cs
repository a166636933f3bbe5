using System;
using System.Collections.Generic;
using System.Linq;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace EldaVia
{
    /// <summary>
    /// Creates a share for paths already on the server, for example the serverpath and gid values
    /// from a query_upload reply. bUpload selects the upload-share action.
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

        public CreateShareCommand(long gid_t, List<string> paths, bool bUpload)
        {

            if (bUpload)
            {
                this.apiName = "create_upload_share";
            }
            else
            {
                this.apiName = "create_share";
            }
            this.gid = gid_t;
            this.server_paths = paths;
        }

        public Result result;
        private long gid;
        private List<string> server_paths;

        public override string encodeJson()
        {
            JArray pathsArray = new JArray();
            // Throws if paths is null; an empty list sends an empty server_paths array.
            foreach (string serverPath in this.server_paths)
            {
                JValue pathsi = new JValue(serverPath);
                pathsArray.Add(pathsi);
            }
            JObject data = new JObject
            (
                new JProperty("gid", gid),
                new JProperty("server_paths", pathsArray)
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

            this.result = JsonConvert.DeserializeObject<CreateShareCommand.Result>(content);
            return true;
        }
    }
}
