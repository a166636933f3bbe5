namespace Sync.Database
{
    /// <summary>
    /// Bits of an item's Attr.
    /// </summary>
    public static class FileTypes
    {
        public const int Directory = 0x10;
    }
}
