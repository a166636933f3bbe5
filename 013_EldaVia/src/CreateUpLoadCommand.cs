using System;
using System.Linq;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace EldaVia
{
    /// <summary>
    /// Starts an upload of the local files in a FileList; isShare selects the variant that also
    /// creates a share. The reply gives an upload_id to poll with QueryUpLoadCommand.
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

        public CreateUpLoadCommand(FileList ls, bool isShare)
        {
            if (isShare)
            {
                this.apiName = "create_upload_and_share";
            }
            else
            {
                this.apiName = "create_upload";
            }
            this.filelist = ls;
        }

        public Result result;
        public FileList filelist;


        public override string encodeJson()
        {
            JArray pathsArray = new JArray();
            // Each Action's Name is sent as a source path, so Name must hold a full local path. An
            // empty list sends an empty src_paths array.
            foreach (Action attchment in this.filelist.Actions)
            {
                JValue pathsi = new JValue(attchment.Name);
                pathsArray.Add(pathsi);
            }
            JObject data = new JObject
            (
                new JProperty("src_paths", pathsArray)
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

            this.result = JsonConvert.DeserializeObject<CreateUpLoadCommand.Result>(content);
            return true;
        }
    }
}
