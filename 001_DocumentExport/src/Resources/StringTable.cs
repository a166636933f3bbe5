/*
 * Holds the program's text constants in one byte array that the static constructor unmasks in
 * place. Each LookupText method returns its slot in StringCache, decoding that slot's UTF-8 bytes
 * at a fixed offset and size on first use and reusing the stored string afterwards. Offsets run
 * back to back in method order. DocumentConverter and IniReader take section names, keys and
 * comparison values from these methods.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace Resources
{
    [StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
    class StringTable
    {
        /// <summary>
        /// Masked bytes until the static constructor finishes, plain UTF-8 after that.
        /// </summary>
        internal static byte[] StringData;

        /// <summary>
        /// One slot per LookupText method, 80 in all; null marks a slot not yet decoded.
        /// </summary>
        internal static string[] StringCache;

        /// <summary>
        /// Sizes count bytes, not characters, so a multi-byte character makes the string shorter
        /// than its size.
        /// </summary>
        private static string CacheText(int index, int offset, int sizeofString) {
            // GetString does not stop at any byte value, so only the offset and size bound the
            // string.
            var str = System.Text.Encoding.UTF8.GetString(StringData, offset, sizeofString);
            StringCache[index] = str;
            return str;
        }

        /// <summary>
        /// Each offset is the previous offset plus the previous size: 0 + 47 = 47 starts
        /// LookupText01, and 47 + 74 = 121 starts LookupText02.
        /// </summary>
        public static string LookupText00() { return StringCache[0] ?? CacheText(0, 0, 47); }
        public static string LookupText01() { return StringCache[1] ?? CacheText(1, 47, 74); }
        public static string LookupText02() { return StringCache[2] ?? CacheText(2, 121, 45); }
        public static string LookupText03() { return StringCache[3] ?? CacheText(3, 166, 33); }
        public static string LookupText04() { return StringCache[4] ?? CacheText(4, 199, 149); }
        public static string LookupText05() { return StringCache[5] ?? CacheText(5, 348, 36); }
        public static string LookupText06() { return StringCache[6] ?? CacheText(6, 384, 45); }
        public static string LookupText07() { return StringCache[7] ?? CacheText(7, 429, 18); }
        public static string LookupText08() { return StringCache[8] ?? CacheText(8, 447, 38); }
        public static string LookupText09() { return StringCache[9] ?? CacheText(9, 485, 38); }
        public static string LookupText10() { return StringCache[10] ?? CacheText(10, 523, 47); }
        public static string LookupText11() { return StringCache[11] ?? CacheText(11, 570, 47); }
        public static string LookupText12() { return StringCache[12] ?? CacheText(12, 617, 39); }
        public static string LookupText13() { return StringCache[13] ?? CacheText(13, 656, 31); }
        public static string LookupText14() { return StringCache[14] ?? CacheText(14, 687, 39); }
        /// <summary>
        /// LookupText15 names the first section PrintDocument reads; LookupText16 and LookupText17
        /// are its keys for the document path and the password passed to Word.
        /// </summary>
        public static string LookupText15() { return StringCache[15] ?? CacheText(15, 726, 7); }
        public static string LookupText16() { return StringCache[16] ?? CacheText(16, 733, 6); }
        public static string LookupText17() { return StringCache[17] ?? CacheText(17, 739, 8); }
        public static string LookupText18() { return StringCache[18] ?? CacheText(18, 747, 4); }
        public static string LookupText19() { return StringCache[19] ?? CacheText(19, 751, 5); }
        /// <summary>
        /// LookupText20 and LookupText21 are keys in that section for the output path and the
        /// print-to-file switch.
        /// </summary>
        public static string LookupText20() { return StringCache[20] ?? CacheText(20, 756, 7); }
        public static string LookupText21() { return StringCache[21] ?? CacheText(21, 763, 11); }
        /// <summary>
        /// LookupText22 is one byte long and is compared against both the print-to-file setting and
        /// the orientation setting.
        /// </summary>
        public static string LookupText22() { return StringCache[22] ?? CacheText(22, 774, 1); }
        /// <summary>
        /// LookupText23 names the print section; LookupText24, 25, 27 to 31 and 47 are its keys for
        /// copies, range, collate, duplex method, orientation, paper size, margins and margin
        /// percentage.
        /// </summary>
        public static string LookupText23() { return StringCache[23] ?? CacheText(23, 775, 8); }
        public static string LookupText24() { return StringCache[24] ?? CacheText(24, 783, 6); }
        public static string LookupText25() { return StringCache[25] ?? CacheText(25, 789, 9); }
        public static string LookupText26() { return StringCache[26] ?? CacheText(26, 798, 9); }
        public static string LookupText27() { return StringCache[27] ?? CacheText(27, 807, 8); }
        public static string LookupText28() { return StringCache[28] ?? CacheText(28, 815, 11); }
        public static string LookupText29() { return StringCache[29] ?? CacheText(29, 826, 11); }
        public static string LookupText30() { return StringCache[30] ?? CacheText(30, 837, 9); }
        public static string LookupText31() { return StringCache[31] ?? CacheText(31, 846, 7); }
        public static string LookupText32() { return StringCache[32] ?? CacheText(32, 853, 7); }
        public static string LookupText33() { return StringCache[33] ?? CacheText(33, 860, 4); }
        /// <summary>
        /// LookupText34 has size 0, so LookupText35 begins at the same offset 864; PrintDocument
        /// compares the margins value with LookupText34.
        /// </summary>
        public static string LookupText34() { return StringCache[34] ?? CacheText(34, 864, 0); }
        public static string LookupText35() { return StringCache[35] ?? CacheText(35, 864, 5); }
        public static string LookupText36() { return StringCache[36] ?? CacheText(36, 869, 10); }
        public static string LookupText37() { return StringCache[37] ?? CacheText(37, 879, 9); }
        public static string LookupText38() { return StringCache[38] ?? CacheText(38, 888, 7); }
        public static string LookupText39() { return StringCache[39] ?? CacheText(39, 895, 4); }
        public static string LookupText40() { return StringCache[40] ?? CacheText(40, 899, 8); }
        public static string LookupText41() { return StringCache[41] ?? CacheText(41, 907, 6); }
        public static string LookupText42() { return StringCache[42] ?? CacheText(42, 913, 5); }
        public static string LookupText43() { return StringCache[43] ?? CacheText(43, 918, 10); }
        public static string LookupText44() { return StringCache[44] ?? CacheText(44, 928, 15); }
        public static string LookupText45() { return StringCache[45] ?? CacheText(45, 943, 13); }
        public static string LookupText46() { return StringCache[46] ?? CacheText(46, 956, 11); }
        public static string LookupText47() { return StringCache[47] ?? CacheText(47, 967, 14); }
        public static string LookupText48() { return StringCache[48] ?? CacheText(48, 981, 5); }
        public static string LookupText49() { return StringCache[49] ?? CacheText(49, 986, 4); }
        /// <summary>
        /// LookupText50 is the page-list key, read both as the pages argument and, for a range
        /// print, as the text given to PageCountExceeds.
        /// </summary>
        public static string LookupText50() { return StringCache[50] ?? CacheText(50, 990, 11); }
        public static string LookupText51() { return StringCache[51] ?? CacheText(51, 1001, 11); }
        public static string LookupText52() { return StringCache[52] ?? CacheText(52, 1012, 11); }
        /// <summary>
        /// LookupText53 is the orientation value that keeps the document's orientation;
        /// LookupText54 selects a whole-document print and turns collation off.
        /// </summary>
        public static string LookupText53() { return StringCache[53] ?? CacheText(53, 1023, 2); }
        public static string LookupText54() { return StringCache[54] ?? CacheText(54, 1025, 1); }
        public static string LookupText55() { return StringCache[55] ?? CacheText(55, 1026, 4); }
        public static string LookupText56() { return StringCache[56] ?? CacheText(56, 1030, 7); }
        public static string LookupText57() { return StringCache[57] ?? CacheText(57, 1037, 11); }
        public static string LookupText58() { return StringCache[58] ?? CacheText(58, 1048, 4); }
        public static string LookupText59() { return StringCache[59] ?? CacheText(59, 1052, 5); }
        public static string LookupText60() { return StringCache[60] ?? CacheText(60, 1057, 3); }
        public static string LookupText61() { return StringCache[61] ?? CacheText(61, 1060, 5); }
        public static string LookupText62() { return StringCache[62] ?? CacheText(62, 1065, 3); }
        /// <summary>
        /// LookupText63 and LookupText64 are the only document extensions PrintDocument accepts,
        /// matched against the lower-cased extension.
        /// </summary>
        public static string LookupText63() { return StringCache[63] ?? CacheText(63, 1068, 4); }
        public static string LookupText64() { return StringCache[64] ?? CacheText(64, 1072, 5); }
        public static string LookupText65() { return StringCache[65] ?? CacheText(65, 1077, 4); }
        public static string LookupText66() { return StringCache[66] ?? CacheText(66, 1081, 4); }
        public static string LookupText67() { return StringCache[67] ?? CacheText(67, 1085, 13); }
        /// <summary>
        /// LookupText68 is the longest entry, 75 bytes from offset 1098 to 1172.
        /// </summary>
        public static string LookupText68() { return StringCache[68] ?? CacheText(68, 1098, 75); }
        public static string LookupText69() { return StringCache[69] ?? CacheText(69, 1173, 7); }
        public static string LookupText70() { return StringCache[70] ?? CacheText(70, 1180, 12); }
        public static string LookupText71() { return StringCache[71] ?? CacheText(71, 1192, 7); }
        public static string LookupText72() { return StringCache[72] ?? CacheText(72, 1199, 6); }
        /// <summary>
        /// LookupText73 and LookupText74 are the keys for the zoom column and row counts;
        /// LookupText75 and LookupText76 are two more keys of the print section.
        /// </summary>
        public static string LookupText73() { return StringCache[73] ?? CacheText(73, 1205, 7); }
        public static string LookupText74() { return StringCache[74] ?? CacheText(74, 1212, 4); }
        public static string LookupText75() { return StringCache[75] ?? CacheText(75, 1216, 12); }
        public static string LookupText76() { return StringCache[76] ?? CacheText(76, 1228, 12); }
        /// <summary>
        /// LookupText77 to 79 are ReadIniValue's comment prefix and its section start and end
        /// markers. Each is a single byte, so Substring(1, Length - 2) strips exactly the two
        /// markers from a header.
        /// </summary>
        public static string LookupText77() { return StringCache[77] ?? CacheText(77, 1240, 1); }
        public static string LookupText78() { return StringCache[78] ?? CacheText(78, 1241, 1); }
        /// <summary>
        /// LookupText79 ends at byte 1242, the last byte of the 1243-byte table.
        /// </summary>
        public static string LookupText79() { return StringCache[79] ?? CacheText(79, 1242, 1); }

        /// <summary>
        /// The runtime runs this before the first access to any static member, so every lookup sees
        /// unmasked bytes.
        /// </summary>
        static StringTable()
        {
            // Slots start null, which the ?? in each lookup reads as not yet decoded.
            StringCache = new string[80];
            // Entries sit next to each other with no separators; only the offset and size in each
            // lookup mark where one entry ends.
            StringData = new byte[] {
            235, 200, 203, 204, 221, 220, 140, 201, 199, 205, 201, 196, 194, 135, 137, 136, 154, 232, 221, 220,
            158, 203, 212, 216, 146, 210, 194, 197, 223, 212, 216, 208, 170, 237, 231, 251, 174, 226, 227, 255,
            231, 163, 233, 239, 224, 232, 170, 198, 251, 245, 246, 246, 234, 191, 243, 237, 247, 253, 176, 229,
            254, 242, 180, 229, 152, 130, 134, 157, 139, 157, 204, 158, 146, 134, 131, 136, 128, 142, 129, 129,
            218, 211, 149, 152, 149, 154, 220, 142, 135, 129, 149, 209, 130, 159, 145, 213, 186, 185, 161, 167,
            186, 170, 190, 237, 172, 162, 173, 164, 230, 174, 183, 229, 185, 180, 170, 171, 187, 188, 168, 244,
            252, 144, 177, 191, 184, 184, 160, 245, 77, 78, 92, 9, 90, 71, 73, 13, 81, 74, 90, 68,
            6, 72, 66, 5, 78, 83, 93, 25, 122, 122, 106, 112, 125, 119, 117, 17, 69, 67, 70, 64,
            105, 127, 125, 123, 107, 33, 79, 108, 108, 109, 111, 117, 38, 96, 97, 113, 58, 111, 112, 124,
            62, 91, 89, 75, 95, 92, 84, 84, 54, 100, 96, 103, 31, 8, 28, 28, 28, 10, 66, 52,
            13, 22, 64, 2, 7, 9, 10, 10, 14, 91, 21, 22, 26, 22, 26, 4, 82, 7, 24, 20,
            86, 19, 1, 5, 38, 46, 48, 105, 40, 35, 45, 42, 98, 37, 47, 51, 102, 51, 44, 44,
            41, 123, 40, 43, 55, 49, 40, 56, 32, 115, 50, 52, 53, 54, 33, 38, 207, 139, 193, 221,
            142, 203, 195, 200, 209, 131, 206, 206, 210, 135, 215, 208, 202, 203, 215, 203, 202, 159, 216, 200,
            194, 223, 213, 201, 150, 216, 198, 149, 254, 227, 237, 169, 234, 253, 229, 251, 231, 241, 160, 229,
            233, 226, 247, 165, 244, 244, 236, 185, 237, 234, 236, 237, 253, 225, 228, 177, 229, 242, 224, 225,
            131, 133, 143, 201, 135, 155, 204, 139, 144, 140, 141, 193, 146, 143, 129, 197, 173, 146, 150, 157,
            145, 136, 143, 221, 179, 163, 185, 223, 179, 133, 134, 154, 184, 241, 232, 173, 185, 139, 185, 189,
            174, 166, 184, 146, 163, 179, 176, 172, 180, 188, 248, 176, 173, 255, 181, 179, 177, 188, 162, 163,
            179, 180, 160, 251, 127, 69, 73, 75, 66, 74, 12, 89, 77, 3, 83, 68, 82, 7, 64, 80,
            74, 87, 93, 65, 30, 76, 89, 73, 70, 90, 94, 86, 22, 67, 91, 21, 126, 99, 97, 122,
            46, 127, 126, 100, 108, 119, 101, 115, 40, 64, 97, 113, 74, 105, 113, 119, 106, 122, 110, 61,
            116, 114, 121, 125, 115, 115, 58, 64, 4, 10, 10, 5, 11, 79, 24, 2, 66, 4, 5, 21,
            70, 20, 12, 4, 8, 30, 28, 89, 14, 13, 21, 19, 6, 22, 2, 81, 5, 18, 0, 1,
            35, 37, 47, 58, 96, 26, 34, 44, 32, 47, 37, 97, 50, 40, 100, 54, 63, 47, 120, 42,
            54, 62, 46, 56, 54, 115, 32, 35, 63, 57, 32, 48, 216, 139, 219, 204, 218, 219, 197, 195,
            197, 208, 142, 228, 166, 201, 164, 198, 186, 201, 184, 192, 190, 207, 188, 201, 178, 214, 176, 213,
            182, 231, 180, 212, 138, 232, 136, 226, 142, 238, 140, 234, 130, 230, 128, 129, 134, 135, 132, 133,
            154, 155, 152, 153, 158, 159, 156, 157, 146, 147, 213, 145, 248, 151, 247, 149, 152, 235, 145, 233,
            158, 239, 152, 237, 135, 227, 132, 225, 181, 231, 145, 229, 151, 251, 149, 249, 159, 255, 142, 253,
            139, 243, 240, 241, 246, 247, 244, 245, 202, 203, 200, 201, 206, 207, 204, 205, 194, 148, 192, 174,
            198, 181, 196, 161, 218, 159, 216, 182, 222, 188, 220, 168, 210, 190, 208, 180, 214, 185, 212, 161,
            42, 43, 40, 41, 46, 47, 44, 45, 34, 35, 32, 33, 38, 39, 36, 37, 109, 59, 87, 57,
            76, 63, 87, 61, 80, 51, 95, 49, 89, 55, 95, 53, 10, 11, 8, 9, 14, 15, 12, 13,
            2, 3, 0, 1, 6, 7, 4, 70, 26, 110, 24, 107, 30, 109, 28, 120, 18, 125, 16, 101,
            22, 55, 20, 64, 106, 24, 104, 12, 110, 29, 108, 109, 98, 99, 96, 97, 102, 103, 100, 101,
            122, 123, 120, 121, 126, 127, 44, 15, 27, 29, 4, 20, 4, 30, 26, 19, 35, 39, 45, 57,
            47, 60, 63, 58, 45, 49, 36, 111, 62, 43, 55, 107, 34, 55, 43, 33, 49, 42, 40, 59,
            59, 63, 53, 33, 36, 62, 58, 33, 254, 196, 238, 192, 194, 202, 157, 254, 199, 215, 212, 200,
            200, 192, 215, 198, 213, 203, 209, 220, 205, 205, 221, 211, 213, 214, 228, 200, 198, 210, 199, 221,
            239, 238, 252, 199, 239, 226, 233, 238, 237, 239, 236, 224, 242, 226, 224, 225, 239, 235, 244, 252,
            230, 207, 238, 244, 252, 231, 255, 227, 255, 242, 250, 225, 139, 159, 129, 134, 128, 159, 141, 157,
            135, 145, 179, 136, 156, 130, 137, 132, 136, 156, 145, 151, 141, 140, 159, 156, 158, 154, 158, 150,
            140, 152, 155, 152, 169, 164, 184, 176, 189, 191, 190, 164, 172, 183, 146, 160, 168, 160, 161, 182,
            178, 190, 189, 173, 152, 173, 179, 176, 161, 187, 181, 180, 162, 131, 187, 251, 90, 79, 78, 89,
            79, 72, 73, 107, 80, 76, 77, 81, 71, 64, 65, 113, 85, 88, 87, 85, 81, 77, 81, 88,
            64, 84, 85, 97, 68, 94, 90, 65, 98, 100, 122, 96, 116, 96, 98, 121, 99, 111, 80, 96,
            97, 98, 119, 115, 127, 105, 108, 112, 125, 126, 112, 77, 115, 116, 117, 98, 127, 121, 98, 122,
            3, 8, 13, 36, 1, 11, 9, 30, 1, 2, 12, 8, 8, 0, 52, 0, 8, 24, 29, 23,
            10, 81, 12, 13, 6, 11, 94, 1, 6, 3, 23, 0, 57, 63, 39, 36, 30, 46, 43, 40,
            49, 51, 50, 40, 40, 51, 8, 36, 35, 52, 45, 45, 54, 54, 59, 53, 3, 38, 49, 61,
            63, 35, 45, 120, 155, 155, 202, 217, 205, 149, 220, 223, 203, 205, 212, 196, 212, 198, 212, 213,
            214, 210, 219, 216, 202, 214, 211, 211, 197, 220, 194, 213, 211, 207, 215, 208, 230, 251, 248, 253,
            231, 226, 237, 234, 231, 243, 228, 231, 168, 227, 235, 230, 180, 255, 247, 250, 230, 177, 238, 233,
            244, 189, 243, 226, 224, 114, 17, 35, 14, 80, 126, 13, 80, 100, 9, 64, 114, 194, 180, 137,
            131, 199, 180, 161, 188, 219, 156, 150, 157, 138, 145, 152, 156, 135, 208, 152, 133, 215, 132, 135,
            165, 191, 173, 170, 186, 170, 168, 237, 181, 170, 180, 169, 230, 166, 170, 229, 191, 181, 187, 171,
            167, 175, 168, 180, 189, 189, 240, 191, 185, 163, 244, 166, 95, 91, 88, 70, 92, 91, 73, 73,
            2, 65, 89, 1, 118, 99, 98, 86, 82, 90, 74, 73, 16, 79, 93, 90, 87, 117, 89, 69,
            95, 90, 85, 82, 111, 91, 103, 122, 122, 102, 99, 99, 110, 102, 102, 117, 86, 104, 119, 113,
            117, 107, 72, 118, 109, 124, 115, 113, 103, 126, 126, 98, 100, 120, 99, 102, 2, 2, 12, 13,
            11, 1, 42, 2, 13, 23, 5, 19, 14, 14, 0, 1, 31, 9, 48, 28, 31, 27, 25, 15,
            73, 40, 45 };
            // Each byte is XORed in place with its index and 170. The cast keeps the low eight
            // bits, so the mask repeats every 256 bytes: index 0 and index 256 both get 170.
            for (int i = 0; i < StringData.Length; i++)
            {
                StringData[i] = (byte)(StringData[i] ^ i ^ 170);
            }
        }
    }
}
