/*
 * Builds the request that asks the desktop client to create a share for files already on the
 * server, and parses the reply's share_query_id, which QueryShareCommand then polls. The request
 * goes out through ICommand.postCommand, which calls encodeJson and then decodeJson on the reply.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json.Linq;

namespace AlvoLia
{
    public class CreateShareCommand : ICommand
    {
        public Result result;
       
        private Int64 gid;
        private List<string> server_paths;

        public CreateShareCommand(Int64 gid_t, List<String> paths, bool bUpload)
        {
            // bUpload chooses between the create_upload_share and create_share actions; the rest
            // of the request is the same either way.
            if(bUpload)
                apiName = "create_upload_share";
            else
                apiName = "create_share";

            gid = gid_t;
            server_paths = paths;
        }


        public override string encodeJson()
        {
            JArray paths = new JArray();
            foreach (string name in server_paths)
            {
                JValue path = new JValue(name);
                paths.Add(path);
            }
            // For gid 7 and one path the data is {"gid": 7, "server_paths": ["/a.xlsx"]}; each
            // request draws a fresh random id.
            JObject datajson = new JObject(new JProperty("gid", gid), new JProperty("server_paths", paths));
            string pipeName = Common.GetConfigValue("PipeName");
            Random r = new Random();
            int iCmdId = r.Next();
            return ICommand.encode(pipeName, iCmdId, apiName, datajson);
        }

        public override bool decodeJson(string content)
        {
            // An empty reply counts as failure; malformed JSON throws here, and recevieMsg's catch
            // turns that into false.
            if (content.Length == 0) return false;
            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }

        public class Result : IResult
        {
            public Data data;
            public class Data
            {
                public string share_query_id;
            }
        }
    }
}
