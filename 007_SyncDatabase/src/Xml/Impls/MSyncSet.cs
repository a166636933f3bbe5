/*
 * Holds the single SyncMeta context in Ctx. Create may run only while Ctx is null, Update only
 * once it is set, and each successful change executes a SyncPersistCommand for Store.
 */
using Sync.Common;
using Sync.Database.Xml.Cmds;
using System;

namespace Sync.Database.Xml.Impls
{
    class MSyncSet : DataSet, ISyncSet
    {
        internal SyncMeta Ctx;

        public MSyncSet(SyncStore store) : base(store)
        {
        }

        public SyncMeta Get()
        {
            return Ctx;
        }

        public bool Update(Predicate<SyncMeta> update)
        {
            var ctx = Get();

            // Update needs a context created beforehand by Create.
            G.Verify(ctx != null, "ERROR_INTERNAL_ERROR", "SycnEngine ctx is not loaded");

            if (update(ctx))
            {
                Execute(new SyncPersistCommand(Store));
                return true;
            }
            return false;
        }

        public SyncMeta Create(string fsId, string st, long uid, XUri uri)
        {
            var ctx = Get();
            // Create is allowed once; a second call fails this check.
            G.Verify(ctx == null, "ERROR_INTERNAL_ERROR", "SycnEngine ctx already be created");

            Ctx = new SyncMeta()
            {
                FsId = fsId,
                ST = st,
                UserId = uid,
                Uri = uri
            };

            Execute(new SyncPersistCommand(Store));
            return Ctx;
        }
    }
}
