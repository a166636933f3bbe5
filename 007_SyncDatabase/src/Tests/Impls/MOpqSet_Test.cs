/*
 * Tests the in-memory opq set against XML fixtures. OnBeginCase loads the "MSyncOpqSet" fixture
 * for the case, or "def", takes the /test/case-opq element and fills a fresh MOpqSet through
 * OpqMPLoader.Load. That set is the ctx each test gets. Items are addressed by path, and the
 * fixture is expected to hold G0F03 but not G0F100.
 */
using System;
using System.Xml;
using System.Linq;

using Nano.Ext.Error;

using Sync.Common;
using Sync.Common.Test;
using Sync.Database.Xml;
using Sync.Database.Xml.Impls;
using Sync.Database.Xml.Parsers;

namespace Sync.Database.Tests.Impls
{
    class MOpqSet_Test : TestClass
    {
        protected override object OnBeginCase(string name)
        {
            DataManager dm = new DataManager();
            MOpqSet mls = new MOpqSet(null);

            XmlDocument doc = TestResource.LoadXml("MSyncOpqSet", name ?? "def");
            XmlElement ele = XmlKit.SelectSingle(doc, "/test/case-opq");

            OpqMPLoader.Load(mls, ele);

            return mls;
        }

        [TestFunc]
        private void TestAddItem(object ctx)
        {
            MOpqSet mp = ctx as MOpqSet;

            var uri = XUri.Create("gid", 0, "/G0D01/G0D02/G0F100");
            var item = mp.AddItem("Both", "Upload", 
                "G0F100", 
                XResult.OK, uri,
                0, 0, 0, ""
                );

            Assert.AreEqual(@"G0F100", item.Path);

            var uri2 = XUri.Create("gid", 0, @"/G0D01/G0D02/G0D03/G0F01");

            // The second add reuses uri from the first and must fail with LERR_OPQ_ITEM_EXISTS
            // rather than return an item.
            Assert.VerifyXError<XError>("LERR_OPQ_ITEM_EXISTS",
                (x) =>
                {
                    item = mp.AddItem("Both", "Upload", 
                        @"G0D03/G0F01", 
                        XResult.OK, uri,
                        0, 0, 0, "" );
                }
                );
        }

        [TestFunc]
        void TestDelItem(object ctx)
        {
            MOpqSet mls = ctx as MOpqSet;

            string p = ("G0F03");

            var it = mls.DelItem(p);
            Assert.AreEqual("G0F03", it.Path);

            p = ("G0F100");
            // Deleting a missing path returns null instead of throwing; G0F100 is the path
            // TestAddItem adds, so this also depends on that addition not reaching this ctx.
            var item = mls.DelItem(p);
            Assert.IsNull(item);
        }

        [TestFunc]
        void TestUpdateItem(object ctx)
        {
            MOpqSet mls = ctx as MOpqSet;

            string p = ("G0F03");

            mls.UpdateItem(p, (it) =>
                {
                    it.Path = p;
                    return true;
                }
                );

            var ite = mls.GetItem(p);
            Assert.AreEqual("G0F03", ite.Path);

            p = ("G0F100");
            // UpdateItem reports false for a missing path even though the callback returns true.
            bool u = mls.UpdateItem(p, (it) => true);
            Assert.IsFalse(u);
        }

        [TestFunc]
        void TestGetItem(object ctx)
        {
            MOpqSet mls = ctx as MOpqSet;

            string p = ("G0F03");

            var it = mls.GetItem(p);
            Assert.AreEqual("G0F03", it.Path);

            p = ("G0F100");
            var item = mls.GetItem(p);
            Assert.IsNull(item);
        }

        [TestFunc]
        void TestListAll(object ctx)
        {
            MOpqSet mls = ctx as MOpqSet;

            var it = mls.ListAll(null);
            // With a null argument, ListAll is expected to return the fixture's 6 items.
            Assert.IsTrue(it.Count() == 6);
        }
    }
}
