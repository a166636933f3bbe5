/*
 * A Message subtype whose constructor requires both a name and a payload.
 */
using Sync.Common;

namespace Sync.Common
{
    internal class SyncDownMessage : Message
    {
        public SyncDownMessage(string what, object data) : base(what, data)
        {
        }
    }
}
