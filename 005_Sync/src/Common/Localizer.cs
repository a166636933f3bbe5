/*
 * Keeps a process-wide, thread-safe table from message keys to format strings. It formats with the
 * table entry when the key is present, or with the key itself otherwise; L is a shorter alias.
 */
using System.Collections.Concurrent;

namespace Sync.Common
{
    public class XLange
    {
        public ConcurrentDictionary<string, string> Items { get; private set; }
        public XLange()
        {
            Items = new ConcurrentDictionary<string, string>();
        }

        public string Get(string format, params object[] args)
        {
            string val;
            if (Items.TryGetValue(format, out val))
                return string.Format(val, args);
            else
                return string.Format(format, args);
        }

        /// <summary>
        /// TryAdd keeps the first value for a key: registering a duplicate key returns false and
        /// leaves the old text in place.
        /// </summary>
        public bool Set(string key, string value)
        {
            return Items.TryAdd(key, value);
        }
    }

    public class Localizer
    {
        public static XLange Instance { get; private set; }
        static Localizer()
        {
            Instance = new XLange();
        }

        public static string Get(string format, params object[] args)
        {
            return Instance.Get(format, args);
        }
    }

    /// <summary>
    /// Localizer under its short name.
    /// </summary>
    public class L : Localizer
    {
    }
}
