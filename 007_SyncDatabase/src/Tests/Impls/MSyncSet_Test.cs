/*
 * Tests MSyncSet, which holds a single SyncMeta in Ctx. OnBeginCase builds that meta in memory
 * with user 1001 instead of loading a fixture, and tests assign it to Ctx when they need a filled
 * set. Each test starts from a fresh MSyncSet with no Ctx, so the null and exception checks cover
 * behaviour before any meta exists.
 */
using System;

using Sync.Common;
using Sync.Common.Test;
using Sync.Database.Xml;
using Sync.Database.Xml.Impls;

namespace Sync.Database.Tests.Impls
{
    class MSyncSet_Test : TestClass
    {
        protected override object OnBeginCase(string name)
        {
            var meta = new SyncMeta {
                FsId = "8E36C03C-2ECE-477C-91BE-FC522FBA8337",
                Uri = XUri.Create("test", 1, "/P001/P002"),
                UserId = 1001,
            };

            return meta;
        }

        [TestFunc]
        private void TestGet(object ctx)
        {
            MSyncSet mss = new MSyncSet(null);
            // Without Ctx, Get returns null; after Ctx is set, it returns that meta, checked by
            // UserId 1001.
            SyncMeta meta = (SyncMeta)mss.Get();
            Assert.IsNull(meta);

            mss.Ctx = ctx as SyncMeta;
            meta = (SyncMeta)mss.Get();
            Assert.IsNotNull(meta);
            Assert.IsTrue(meta.UserId == 1001);
        }

        [TestFunc]
        private void TestCreate(object _ctx)
        {
            MSyncSet mss = new MSyncSet(null);
            var uri = XUri.Create("gid", 1, "/P001/D001");
            string fsid = Guid.Empty.ToString();
            // Create puts the given id, user and uri into a new meta that becomes Ctx.
            var meta = mss.Create(fsid, "Both", 100, uri);
            Assert.IsNotNull(meta);
            Assert.IsTrue(meta == mss.Ctx);
            Assert.IsTrue(mss.Ctx.Uri == uri);
            Assert.IsTrue(mss.Ctx.UserId == 100);
            Assert.AreEqual(fsid, mss.Ctx.FsId);
        }

        [TestFunc]
        private void TestUpdate(object ctx)
        {
            MSyncSet mss = new MSyncSet(null);
            // Update on a set with no Ctx must throw.
            Assert.VerifyExcept<Exception>(
                (x) => {
                    mss.Update((mi) => {
                        mi.FsId = "";
                        return true;
                    });
                }
                );

            mss.Ctx = ctx as SyncMeta;
            var uri = XUri.Create("gid", 1, "/P001/D001");
            string fsid = Guid.Empty.ToString();

            // After the callback returns true, Update returns true and the new values are read
            // back from Ctx.
            bool res = mss.Update((x) => 
                {
                    x.Uri = uri;
                    x.FsId = fsid;
                    x.UserId = 100;
                    return true;
                }
                );
            Assert.IsTrue(res);
            Assert.IsTrue(mss.Ctx.Uri == uri);
            Assert.IsTrue(mss.Ctx.UserId == 100);
            Assert.AreEqual(fsid, mss.Ctx.FsId);
        }
    }
}
