/*
 * Converts text for transport and storage: hex and Base64 forms for request parameters, a Base64
 * decoder that also shifts characters, and a reversible per-character XOR used for the password
 * kept in the ini file.
 */
using System;
using System.Text;

namespace PelroRen
{
    static class Secure
    {
        /// <summary>
        /// Appends each character's code as at least two lowercase hex digits; "ab" gives "6162",
        /// while codes above 0xFF produce three or four digits.
        /// </summary>
        public static string StringToHex(string str)
        {
            String one = "";

            foreach (Char w in str)
            {
                var g = System.Convert.ToInt32(w);
                one = one + String.Format("{0:x2}", System.Convert.ToUInt32(g.ToString()));
            }
            return one;
        }
        
      /// <summary>
      /// Encodes the input's UTF-8 bytes as Base64, with no character shift.
      /// </summary>
      public static string Encode(string input)
        {
            String s = "";
            s = input;
            s = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(s));
           return s;
        }

        /// <summary>
        /// Base64-decodes to UTF-8, then subtracts 1 from characters at even positions and 2 from
        /// those at odd positions; for example, decoded "bd" becomes "ab".
        /// </summary>
        public static string Decode(string input)
        {
            input = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(input));

            string s2 = "";

            char[] charArray = input.ToCharArray();
            for (int t = 0; t < charArray.Length; t++)
            {
                s2 = s2 + Convert.ToChar(charArray[t] - ((t % 2 == 0) ? 1 : 2));
            }
          return s2;
        }
        
        /// <summary>
        /// XORs each character code with 0x17, so 'a' (0x61) becomes 'v' (0x76). Applying the
        /// transform twice returns the input, which is why pswd_decode uses the same operation.
        /// </summary>
        public static string pswd_encode(string pswd)
        {
            String s="";
            
            int i ;
            char h;
            foreach (Char w in pswd)
            {
                i =System.Convert.ToInt32(w);
                h = (char)(i^0x17);
                s = s + h;
            }
            return s;
        }
        /// <summary>
        /// Reverses pswd_encode; an empty ini value decodes to an empty password.
        /// </summary>
        public static string pswd_decode(string inp)
        {
            string s = "";

            int i;
            char h;
            foreach (Char w in inp)
            {
                i = System.Convert.ToInt32(w);
                h = (char)(0x17 ^ i);
                s = s + h;
            }
            return s;
        }
    }
} 
