/*
 * Checks whether a numeric rights value grants a requested Right by mapping the Right to a bit
 * mask and requiring every bit of that mask to be set.
 */
namespace Sync.Common
{
    public class ACLRight
    {
        public static long ERR_RIGHT = -1;

        public static bool CheckRight(long itemRight, Right right)
        {
            long tr = TransRight(right);
            if (tr == ERR_RIGHT)
                return false;

            // For example, an itemRight of 0x20002 passes for both SYNC and DOWNLOAD, while an
            // itemRight of 2 passes only for DOWNLOAD.
            return (itemRight & tr) == tr;
        }

        private static long TransRight(Right right)
        {
            if (right == Right.SYNC)
                return 0x20000;

            if (right == Right.DOWNLOAD)
                return 2;

            return ERR_RIGHT;
        }
    }
}
