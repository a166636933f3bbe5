/*
 * Defines the three store kinds and the factory that builds them. Every store routes a command
 * first to its own OnExecute and, when that returns false, to the DataManager worker. StoreFactory
 * is a process-wide singleton: Open and Create pick the store kind from StoreParam.Name, place the
 * data file in the StoreParam.Path folder, read extra values from StoreParam.Data by reflection,
 * and back the store with a disk file or, when Type is Memory, with XML text kept in the Xmls
 * registry. Store-level open and create failures are recorded in Stat rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Xml;
using Sync.Common;

namespace Sync.Database
{
    public abstract class BaseStore : XRefObject, IStore
    {
        public DataManager Manager { get; }
        public BaseStore(DataManager dm)
        {
            Manager = dm;
        }

        public void Execute(DataCommand command)
        {
            // With the default OnExecute, commands go to the manager's worker; with no manager the
            // command is neither run nor signalled.
            if (!OnExecute(command))
                Manager?.Execute(command);
        }
        public virtual bool OnExecute(DataCommand cmd)
        {
            return false;
        }


        public abstract void Distroy();
        public abstract void Persist();
        public abstract void Close();

        protected override void OnDispose()
        {
            Close();
        }
    }

    public abstract class MainStore : BaseStore
    {
        public XResult Stat;
        public IMainSet Meta { get; internal set; }

        public MainStore(DataManager dm) : base(dm) { }
        public MainStore Retain()
        {
            Acquire();
            return this;
        }
    }

    public abstract class SyncStore : BaseStore
    {
        public string BasePath { get; }
        public string MetaPath { get; }
        public XResult Stat { get; internal set; }

        public ILtrSet Ltr { get; internal set; }
        public ISyncSet Meta { get; internal set; }
        public IOpqSet Opq { get; internal set; }

        public SyncStore(DataManager dm, string basePath, string metaPath) : base(dm)
        {
            BasePath = basePath;
            MetaPath = metaPath;
        }

        public SyncStore Retain()
        {
            Acquire();
            return this;
        }
    }

    public abstract class CtrlStore : BaseStore, IStore
    {
        public string BasePath { get; protected set; }
        public string MetaPath { get; protected set; }
        public XResult Stat { get; protected set; }

        public IDownloadSet Downloads { get; internal set; }
        public IUploadSet Uploads { get; internal set; }
        public IRecordSet Records { get; internal set; }

        public CtrlStore(DataManager dm, string basePath, string metaPath) : base(dm)
        {
            BasePath = basePath;
            MetaPath = metaPath;
        }

        public CtrlStore Retain()
        {
            Acquire();
            return this;
        }
    }

    public struct StoreParam
    {
        /// <summary>
        /// Folder that holds the store's data file, not the data file itself.
        /// </summary>
        public string Path;
        /// <summary>
        /// Store kind: "main", "sync" or "ctrl"; any other name makes Open and Create throw.
        /// </summary>
        public string Name;
        /// <summary>
        /// An anonymous object whose properties are read by name through SPV; main stores need
        /// none.
        /// </summary>
        public object Data;

        public StoreParam(string name, string path = null, object data = null)
        {
            Name = name;
            Path = path;
            Data = data;
        }
    }

    public class StoreFactory
    {
        public static StoreFactory Instance { get; }

        public Dictionary<string, string> Xmls { get; }
        /// <summary>
        /// Xml keeps data in files on disk and Memory keeps it in the Xmls registry; the choice
        /// applies to every store opened or created afterwards.
        /// </summary>
        public StoreType Type;

        StoreFactory()
        {
            Type = StoreType.Xml;
            Xmls = new Dictionary<string, string>();
        }

        static StoreFactory()
        {
            Instance = new StoreFactory();
        }


        public static T Open<T>(DataManager dm, StoreParam sp) where T : IStore
        {
            // The cast fails when T does not match the kind named in sp.Name, e.g. Open<SyncStore>
            // with Name "main".
            return (T)Open(dm, sp);
        }
        public static IStore Open(DataManager dm, StoreParam sp)
        {
            switch(sp.Name)
            {
                case "sync":    return OpenSyncStore(dm, sp);
                case "ctrl":    return OpenCtrlStore(dm, sp);
                case "main":    return OpenMainStore(dm, sp);
                default:
                    throw G.Error($"ERROR_INTERNAL_ERROR", "Not Supported store");
            }
        }
        internal static MainStore OpenMainStore(DataManager dm, StoreParam sp)
        {
            string dir = sp.Path;
            string path = XPath.Combine(dir, $"meta.dat");

            // Unlike the create path, no folder is made here, and the store opens its file without
            // creating it, so a missing file leaves a failed Stat.
            Xml.IXmlDataFile db = OpenXml(dm, path, Instance.Type);
            using(Xml.XmlMainStore ms = new Xml.XmlMainStore(dm, db))
            {
                ms.Open();
                // Retain runs before the using block disposes ms; every open and create path here
                // follows the same pattern.
                return ms.Retain();
            }
        }
        internal static SyncStore OpenSyncStore(DataManager dm, StoreParam sp)
        {
            // Path inside Data is the synced folder kept as BasePath, while sp.Path is the folder
            // of the store's own meta.dat.
            string basePath = (string)SPV(sp, "Path");
            string metPath = XPath.Combine(sp.Path, "meta.dat");

            Xml.IXmlDataFile db = OpenXml(dm, metPath, Instance.Type);
            using(Xml.XmlSyncStore ss = new Xml.XmlSyncStore(dm, db, basePath, sp.Path))
            {
                ss.Open();
                return ss.Retain();
            }
        }
        internal static CtrlStore OpenCtrlStore(DataManager dm, StoreParam sp)
        {
            string basePath = (string)SPV(sp, "Path");
            string path = XPath.Combine(sp.Path, "ctrl.dat");

            Xml.IXmlDataFile db  = OpenXml(dm, path, Instance.Type);
            using(Xml.XmlCtrlStore cs = new Xml.XmlCtrlStore(dm, db, basePath, sp.Path))
            {
                cs.Open();
                return cs.Retain();
            }
        }

        public static T Create<T>(DataManager dm, StoreParam sp) where T : IStore
        {
            return (T)Create(dm, sp);
        }
        public static IStore Create(DataManager dm, StoreParam sp)
        {
            switch(sp.Name)
            {
                case "sync":    return CreateSyncStore(dm, sp);
                case "ctrl":    return CreateCtrlStore(dm, sp);
                case "main":    return CreateMainStore(dm, sp);
                default:
                    throw G.Error($"ERROR_INTERNAL_ERROR", "Not Supported store");
            }
        }
        private static MainStore CreateMainStore(DataManager dm, StoreParam sp)
        {
            string dir = EnableDirectory(sp.Path);
            string path = XPath.Combine(dir, $"meta.dat");

            Xml.IXmlDataFile db = OpenXml(dm, path, Instance.Type);
            using (Xml.XmlMainStore ms = new Xml.XmlMainStore(dm, db))
            {
                ms.Create();
                return ms.Retain();
            }
        }
        private static CtrlStore CreateCtrlStore(DataManager dm, StoreParam sp)
        {
            string basePath = (string)SPV(sp, "Path");
            string dir = EnableDirectory(sp.Path);
            string path = XPath.Combine(dir, "ctrl.dat");

            Xml.IXmlDataFile db = OpenXml(dm, path, Instance.Type);
            using (Xml.XmlCtrlStore cs = new Xml.XmlCtrlStore(dm, db, basePath, dir))
            {
                cs.Create();
                return cs.Retain();
            }
        }
        private static SyncStore CreateSyncStore(DataManager dm, StoreParam sp)
        {
            string basePath =  (string)SPV(sp, "Path");
            string id       =  (string)SPV(sp, "Id");
            // The unbox needs Data.UserId to be exactly a long; an int there would throw.
            long userid     = (long)SPV(sp, "UserId");
            string st       =  (string)SPV(sp, "ST");
            XUri uri        = (XUri)SPV(sp, "Uri");

            string dir = EnableDirectory(sp.Path);
            string metPath = XPath.Combine(dir, "meta.dat");

            Xml.IXmlDataFile db = OpenXml(dm, metPath, Instance.Type);
            using (Xml.XmlSyncStore ht = new Xml.XmlSyncStore(dm, db, basePath, dir))
            {
                // Failures inside Create land in the store's Stat, so the caller checks Stat
                // rather than catching.
                ht.Create(id, st, userid, uri);
                return ht.Retain();
            }
        }

        public static object SPV(StoreParam sp, string name)
        {
            // Reads a named property from the anonymous Data object; Data must not be null because
            // its runtime type is taken first.
            return XReflex.GetPropertyValue(sp.Data, sp.Data.GetType(), name);
        }
        public static object SPV<T>(StoreParam sp, string name)
        {
            return XReflex.GetPropertyValue<T>(sp.Data, name);
        }

        public static string EnableDirectory(string path)
        {
            // In Memory mode no folder is made on disk and the path serves only as a registry key.
            if (Instance.Type == StoreType.Memory)
                return path;

            return XPath.EnableDirectory(path);
        }
        public static Xml.IXmlDataFile OpenXml(DataManager dm, string path, StoreType st)
        {
            // Xml gives a file-backed data file and Memory a registry-backed one; any other
            // StoreType throws NotSupportedException.
            if (st == StoreType.Xml)
                return new Xml.LocalDataFile(path);
            if (st == StoreType.Memory)
                return new Xml.MemDataFile(path);
            throw new NotSupportedException();
        }

        public void RegisterXml(string type, string path, string xml)
        {
            // Keys join type and path and ignore case: "sync" with "/A/Meta.dat" becomes
            // "sync/a/meta.dat". Add throws if the key is already present, so a document must be
            // removed before it is registered again.
            var key = (type + path).ToLowerInvariant();
            Xmls.Add(key, xml);
        }
        public void RemoveXml(string type, string path)
        {
            var key = (type + path).ToLowerInvariant();
            Xmls.Remove(key);
        }
        public bool XmlExists(string type, string path)
        {
            string xml;
            var key = (type + path).ToLowerInvariant();
            if (Xmls.TryGetValue(key, out xml))
            {
                // A registered document counts as existing even when its text is empty; only a
                // null entry does not.
                return xml != null;
            }
            return false;
        }

        public XmlDocument LoadXml(string type, string path)
        {
            string xml;
            var key = (type + path).ToLowerInvariant();
            if (Xmls.TryGetValue(key, out xml))
            {
                // Each call parses the stored text afresh, so edits to the returned document do
                // not change the registry.
                return XmlKit.LoadXml(xml, true);
            }
            return null;
        }
    }

}//namespace
