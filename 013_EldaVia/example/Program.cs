using System;
using System.IO;
using System.Linq;
using System.Threading;

namespace EldaVia.Example
{
    /// <summary>
    /// Pings the desktop client, uploads the files named on the command line (with --share, as an
    /// upload that is shared), waits until they are done and prints their share link.
    /// </summary>
    class Program
    {
        static int Main(string[] args)
        {
            bool share = args.Contains("--share");
            PingCommand ping = new PingCommand();
            if (!ping.postCommand())
            {
                Console.WriteLine("ping: no answer from the client");
                return 1;
            }
            Console.WriteLine("ping: " + ping.result.stat);

            FileList files = new FileList();
            foreach (string path in args.Where(a => a != "--share"))
                files.Actions.Add(new Action { Name = Path.GetFullPath(path) });
            CreateUpLoadCommand upload = new CreateUpLoadCommand(files, share);
            if (!upload.postCommand() || upload.result.stat != HttpErrorDict.OK)
            {
                Console.WriteLine(upload.apiName + ": " + (upload.result == null ? "no answer" : upload.result.stat));
                if (upload.result != null && upload.result.stat == HttpErrorDict.ERR_CLIENT_NOT_LOGINED)
                    new ShowMainWinCommand().postCommand();
                return 1;
            }
            Console.WriteLine(upload.apiName + ": " + upload.result.data.upload_id);

            QueryUpLoadCommand query;
            do
            {
                Thread.Sleep(1000);
                query = new QueryUpLoadCommand(upload.result.data.upload_id);
            }
            while (query.postCommand() && query.result.stat == HttpErrorDict.OK
                && query.result.data.uploads.Any(u => u.status != (int)QueryUpLoadCommand.UploadStatus.STAT_DONE && u.status != (int)QueryUpLoadCommand.UploadStatus.STAT_ERROR));
            Console.WriteLine(query.apiName + ": " + query.result.stat);
            if (query.result.data == null)
                return 1;
            foreach (QueryUpLoadCommand.Result.Data.UploadFileInfo file in query.result.data.uploads)
                Console.WriteLine("  " + file.path + " -> " + file.serverpath + " (status " + file.status + ", gid " + file.gid + ")");

            var done = query.result.data.uploads.Where(u => u.status == (int)QueryUpLoadCommand.UploadStatus.STAT_DONE).ToList();
            CreateShareCommand createShare = new CreateShareCommand(done.Select(u => u.gid).FirstOrDefault(), done.Select(u => u.serverpath).ToList(), share);
            if (!createShare.postCommand() || createShare.result.stat != HttpErrorDict.OK)
                return 1;
            QueryShareCommand queryShare = new QueryShareCommand(createShare.result.data.share_query_id);
            queryShare.postCommand();
            Console.WriteLine(createShare.apiName + ", " + queryShare.apiName + ": " + queryShare.result.stat);
            if (queryShare.result.stat != HttpErrorDict.OK)
                return 1;
            Console.WriteLine(Common.GetLinks(queryShare.result.data.url, queryShare.result.data.passwd, queryShare.result.data.expire_time));
            return 0;
        }
    }
}
