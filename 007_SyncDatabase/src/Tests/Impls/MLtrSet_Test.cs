/*
 * Tests the in-memory item tree behind MLtrSet: lookup by id, lookup of a child by parent id and
 * name, root access, in-place update, creation, deletion, re-parenting and child listing.
 * OnBeginCase loads a fresh tree for every case from an XML test resource chosen by case name,
 * falling back to "def", and hands it to each case as ctx, so changes in one case never reach
 * another. The ids and names asserted below (for example item 10 named G00F06, and seven children
 * under item 8) are properties of that resource. A set constructed with null arguments serves as
 * the empty tree.
 */
using System;
using System.Linq;

using Sync.Common;
using Sync.Common.Test;

namespace Sync.Database.Tests.Impls
{
    class MLtrSet_Test : TestClass
    {

        protected override object OnBeginCase(string name)
        {

            var dm = new DataManager();
            var mp = new Xml.Impls.MLtrSet(dm, null);

            var xdoc = TestResource.LoadXml("MSyncLtrSet", name ?? "def");
            var entities = XmlKit.SelectSingle(xdoc, "/test/case-ltr");
            // Fills the set from the case-ltr node; the cases that follow rely on the ids and
            // names it creates.
            Xml.Parsers.LtrMPLoader.Load(mp, entities);

            return mp;
        }

        [TestFunc(null, false)]
        void TestGetItem(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;

            var ms = mp.GetItem(10L);

            Assert.IsNotNull(ms);
            Assert.AreEqual("G00F06", ms.Name, true);

            // An id absent from the loaded data yields null rather than an error.
            var ms2 = mp.GetItem(1111L);

            Assert.IsNull(ms2);
        }

        [TestFunc(null, false)]
        void TestGetChild(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;

            var ms = mp.GetChild(8L, "G00F05");

            Assert.IsNotNull(ms);
            Assert.AreEqual("G00F05", ms.Name, false);

            var ms2 = mp.GetChild(8L, "G00F100");

            Assert.IsNull(ms2);
        }

        [TestFunc(null, false)]
        void TestRoot(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;

            var ms = mp.GetRoot();

            Assert.IsNotNull(ms);
            Assert.AreEqual("Root", ms.Name, true);

            // A set built with no data has no root, so GetRoot returns null.
            var mp2 = new Xml.Impls.MLtrSet(null, null);

            var ms2 = mp2.GetRoot();

            Assert.IsNull(ms2);
        }

        [TestFunc(null, false)]
        void UpdateItem(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;

            var ms = mp.GetItem(11L);

            mp.UpdateItem(ms.Id, x =>
            {
                x.Name = "1111";
                return true;
            });

            // The same object fetched before the update shows the new name, so UpdateItem changes
            // the stored item in place instead of replacing it.
            Assert.AreEqual("1111", ms.Name, true);
        }

        [TestFunc(null, false)]
        void TestCreateItem(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;
            var mp2 = new Xml.Impls.MLtrSet(null, null);


            // On an empty set the first created item becomes Root, even though it is given parent
            // id 0.
            var ms = mp2.CreateItem(0, "111", 0, 1111L, 11111L, "", 0L, 0L);

            Assert.IsTrue(ms == mp2.Root);

            var p1 = mp.GetItem(7L) as Xml.Impls.MLtrSet.LMPItem;

            var ms2 = mp.CreateItem(p1.Id, "G00F100", 0, 121212L, 121212L, "", 0L, 0L) as Xml.Impls.MLtrSet.LMPItem;

            Assert.IsTrue(p1 == ms2.Parent);
            Assert.AreEqual("G00F100", ms2.Name, false);

            // Finding the new item by parent and name shows that CreateItem also registers it in
            // the parent's child lookup.
            var ms3 = mp.GetChild(p1.Id, "G00F100");

            Assert.IsTrue(ms3 == ms2);


            // Second overload: takes the parent item instead of its id and links the child the
            // same way.
            var ms4 = mp.CreateItem(p1 as LtrMeta.Item, "G00F101", 0, 121212L, 121212L, "", 0L, 0L) as Xml.Impls.MLtrSet.LMPItem;

            Assert.IsTrue(p1 == ms4.Parent);
        }

        [TestFunc(null, false)]
        void TestDeleteItem(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;


            var ms = mp.DeleteItem(10L) as Xml.Impls.MLtrSet.LMPItem;

            Assert.IsNotNull(ms);
            Assert.IsTrue(10L == ms.Id);
            Assert.AreEqual("G00F06", ms.Name, false);
            // Deletion also unlinks the item from its parent's child lookup by name.
            Assert.IsNull(mp.GetChild(ms.Parent.Id, "G00F06"));

            var ms2 = mp.DeleteItem(40);

            Assert.IsNull(ms2);

            var mo = mp.GetInternalItem(23, false);
            // Deletes by parent and child name; the result is the removed child, id 24 in the
            // loaded data.
            var ms3 = mp.DeleteItem(mo, "G00F01");

            Assert.IsNotNull(ms3);
            Assert.IsTrue(ms3.Id == 24);

            var ms4 = mp.GetInternalItem(24, false);

            Assert.IsNull(ms4);

            var mo2 = mp.GetInternalItem(23, false);
            // Deleting a name the parent does not hold returns null.
            var ms5 = mp.DeleteItem(mo2, "G00F100");

            Assert.IsNull(ms5);
        }

        [TestFunc(null, false)]
        void TestTryAddChild(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;


            var p1 = mp.GetItem(7L) as Xml.Impls.MLtrSet.LMPItem;
            var c1 = mp.GetItem(3L) as Xml.Impls.MLtrSet.LMPItem;

            // Moves item 3 under item 7; true reports the move was made.
            var b1 = mp.TryAddChild(p1, c1);

            Assert.IsTrue(b1);

            var p2 = mp.GetItem(23);
            var c2 = mp.GetItem(2);

            // This pairing is refused with false instead of an exception.
            var b2 = mp.TryAddChild(p2, c2);

            Assert.IsFalse(b2);

            var p3 = mp.GetItem(8);
            var c3 = new LtrMeta.Item() { Id = 0, Name = "G00F100", LV = 121212 };

            // A detached item with Id 0 is rejected with an exception.
            Assert.VerifyExcept<Exception>(x => mp.TryAddChild(p3, c3));


            var p4 = mp.GetItem(8);
            var c4 = mp.Root;

            // Adding the root as a child of another item is rejected with an exception.
            Assert.VerifyExcept<Exception>(x => mp.TryAddChild(p4, c4));

        }

        [TestFunc(null, false)]
        void TestListChildren(object ctx)
        {
            var mp = ctx as Xml.Impls.MLtrSet;

            var cn1 = mp.ListChildren(8);

            Assert.IsTrue(cn1.Count() == 7);


            var cn2 = mp.ListChildren(7);

            // A leaf yields an empty sequence, not null.
            Assert.IsTrue(cn2.Count() == 0);
        }

    }
}
