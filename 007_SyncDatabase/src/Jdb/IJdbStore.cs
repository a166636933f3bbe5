/*
 * Exposes the JsonDatabase behind a store in addition to the IStore operations.
 */
namespace Sync.Database.Jdb
{
    public interface IJdbStore : IStore
    {
        JsonDatabase Data { get; }
    }
}
