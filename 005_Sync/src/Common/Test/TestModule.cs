/*
 * Holds XML test data for one module, keyed by lowercased case name so lookups ignore case.
 * Unknown cases fall back to the entry stored as "def".
 */
using System;
using System.Collections.Generic;

namespace Sync.Common.Test
{
    public class TestModule
    {
        public string Name;
        private Dictionary<string, string> Xmls;
        private Dictionary<string, string> Jsons;

        public TestModule()
        {
            Jsons = new Dictionary<string, string>();
            Xmls = new Dictionary<string, string>();
        }

        public void AddXml(string _case, string xml)
        {
            string key = _case.ToLowerInvariant();
            // Adding a second XML for the same case, even one that differs only in letter case,
            // throws ArgumentException.
            Xmls.Add(key, xml);
        }

        public string GetXml(string _case)
        {
            string xml;
            string key = _case.ToLowerInvariant();
            if (Xmls.TryGetValue(key, out xml))
                return xml;
            // If "def" is missing as well, this throws KeyNotFoundException.
            return Xmls["def"];
        }

        public string Get(string _case, string type)
        {
            string key = _case.ToLowerInvariant();
            if (type == "xml")
                return GetXml(_case);
            // Only the exact, case-sensitive type "xml" is served.
            throw new NotSupportedException();
        }
    }
}
