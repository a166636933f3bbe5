/*
 * Defines three sync command kinds: process an item, pause, and event.
 */
using Sync.Database;
using Nano.Extensive;
using Sync.Common;
using Nano.Json;

namespace Sync.Core
{
    public enum SyncCommandType
    {
        ProcItem,
        Pause,
        Event
    }

}
