/*
 * Builds the create_upload request that hands local file paths to the desktop client, and parses
 * the upload_id it returns, which QueryUpLoadCommand then polls.
 */
using System;
using Newtonsoft.Json.Linq;

namespace AlvoLia
{
    public class CreateUpLoadCommand : ICommand
    {
        public Result result;

        public FileList filelist;
        public CreateUpLoadCommand(FileList ls)
        {
            apiName = "create_upload";
            filelist = ls;
        }

        public override string encodeJson()
        {
            JArray paths  = new JArray();
                  
            // Each action's Name becomes one source path, so the single-workbook upload sends a
            // one-element src_paths array.
            foreach(Action act in filelist.Actions)
            {
                JValue path = new JValue(act .Name);
                paths.Add(path);
            }
            JObject datajson = new JObject(new JProperty("src_paths", paths));
            string pipeName = Common.GetConfigValue("PipeName");
            Random r = new Random();
            int iCmdId = r.Next();
            return ICommand.encode(pipeName, iCmdId, apiName, datajson);
        }
        public override bool decodeJson(string content)
        {
            // An empty reply is a failure; otherwise stat and upload_id are filled in from the
            // reply.
            if (content.Length == 0) return false;
            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }

        
        public class Result : IResult
        {
            public Data data;
            public class Data
            {
                public string upload_id { get; set; }
            }
        }
    }
}
