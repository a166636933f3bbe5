/*
 * Sets up a separate test AppDomain from an XML description or from explicit arguments. It
 * resolves a base directory, creates a TestDomain folder under it named after the domain, and
 * copies each listed library, optionally with its pdb, into that folder. It then creates the
 * AppDomain there, and CreateInstance builds objects from CurrentAssembly inside it. Init must run
 * before CreateInstance, because Domain stays null until then.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

namespace Sync.Common.Test
{
    /// <summary>
    /// a help class to look after testing domain.
    /// </summary>
    internal class DomainManager
    {
        // use standard appDomain name, so need only one testing appDomain on a testing runtime.
        public TestDomain Domain { get; protected set; }
        public string Name { get; protected set; }
        public string BaseDir { get; protected set; }
        public string CurrentAssembly { get; protected set; }

        /// <summary>
        /// The text is encoded as UTF-8 and parsed with comments skipped. The root element is then
        /// read by the XmlElement overload.
        /// </summary>
        public void Init(string xml)
        {
            XmlDocument doc = new XmlDocument();
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreComments = true;
            byte[] data = System.Text.Encoding.UTF8.GetBytes(xml);
            using (MemoryStream ms = new MemoryStream(data))
            {
                doc.Load(XmlReader.Create(ms, settings));
                Init(doc);
            }
        }

        public void Init(XmlDocument doc)
        {
            Init(doc.DocumentElement);
        }

        /// <summary>
        /// Reads dir, name and asm from the root, and one library per item child of a libraries
        /// element. That element is required: without it libsEle is null and the next line throws.
        /// </summary>
        public void Init(XmlElement e)
        {
            string dir = e.HasAttribute("dir") ? e.GetAttribute("dir") : null;
            string name = e.HasAttribute("name") ? e.GetAttribute("name") : null;
            string asm = e.HasAttribute("asm") ? e.GetAttribute("asm") : null;
            List<Item> list = new List<Item>();
            var libsEle = e.SelectSingleNode("libraries") as XmlElement;
            string basePath = MakePath(libsEle.HasAttribute("path") ? libsEle.GetAttribute("path") : null);
            // init libraries
            foreach (var libObj in libsEle.ChildNodes)
            {
                var lib = libObj as XmlElement;
                // Every child of libraries must be an item element.
                Debug.Assert(lib != null && lib.Name == "item");
                // The item's path attribute is the source file name under the libraries path. Its
                // name attribute is the file name given to the copy.
                var item = new Item()
                {
                    BaseDir = basePath,
                    Name = lib.GetAttribute("name"),
                    SubFileName = lib.GetAttribute("path"),
                    IncludePdb = lib.GetAttribute("pdb") != "false"
                };
                list.Add(item);
            }
            Init(dir, name, asm, list);
        }

        public void Init(string dir=null, string name=null, string asm=null, IEnumerable<Item> libs = null)
        {
            BaseDir = MakePath(dir);
            Name = name ?? "AutoTest";
            // The defaults are "AutoTest" for the name and, for the assembly, the full name of the
            // assembly that contains DomainManager.
            CurrentAssembly = asm ?? this.GetType().Assembly.FullName;
            // create domain
            Domain = CreateDomain(BaseDir, Name);
            // The AppDomain itself is created only inside InitDomain, so libs must be supplied for
            // CreateInstance to have a domain to use.
            if( libs != null )
                InitDomain(Domain, libs);
        }

        public object CreateInstance(string typeName)
        {
            return Domain.CreateInstance(CurrentAssembly, typeName);
        }

        TestDomain CreateDomain(string dir, string name)
        {
            string path = Path.Combine(dir, name);
            return new TestDomain(path);
        }

        void InitDomain(TestDomain domain, IEnumerable<Item> libs)
        {
            foreach (var item in libs)
            {
                string path = MakePath(item.BaseDir);
                string subFileName = item.SubFileName;
                // up release file
                domain.UpdateBinaryAndPdb(path, item.SubFileName, item.Name, item.IncludePdb);
            }
            // create domain to execute testing
            domain.CreateDomain(Name);
        }

        string MakePath(string path)
        {
            if (path == null) return AppDomain.CurrentDomain.BaseDirectory;
            else if (path.StartsWith(".")) return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path);
            return path;
        }

        public struct Item
        {
            public string Name;
            public string BaseDir;
            public string SubFileName;
            public bool IncludePdb;
        }
    }
}
