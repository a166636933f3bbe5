/*
 * Plain data holders: FileList keeps the Action entries whose Name paths CreateUpLoadCommand sends
 * to the client.
 */
using System;
using System.Collections.Generic;

namespace CalvinorPPTPlugin_x64
{
    public class Action
    {
        public string Name { get; set; }
        public string Size { get; set; }
        public string Link { get; set; }
    }
    /*查询的所有文件*/
    public class FileList
    {
        public List<Action> Actions = new List<Action>();
    }

}
