/*
 * Logs each sync event at debug level and returns false for every event.
 */
using Nano.Ext.Logs;
using Sync.Controls;
using Sync.Models;

namespace Sync.Impls
{
    internal class MEventHandler : IEventHandler
    {
        public bool HandleEvent(SyncEvent evt)
        {
            Log.d("[HandleEvent] {0}:{1} => {2}({3})", evt.SyncId, evt.Type, evt.Path, evt.Stat);
            return false;
        }
    }
}
