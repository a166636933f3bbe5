using System;
using System.Linq;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace EldaVia
{
    /// <summary>
    /// Asks the client to bring its main window forward; the reply has only the common fields.
    /// </summary>
    public class ShowMainWinCommand : ICommand
    {
        public class Result : IResult
        {
            
        }

        public Result result;

        public ShowMainWinCommand()
        {
            this.apiName = "show_main_win";
        }

        public override string encodeJson()
        {
            string from = Common.GetConfigValue("PipeName");
            int id = new Random().Next();
            string jsonContent = ICommand.encode(from,id,this.apiName);
            return jsonContent;
        }

        public override bool decodeJson(string content)
        {
            if (content.Length == 0)
            {
                return false;
            }
           
            // Empty reply gives false and leaves result unchanged; otherwise only
            // stat/from/id/action are filled.
            this.result = JsonConvert.DeserializeObject<ShowMainWinCommand.Result>(content);
            return true;
        }
    }
}
