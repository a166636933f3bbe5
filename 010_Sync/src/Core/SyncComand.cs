/*
 * Carries one SyncCommandType value as a command object.
 */
namespace Sync.Core
{
    public class SyncComand
    {
        public SyncCommandType Command;
    }
}
