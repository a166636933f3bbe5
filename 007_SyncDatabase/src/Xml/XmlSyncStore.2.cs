/*
 * Keeps one sync entry in its own XML document behind an IXmlDataFile. The document is a sync
 * element carrying the entry's ids and uri, with a tree element for the item tree and an opq
 * element for the operation queue. Open parses an existing file into MSyncSet, MLtrSet and
 * MOpqSet. Create builds an empty store holding a Root item and writes it at once. Open and Create
 * return the result they keep in Stat, while Persist only logs a failure; Dump and Close share one
 * lock.
 */
using System;
using Sync.Common;
using Nano.Ext.Logs;
using System.Xml;
using Sync.Database.Xml.Impls;
using Sync.Database.Xml.Parsers;

namespace Sync.Database.Xml
{
    internal class XmlSyncStore : SyncStore
    {
        /// <summary>
        /// Lock shared by Dump and Close for this store.
        /// </summary>
        object m_dataMetux;
        public IXmlDataFile Data { get; private set; }

        public XmlSyncStore(DataManager dm, IXmlDataFile db, string path, string metaPath)
            : base(dm, path, metaPath)
        {
            Data = db;
            m_dataMetux = new object();
        }
        public XResult Open()
        {
            try
            {
                Data.Open(false);
                Setup(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception e)
            {
                Stat = XResult.Parse(e);
            }
            return Stat;
        }
        public XResult Create(string fsId, string st, long userId, XUri uri)
        {
            try
            {
                Data.Open(true);
                Init(Manager, this, fsId, st, userId, uri);
                Dump(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception e)
            {
                Stat = XResult.Parse(e);
            }
            return Stat;
        }

        public override void Persist()
        {
            try
            {
                // Nothing is written while Data is null. A failure is logged with MetaPath and not
                // rethrown, and Stat is left unchanged.
                if (Data != null)
                    Dump(Manager, this, Data);
            }
            catch (Exception e)
            {
                Log.w(e, "Presist {0}", MetaPath);
            }
        }

        /// <summary>
        /// Takes the lock of Dump, so a close never meets a save that is swapping the file.
        /// </summary>
        public override void Close()
        {
            lock (m_dataMetux)
            {
                Data.Close();
            }
        }
        public override void Distroy()
        {
            Data.Delete();
        }

        public static void Setup(DataManager dm, SyncStore store, IXmlDataFile db)
        {
            XmlDocument doc = db.OpenDocument();
            XmlElement e = XmlKit.SelectSingle(doc, "sync");

            Setup(dm, store, e);
        }
        public static void Setup(DataManager dm, SyncStore store, XmlElement e)
        {
            // The sync attributes, tree and opq are all parsed before any of them is assigned, so
            // a failure partway leaves the store's existing Meta, Ltr and Opq untouched.
            MSyncSet set = new MSyncSet(store);
            Setup(set, e);

            {
                XmlElement ltr = XmlKit.SelectSingle(e, "tree");
                MLtrSet m = new MLtrSet(dm, store);
                // The tree element is itself the root item and carries seed, matching what
                // LtrMPSaver writes onto it.
                LtrMPLoader.Load(m, ltr);

                ltr = XmlKit.SelectSingle(e, "opq");
                MOpqSet opq = new MOpqSet(store);
                OpqMPLoader.Load(opq, ltr);

                store.Opq = opq;
                store.Meta = set;
                store.Ltr = m;
            }
        }
        internal static void Setup(MSyncSet set, XmlElement e)
        {
            SyncMeta meta = new SyncMeta();
            meta.FsId = e.GetAttribute("fsid");
            // uid must be present and numeric; otherwise Int64.Parse throws and Open records the
            // error in Stat.
            meta.UserId = Int64.Parse(e.GetAttribute("uid"));
            meta.Uri = XUri.Parse(e.GetAttribute("uri"), '/');
            meta.ST = e.GetAttribute("st");
            set.Ctx = meta;
        }
        public static void Init(DataManager dm, SyncStore store, string fsId, string st, long uid, XUri uri)
        {
            MSyncSet set = new MSyncSet(store);
            set.Create(fsId, st, uid, uri);

            // init ltr
            MLtrSet ltr = new MLtrSet(dm, store);
            // A new tree holds only a parentless item named Root.
            ltr.Root = ltr.CreateItem(null, "Root", 16, 0, 0, "", 0, 0) as MLtrSet.LMPItem;

            store.Meta = set;
            store.Ltr = ltr;
            store.Opq = new MOpqSet(store);
        }
        public static void Dump(DataManager dm, XmlSyncStore store, IXmlDataFile db)
        {
            lock (store.m_dataMetux)
            {
                // The document is written to the cache writer, and db.Flush runs only after the
                // writer closed without error. On failure the writer is closed, the error logged
                // and rethrown.
                var xmlw = db.OpenCache();
                try
                {
                    xmlw.WriteStartDocument();
                    Dump(dm, store, xmlw);
                    xmlw.WriteEndDocument();

                    xmlw.Close();
                    db.Flush();
                }
                catch (Exception e)
                {
                    xmlw.Close();
                    Log.w(e, "Dump Sync Store failed");
                    throw;
                }
            }
        }
        public static void Dump(DataManager dm, SyncStore store, XmlWriter xmlw)
        {
            xmlw.WriteStartElement("sync");

            MSyncSet set = store.Meta as MSyncSet;
            if (set == null)
                return;

            Dump(store.Meta as MSyncSet, xmlw);

            xmlw.WriteStartElement("tree");
            // The tree and opq elements are written even when empty, so Setup finds both on
            // reload.
            if (store.Ltr != null)
                LtrMPSaver.Save(store.Ltr as MLtrSet, xmlw);
            xmlw.WriteEndElement();
            xmlw.WriteStartElement("opq");
            if (store.Ltr != null)
                OpqMPSaver.Save(store.Opq as MOpqSet, xmlw);
            xmlw.WriteEndElement();

            xmlw.WriteEndElement();

        }
        internal static void Dump(MSyncSet set, XmlWriter xmlw)
        {
            SyncMeta meta = set.Ctx;
            xmlw.WriteAttributeString("fsid", meta.FsId);
            // These four attributes are what Setup(MSyncSet, XmlElement) reads back; Uri goes out
            // through ToString and returns through XUri.Parse with '/'.
            xmlw.WriteAttributeString("uri", meta.Uri.ToString());
            xmlw.WriteAttributeString("uid", meta.UserId.ToString());
            xmlw.WriteAttributeString("st", meta.ST);
        }

    }
}
