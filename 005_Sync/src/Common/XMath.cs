/*
 * Converts integers to byte arrays in host order, reversed when big is true; on a little-endian
 * host, 1 becomes 00 00 00 01.
 */
using System;
using System.Linq;
using System.Text;

namespace Sync.Common
{
    public static class XMath
    {
        public static byte[] ToByteArray(this int v, bool big = false)
        {
            byte[] bytes = BitConverter.GetBytes(v);
            if (big) Array.Reverse(bytes);
            return bytes;
        }

        public static byte[] ToByteArray(this long v, bool big = false)
        {
            byte[] bytes = BitConverter.GetBytes(v);
            if (big) Array.Reverse(bytes);
            return bytes;
        }
    }
}
