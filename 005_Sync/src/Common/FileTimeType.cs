namespace Sync.Common
{
    /// <summary>
    /// Selects which of a file's timestamps is meant.
    /// </summary>
    public enum FileTimeType {
        FTTWrite,
        FTTAccess,
        FTTCreation,
        Write = FTTWrite,
        Creation = FTTCreation,
        LastWriteTime = FTTWrite,
        LastWriteTimeUtc = FTTWrite,
        LastAccessTimeUtc = FTTAccess,
        CreationTimeUtc = FTTCreation
    }
}
