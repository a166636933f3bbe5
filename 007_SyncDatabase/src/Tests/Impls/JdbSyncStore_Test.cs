/*
 * Exercises the JSON-database-backed sync store through Create, Open, Close and Distroy, called in
 * several orders. Every case starts and ends with the ./data/test tree removed, so a store exists
 * on disk only after a case calls Create. Each case builds one DataManager and one JsonDatabase
 * and shares them across several JdbSyncStore instances, so a later instance sees what an earlier
 * one created or closed. Opening before any Create is expected to fail with
 * LERR_DATA_STORE_OPEN_FAILED, raised as an error rather than recorded in a status.
 */
using Sync.Common;
using Sync.Common.Test;

namespace Sync.Database.Tests.Impls
{
    class JdbSyncStore_Test : TestClass
    {

        protected override object OnBeginCase(string name)
        {

            // Removes any store left by an earlier run, so Open in each case starts from the
            // not-created state.
            XPath.DeleteDirectory("./data/test", true);

            return base.OnBeginCase(name);
        }

        protected override void OnAfterCase(string name, object ctx)
        {
            // Clears the tree again after the case, so files this case created do not leak into
            // the next case.
            XPath.DeleteDirectory("./data/test", true);

            base.OnAfterCase(name, ctx);
        }


        [TestFunc(null, false)]
        void TestCreate(object ctx)
        {
            var dm = new DataManager();

            var syncRoot = "./data/test";
            var dbPath = "./data/test/.calvinor-sync";
            var db = new Jdb.JsonDatabase("./data/test/.calvinor-sync/meta");

            var ss = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);


            var fsId = "DFF0290B-3BCA-4E06-B8E0-87D4AB0E35D5";
            var gvId = 1L;
            var primary = XUri.Create("gid", 0, "/D00");

            // Passes the file-set id, a numeric id of 1 and the primary URI built above; the case
            // passes when Create and Close both complete.
            ss.Create(fsId, gvId, primary);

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
            var db = new Jdb.JsonDatabase("./data/test/.calvinor-sync/meta");

            var ss1 = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

            // Open on a store that was never created must fail with this code; VerifyXError checks
            // the code instead of letting the failure end the test.
            Assert.VerifyXError("LERR_DATA_STORE_OPEN_FAILED", x => ss1.Open());

            // Close runs even after the failed Open, which checks that closing an unopened store
            // is accepted.
            ss1.Close();

            var ss2 = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

            ss2.Create(fsId, 1L, primary);
            ss2.Close();

            var ss3 = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

            // Succeeds because ss2 has created and closed the store through the same database
            // object and paths.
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
            var db = new Jdb.JsonDatabase("./data/test/.calvinor-sync/meta");

            {
                var ss = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

                // Distroy after a failed Open checks that removing a store that does not exist is
                // accepted.
                Assert.VerifyXError("LERR_DATA_STORE_OPEN_FAILED", x => ss.Open());

                ss.Distroy();
            }

            {
                var ss = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

                ss.Create(fsId, 1L, primary);

                ss.Distroy();
            }

            {
                var ss = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

                ss.Create(fsId, 1L, primary);

                // Closing and then reopening the same instance checks that one object can be
                // reused without building a new one.
                ss.Close();

                ss.Open();
                ss.Distroy();
            }

        }

        [TestFunc(null, false)]
        void TestClose(object ctx)
        {
            var dm = new DataManager();
            var syncRoot = "./data/test";
            var fsId = "DFF0290B-3BCA-4E06-B8E0-87D4AB0E35D5";
            var primary = XUri.Create("gid", 0, "/D00");
            var dbPath = "./data/test/.calvinor-sync";
            var db = new Jdb.JsonDatabase("./data/test/.calvinor-sync/meta");


            {
                var ss = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

                Assert.VerifyXError("LERR_DATA_STORE_OPEN_FAILED", x => ss.Open());

                ss.Close();
            }

            {
                var ss = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);
                ss.Create(fsId, 1L, primary);

                ss.Close();
            }

            {
                var ss = new Jdb.JdbSyncStore(dm, db, syncRoot, dbPath);

                ss.Open();
                ss.Distroy();
            }
        }
    }
}
