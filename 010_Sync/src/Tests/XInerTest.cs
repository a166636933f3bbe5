/*
 * Drives end-to-end checks against a live server. Prepare builds settings and logs in. Each test
 * then builds a sync manager and creates a two-way interval schedule between the local folder
 * ./data/test-upload and remote /b. It finishes by posting one operation for test.zip to the
 * schedule's queue.
 */
using System;
using System.IO;

using Sync.Common;
using Sync.Common.Test;
using Sync.Cores;
using Sync.Engines;
using Sync.Engines.Impls;
using Sync.Models;

using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;

namespace Sync.Tests
{
    public class XInerTest
    {
        /// <summary>
        /// Returns settings only after a successful name login. The token is set on the client and
        /// the user's Id is fetched, because both tests pass that Id to Data.Init.
        /// </summary>
        public static SyncSettings Prepare()
        {
            SyncSettings options = new SyncSettings();
            options.Path = "./data/meta";
            options.RfsType = DataType.Normal;
            options.LfsType = DataType.Normal;

            options.Server = new ServerConfig();
            options.Server.Host = "192.168.1.224";
            options.Server.Port = 80;
            options.Server.Protocal = "http";

            options.User = new UserInfo();
            options.User.Name = "testuser";
            options.User.Password = "<password>";

            Nano.Xapi.Netdisk.CalviNor.Init(options.Server);

            NdLoginResponse response = CalviNor.auth.NameLogin(options.User.Name, options.User.Password);
            Assert.IsTrue(response.Succeeded);
            CalviNor.SetToken(response.Token);

            NdGetUserInfoResponse u = CalviNor.user.GetUserInfo();
            options.User.Id = u.Uid;
            return options;
        }
        public static void TestTransport()
        {
            SyncSettings options = Prepare();
            SyncManager session = new SyncManager();
            // Both tests initialize in the same order: first the manager, then its data store with
            // the user Id and metadata path, then transports.
            session.Init(options);
            session.Data.Init(options.User.Id, options.Path);
            session.Transports.Init();

            XUri uri = XUri.Create("gid", 0, "/b");
            String name = "b";
            SyncSchedule2 schedule = session.CreateSchedule("./data/test-upload", name, uri, SyncType.Both, ScheduleType.Interval, 5000);
            session.CreateSync(schedule);
            SyncEngine engine = schedule.Engine;
            SyncOpq opq = engine.Opq as SyncOpq;
            {
                FileInfo fi = new FileInfo("./data/test-upload/test.zip");
                // ft holds the file's UTC last write time in the sync time format.
                long ft = Sync.Common.XTime.ToTimeValue(fi.LastWriteTimeUtc);
                XUri furi = XUri.Create("gid", 0, "/b/test.zip");
                //save local op
                OpInfo lop = opq.Create("./test.zip", OpType.Upload, XResult.OK, furi, ft, 0);
                // The op path ./test.zip is relative to the schedule's local root, so it names
                // ./data/test-upload/test.zip, and its remote counterpart is /b/test.zip under /b.
                opq.Post(lop);
            }
        }
        public static void TestDownload()
        {
            SyncSettings options = Prepare();
            SyncManager session = new SyncManager();
            session.Init(options);
            session.Data.Init(options.User.Id, options.Path);
            session.Transports.Init();

            XUri uri = XUri.Create("gid", 0, "/b");
            String name = "b";
            SyncSchedule2 schedule = session.CreateSchedule("./data/test-upload", name, uri, SyncType.Both, ScheduleType.Interval, 5000);
            session.CreateSync(schedule);
            SyncEngine engine = schedule.Engine;
            SyncOpq opq = engine.Opq as SyncOpq;

            XUri furi = XUri.Create("gid", 0, "/b/test.zip");
            // The download is built from the remote file's current info, fetched through the
            // engine's remote file system.
            RFileInfo rfi = engine.Rfs.GetInfo(furi);
            OpInfo lop = opq.CreateDownload("./test.zip", rfi, null);
            opq.Post(lop);
        }
    }
}
