/*
 * Tests XmlSyncStore, which keeps one sync folder's metadata in meta.dat inside the folder's
 * hidden sync directory. Every case starts and ends with ./data/test removed, so Open fails until
 * Create has run. Unlike the JSON-database store, a failed Open here is recorded as
 * LERR_DATA_STORE_OPEN_FAILED in Stat.Stat instead of being raised. Each case shares one
 * DataManager and one LocalDataFile across several store instances, so a store created and closed
 * by one instance is opened by the next.
 */
using Sync.Common;
using Sync.Common.Test;
using Sync.Database.Xml;

namespace Sync.Database.Tests.Impls
{
    class XmlSyncStore_Test : TestClass
    {

        protected override object OnBeginCase(string name)
        {

            // Deletes any earlier store so the first Open in each case meets a missing file.
            XPath.DeleteDirectory("./data/test", true);

            return base.OnBeginCase(name);
        }

        protected override void OnAfterCase(string name, object ctx)
        {
            // Clears the tree after the case so the next case again starts with no store.
            XPath.DeleteDirectory("./data/test", true);

            base.OnAfterCase(name, ctx);
        }


        [TestFunc(null, false)]
        void TestCreate(object ctx)
        {
            var dm = new DataManager();
            var syncRoot = "./data/test";
            var dbPath = "./data/test/.calvinor-sync";
            var db = new LocalDataFile("./data/test/.calvinor-sync/meta.dat");
            var ss = new XmlSyncStore(dm, db, syncRoot, dbPath);
            var fsId = "DFF0290B-3BCA-4E06-B8E0-87D4AB0E35D5";
            var gvId = 1L;
            var primary = XUri.Create("gid", 0, "/D00");

            // This Create takes an extra string argument, "Both", between the file-set id and the
            // numeric id.
            ss.Create(fsId, "Both", gvId, primary);

            ss.Close();
        }

        [TestFunc(null, false)]
        void TestOpen(object ctx)
        {
            var dm = new DataManager();
            var syncRoot = "./data/test";
            var fsId = "DFF0290B-3BCA-4E06-B8E0-87D4AB0E35D5";
            var primary = XUri.Create("gid", 0, "/D00");
            var dbPath = "./data/test/.calvinor-sync";
            var db = new LocalDataFile("./data/test/.calvinor-sync/meta.dat");
            var ss = new XmlSyncStore(dm, db, syncRoot, dbPath);

            ss.Open();

            // The status must hold the open-failure code; the call itself does not raise.
            Assert.AreEqual("LERR_DATA_STORE_OPEN_FAILED", ss.Stat.Stat, false);

            ss.Close();

            var ss2 = new XmlSyncStore(dm, db, syncRoot, dbPath);

            ss2.Create(fsId, "Both", 1L, primary);
            ss2.Close();

            var ss3 = new XmlSyncStore(dm, db, syncRoot, dbPath);
            // Succeeds because ss2 created and closed the store through the same LocalDataFile.
            ss3.Open();

            ss3.Distroy();
        }

        [TestFunc(null, false)]
        void TestDistroy(object ctx)
        {
            var dm = new DataManager();
            var syncRoot = "./data/test";
            var fsId = "DFF0290B-3BCA-4E06-B8E0-87D4AB0E35D5";
            var primary = XUri.Create("gid", 0, "/D00");
            var dbPath = "./data/test/.calvinor-sync";
            var db = new LocalDataFile("./data/test/.calvinor-sync/meta.dat");
            var ss = new XmlSyncStore(dm, db, syncRoot, dbPath);

            ss.Open();

            Assert.AreEqual("LERR_DATA_STORE_OPEN_FAILED", ss.Stat.Stat, false);
            // Distroy after a failed Open checks that removing a store that was never created is
            // accepted.
            ss.Distroy();


            var ss2 = new XmlSyncStore(dm, db, syncRoot, dbPath);

            ss2.Create(fsId, "Both", 1L, primary);

            // Distroy straight after Create, with no Close in between, must also be accepted.
            ss2.Distroy();


            var ss3 = new XmlSyncStore(dm, db, syncRoot, dbPath);

            ss3.Create(fsId, "Both", 1L, primary);

            ss3.Close();

            // Reopening the same instance after Close checks that an object can be reused.
            ss3.Open();
            ss3.Distroy();

        }

        [TestFunc(null, false)]
        void TestClose(object ctx)
        {
            var dm = new DataManager();
            var syncRoot = "./data/test";
            var fsId = "DFF0290B-3BCA-4E06-B8E0-87D4AB0E35D5";
            var primary = XUri.Create("gid", 0, "/D00");
            var dbPath = "./data/test/.calvinor-sync";
            var db = new LocalDataFile("./data/test/.calvinor-sync/meta.dat");
            var ss = new XmlSyncStore(dm, db, syncRoot, dbPath);

            ss.Open();

            Assert.AreEqual("LERR_DATA_STORE_OPEN_FAILED", ss.Stat.Stat, false);
            // Close after a failed Open must be accepted.
            ss.Close();


            var ss2 = new XmlSyncStore(dm, db, syncRoot, dbPath);
            ss2.Create(fsId, "Both", 1L, primary);

            ss2.Close();

            var ss3 = new XmlSyncStore(dm, db, syncRoot, dbPath);

            ss3.Open();
            ss3.Distroy();
        }
    }
}
