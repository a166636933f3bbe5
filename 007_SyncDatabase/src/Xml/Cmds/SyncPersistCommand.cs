/*
 * Data command that persists the store given to its constructor when executed, then defers to the
 * base Execute. Exceptions are caught and returned as a failed result rather than thrown.
 */
using Sync.Common;

namespace Sync.Database.Xml.Cmds
{
    internal class SyncPersistCommand : DataCommand
    {
        IStore Store;
        public SyncPersistCommand(IStore store)
        {
            // Uses command kind 1; unlike RecordPersistCommand, it leaves Waitable at its default.
            this.What = 1;
            this.Store = store;
        }

        public override XResult Execute()
        {
            try
            {
                this.Store.Persist();

                return base.Execute();
            }
            catch (System.Exception e)
            {
                return XResult.Parse(e);
            }
        }
    }
}
