/*
 * A show_main_win request with no data, sent when an upload finds the user logged out so the
 * desktop client brings up its main window. Its Result adds nothing to the base fields, so only
 * stat can be read from it.
 */
using System;

namespace AlvoLia
{
    public class ShowMainWinCommand :ICommand
    {
        public Result result;
        public ShowMainWinCommand()
        {
            apiName = "show_main_win";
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
            if (content.Length == 0) return false;
            result = Newtonsoft.Json.JsonConvert.DeserializeObject<Result>(content);
            return true;
        }

        public class Result : IResult
        {
            public Result()
            {

            }
        }
    }
}
