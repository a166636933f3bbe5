/*
 * Tests the in-memory main set against XML fixtures. For each case, OnBeginCase builds an MMainSet
 * with a null argument and loads the fixture named after the case, or "def". It fills the set
 * through XmlMainStore.Setup from the /main element, and the filled set is the ctx each test
 * receives. Several tests also build an empty MMainSet to check behaviour with no data. The
 * expected ids and counts come from the fixture.
 */
using System;
using System.Xml;
using System.Linq;

using Nano.Json;

using Sync.Common;
using Sync.Common.Test;
using Sync.Database;
using Sync.Database.Xml;
using Sync.Database.Xml.Impls;

namespace Sync.Database.Tests.Impls
{
    class MMainSet_Test : TestClass
    {
        protected override object OnBeginCase(string name)
        {
            MMainSet mms = new MMainSet(null);

            XmlDocument doc = TestResource.LoadXml("MMainSet", name ?? "def");
            XmlElement ele = XmlKit.SelectSingle(doc, "/main");

            XmlMainStore.Setup(mms, ele);

            return mms;
        }

        [TestFunc]
        private void TestGet(object ctx)
        {
            MMainSet target = ctx as MMainSet;
            MMainSet mms = new MMainSet(null);
            MainMeta meta = mms.Get();
            Assert.IsNull(meta);

            meta = target.Get();
            Assert.IsNotNull(meta);
        }

        [TestFunc]
        private void TestCreate(object _ctx)
        {
            MMainSet mms = new MMainSet(null);
            // On an empty set, Create returns the new meta and makes it Ctx; on the filled ctx, a
            // second Create must throw.
            MainMeta meta = mms.Create(new h());
            Assert.IsNotNull(meta);
            Assert.IsTrue(meta == mms.Ctx);

            MMainSet target = _ctx as MMainSet;
            Assert.VerifyExcept<Exception>(
                (x) => { target.Create(new h()); }
                );
        }

        [TestFunc]
        private void TestGetSync(object ctx)
        {
            var target = ctx as MMainSet;
            // An id that is not in the fixture gives null rather than throwing.
            var item = target.GetSync("11111");
            Assert.IsNull(item);

            item = target.GetSync("46798898-89EM-458F-MCBF-09FDSDDFSDFF");
            Assert.IsNotNull(item);
            Assert.AreEqual("46798898-89EM-458F-MCBF-09FDSDDFSDFF", item.FsId);
        }

        [TestFunc]
        private void TestAddSync(object ctx)
        {
            var target = ctx as MMainSet;

            string fsId = "46798898-89EM-458F-MCBF-09FDSDDFSDFB";
            string name = "test";
            XUri uri = XUri.Create("test", 0, "/T00");
            var item = target.AddSync(fsId, name, uri, @"c:\m", "Both", "Interval", 5000, JNode.NewObject(), "ready", "" );
            Assert.IsNotNull(item);
            Assert.IsNotNull(item.FsId);
            Assert.AreEqual(@"c:\m", item.Path);
            Assert.IsTrue(uri == item.Uri);
        }

        [TestFunc]
        private void TestDelSync(object ctx)
        {
            MMainSet mms = ctx as MMainSet;
            // Null is expected for the id that TestAddSync adds, so this holds only when that
            // addition is not visible in this case's ctx.
            var item = mms.DelSync("46798898-89EM-458F-MCBF-09FDSDDFSDFB" );
            Assert.IsNull(item);

            item = mms.DelSync("46798898-89EM-458F-MCBF-09FDSDDFSDFF");
            Assert.IsNotNull(item);
        }

        [TestFunc]
        private void TestUpdateSync(object ctx)
        {
            MMainSet mms = ctx as MMainSet;
            string fsId = "46798898-89EM-458F-MCBF-09FDSDDFSDFF";
            // UpdateSync applies the action to the stored item, and the change must be visible to
            // a later GetSync.
            mms.UpdateSync(fsId, (x) => x.Path = @"/a/b/c" );

            var item = mms.GetSync(fsId);
            Assert.AreEqual(@"/a/b/c", item.Path, true);
        }

        [TestFunc]
        private void TestListSyncs(object ctx)
        {
            MMainSet mms = ctx as MMainSet;
            var items = mms.ListSyncs();
            // The count and the first id depend on the fixture's entries and on the order in which
            // ListSyncs returns them.
            Assert.IsTrue(3 == items.Count());
            var item = items.ElementAt(0);
            Assert.AreEqual(@"IUYHJJUF-89EM-458F-MCBF-OPU989OIUJKO", item.FsId, true);
        }
    }
}
