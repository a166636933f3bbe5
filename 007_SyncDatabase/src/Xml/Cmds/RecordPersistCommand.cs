/*
 * Writes a store to persistent storage as a data command: Execute calls Persist on the store given
 * to the constructor and then the base command's Execute. A failure is caught and returned as a
 * result instead of thrown.
 */
using Sync.Common;

namespace Sync.Database.Xml.Cmds
{
    internal class RecordPersistCommand : DataCommand
    {
        IStore Store;
        public RecordPersistCommand(IStore store)
        {
            // Sets the command kind to 1 and marks it non-waitable.
            this.What = 1;
            Store = store;
            this.Waitable = false;
        }

        public override XResult Execute()
        {
            try
            {
                this.Store.Persist();

                return base.Execute();
            }
            catch (System.Exception ex)
            {
                // Converts the exception into a result, so callers see failure in the return
                // value.
                return XResult.Parse(ex);
            }
        }

    }
}
