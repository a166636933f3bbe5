namespace Sync.Database.Tests.Impls
{
    /// <summary>
    /// Empty data for MainMeta creation in MMainSet_Test: MainMeta has no fields to fill.
    /// </summary>
    class h
    {
    }
}
