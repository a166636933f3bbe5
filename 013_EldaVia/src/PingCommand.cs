using System;
using System.Linq;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace EldaVia
{
    /// <summary>
    /// Liveness check; the reply carries a randstr value and no request data.
    /// </summary>
    public class PingCommand: ICommand
    {
        public class Result :IResult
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
            this.apiName = "ping";
        }

        public override string encodeJson()
        {
            string from = Common.GetConfigValue("PipeName");
            // Each call seeds a fresh Random, so two commands built in the same clock tick can get
            // the same id.
            int id = new Random().Next();
            string jsonContent = ICommand.encode(from, id, this.apiName);
            return jsonContent;
        }

        public override bool decodeJson(string content)
        {
            if(content.Length==0)
            {
                return false;
            }

            

            // Result is set only on a non-empty reply; check result.stat against HttpErrorDict
            // before trusting data.
            this.result =  JsonConvert.DeserializeObject<PingCommand.Result>(content);
            return true;
        }
    }
}
