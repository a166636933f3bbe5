using System;
using Microsoft.Win32;

namespace PeldaVex
{
    /// <summary>
    /// Registry helpers that never throw; failures read as default(T) or write nothing.
    /// </summary>
    public class RegistryHelper
    {
        public static T ReadValue<T>(RegistryKey baseKeyName, string subKeyName, string keyName)
        {
            T t = default(T);
            try
            {
                using (RegistryKey k = baseKeyName.OpenSubKey(subKeyName))
                if (k != null)
                {
                    // A stored value of another type, such as a DWORD read as string, fails the
                    // cast and yields default(T).
                    t = (T)k.GetValue(keyName);
                }
            }
            catch
            {
                //Added to ensure return type is set as default type and at the same time disable
                //any exception thrown.
            }
            return t;//return the value 
        }

        /// <summary>
        /// Creates the subkey if it is missing. A string T stores REG_SZ.
        /// </summary>
        public static void WriteValue<T>(RegistryKey baseKeyName, string subKeyName, string keyName, T value)
        {
            try
            {
                using (RegistryKey rk = baseKeyName.CreateSubKey(subKeyName))
                if (rk != null)
                    rk.SetValue(keyName, value);
            }
            catch
            {
                //nothing to do
            }
        }
    }
}
