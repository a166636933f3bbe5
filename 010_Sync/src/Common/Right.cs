/*
 * Defines two rights, SYNC with value 0 and DOWNLOAD with value 1.
 */
namespace Sync.Common
{
    public enum Right
    {
        SYNC,
        DOWNLOAD
    }
}
