/*
 * Holds only a Path string.
 */
using Sync.Common;
using Nano.Json;

namespace Sync.Models
{
    public class SyncErrorData
    {
        public string Path;
    }
}
