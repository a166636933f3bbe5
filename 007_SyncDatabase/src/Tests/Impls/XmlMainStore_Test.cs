/*
 * Tests XmlMainStore, which keeps the main metadata in one file, meta.dat, under a per-user
 * subfolder of BasePath. Every case begins with BasePath deleted, so the file exists only after
 * Create. Open on a missing file reports LERR_DATA_STORE_OPEN_FAILED in Stat.Stat instead of
 * raising, and Distroy removes the file.
 */
using Sync.Common;
using Sync.Common.Test;
using Sync.Database.Xml;

namespace Sync.Database.Tests.Impls
{
    class XmlMainStore_Test : TestClass
    {
        public string BasePath = "./data/.sync-meta";

        protected override object OnBeginCase(string name)
        {
            XPath.DeleteDirectory(this.BasePath, true);

            return base.OnBeginCase(name);
        }

        [TestFunc(null, false)]
        void TestOpen(object ctx)
        {
            // Ensures the u1 folder exists so LocalDataFile has a directory to write meta.dat
            // into.
            var path = XPath.EnableSubDirectory(this.BasePath, "u1");
            var file = XPath.Combine(path, "meta.dat");
            var db = new LocalDataFile(file);
            var dm = new DataManager();
            var ms = new Xml.XmlMainStore(dm, db);

            ms.Open();

            // The failed Open is recorded in Stat rather than raised, so the test reads the
            // status.
            Assert.AreEqual(ms.Stat.Stat, "LERR_DATA_STORE_OPEN_FAILED", false);
            ms.Close();

            // create
            ms.Create();

            Assert.IsTrue(XPath.FileExists(file));

            ms.Close();


            // A new LocalDataFile and store read the file written above, so this Open succeeds.
            db = new LocalDataFile(file);
            ms = new Xml.XmlMainStore(dm, db);

            ms.Open();
            ms.Distroy();
        }

        [TestFunc(null, false)]
        void TestDistroy(object ctx)
        {

            var path = XPath.EnableSubDirectory(this.BasePath, "u1");
            var file = XPath.Combine(path, "meta.dat");
            var db = new LocalDataFile(file);
            var dm = new DataManager();
            var ms = new Xml.XmlMainStore(dm, db);

            ms.Create();

            Assert.IsTrue(XPath.FileExists(file));

            ms.Distroy();

            Assert.IsFalse(XPath.FileExists(file));
        }

        [TestFunc(null, false)]
        void TestClose(object ctx)
        {

            var path = XPath.EnableSubDirectory(this.BasePath, "u1");
            var file = XPath.Combine(path, "meta.dat");
            var db = new LocalDataFile(file);
            var dm = new DataManager();
            var ms = new Xml.XmlMainStore(dm, db);

            ms.Create();

            // Create populates Data right away, before any Open.
            Assert.IsNotNull(ms.Data);

            ms.Close();
        }
    }
}
