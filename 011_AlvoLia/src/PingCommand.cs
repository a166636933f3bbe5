/*
 * A ping request with no data object, sent before each upload to learn whether the desktop client
 * answers; a reply whose stat is OK means the client is up.
 */
using System;
using Newtonsoft.Json.Linq;

namespace AlvoLia
{
    public class PingCommand:ICommand
    {
        public Result result;
        public PingCommand()
        {
            apiName="ping";
        }
        public override string encodeJson()
        {
            Random r = new Random();
            string pipeName = Common.GetConfigValue("PipeName");
            int iCmdId = r.Next();
            return ICommand.encode(pipeName, iCmdId, apiName);
        }
        public override bool decodeJson(string content)
        {
            // An empty reply fails the ping, and so does a malformed one, through recevieMsg's
            // catch.
            if (content.Length == 0) return false;
            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }
        
        public class Result : IResult
        {
            public Data data;
            public class Data
            {
               public string randstr { get; set; }
            }
        }
    }
}
