/*
 * Keeps a process-wide registry of TestModule objects keyed by lowercased module name. Obtain
 * returns the existing module or registers a new one. GetXml and LoadXml read case XML from a
 * module that must already be registered. The static dictionary is not locked.
 */
using System;
using System.Xml;
using System.Collections.Generic;

namespace Sync.Common.Test
{
    public class TestResource
    {
        public static Dictionary<string, TestModule> Modules;

        static TestResource()
        {
            Modules = new Dictionary<string, TestModule>();
        }

        public static TestModule Obtain(string module)
        {
            TestModule mod;
            string key = module.ToLowerInvariant();
            if (Modules.TryGetValue(key, out mod))
                return mod;
            mod = new TestModule();
            mod.Name = module;
            Modules.Add(key, mod);
            return mod;
        }

        public static string GetXml(string module, string _case)
        {
            string key = module.ToLowerInvariant();
            // An unregistered module makes this indexer throw KeyNotFoundException.
            return Modules[key].Get(_case, "xml");
        }

        public static XmlDocument LoadXml(string module, string _case)
        {
            string xml = GetXml(module, _case);
            return XmlKit.LoadXml(xml, true);
        }
    }
}
