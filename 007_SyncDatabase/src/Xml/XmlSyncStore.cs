/*
 * Stores one synced folder's data as a "data" XML document with a v attribute and three parts: the
 * identity section (sync), the ltr set and the opq set. Create opens the file with creation
 * allowed, records the identity and saves; Open needs the file to exist and loads all three parts.
 * Each save writes the whole document to the data file's cache and swaps it in through Flush under
 * a per-store lock. Open and Create put failures into Stat; Persist only logs them.
 */
using Sync.Common;
using Sync.Database;
using Sync.Database.Xml.Impls;
using Sync.Database.Xml.Parsers;
using System;
using System.Xml;
using Nano.Ext.Logs;

namespace Sync.Database.Xml
{
    internal class XmlSyncStore : SyncStore
    {
        public IXmlDataFile Data { get; internal set; }
        private object m_dataMetux;

        public XmlSyncStore(DataManager dm, IXmlDataFile data, string basePath, string metaPath) : base(dm, basePath, metaPath)
        {
            Data = data;

            m_dataMetux = new object();
        }

        public void Open()
        {
            try
            {
                // false requires the file to exist, so a missing store ends in a failed Stat.
                Data.Open(false);
                Setup(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception err)
            {
                Stat = XResult.Parse(err);
                Log.w(err, "[Data] XmlDataSet.Open({0}):{1}", MetaPath, err.FullMessage());
            }
        }
        public void Create(string id, string st, long userid, XUri uri)
        {
            try
            {
                Data.Open(true);
                Init(Manager, this, Data, id, st, userid, uri);
                Stat = XResult.OK;
            }
            catch (Exception err)
            {
                Log.w(err, "Create SyncStore {0}", err.Message);

                Stat = XResult.Parse(err);
            }
        }

        public override void Persist()
        {
            try
            {
                if (Data != null)
                    Dump(Manager, this, Data);
            }
            catch (Exception err)
            {
                Log.w(err, "Persist:{0}", BasePath);
            }
        }
        public override void Close()
        {
            Data.Close();
        }
        public override void Distroy()
        {
            if (Data != null)
            {
                // Clearing Data makes later Persist calls write nothing.
                Data.Delete();
                Data = null;
            }
        }

        /// <summary>
        /// The identity is written into the document already on disk before the first Dump. A fresh
        /// empty file has no "data" root, so the root and the sync section are created here when
        /// missing.
        /// </summary>
        internal static void Init(DataManager dm, XmlSyncStore s, IXmlDataFile db, string id, string st, long userid, XUri uri)
        {
            // Meta must exist before XmlSetLoader.Save receives it; Ltr and Opq start empty.
            s.Ltr = new LtrSet(s);
            s.Opq = new OpqSet(s);
            s.Meta = new SyncSet(s);

            var doc = db.OpenDocument();
            var main = doc.SelectSingleNode("data") as XmlElement ?? doc.AppendChild(doc.CreateElement("data")) as XmlElement;
            var sync = main.SelectSingleNode("sync") as XmlElement ?? main.AppendChild(doc.CreateElement("sync")) as XmlElement;
            XmlSetLoader.Save(s.Meta as SyncSet, userid, id, st, uri, sync);

            Dump(dm, s, db);
        }
        internal static void Setup(DataManager dm, XmlSyncStore s, IXmlDataFile db)
        {
            XmlDocument xmlDoc = db.OpenDocument();
            Setup(dm, s, xmlDoc.SelectSingleNode("data") as XmlElement);
        }
        internal static void Setup(DataManager dm, XmlSyncStore s, XmlElement data)
        {
            // load sync
            var sync = data.SelectSingleNode("sync") as XmlElement;
            var meta = new SyncSet(s);
            XmlSetLoader.Load(meta, sync);
            // Each set is assigned as soon as it loads, so a failure in a later loader leaves the
            // earlier sets already replaced.
            s.Meta = meta;

            // load ltr
            var ltr = data.SelectSingleNode("ltr") as XmlElement;
            var ltrSet = new LtrSet(s);
            // A missing ltr or opq section leaves that set empty.
            if (ltr != null)
                XmlLtrLoader.Load(ltrSet, ltr);
            s.Ltr = ltrSet;

            // load opq
            var opq = data.SelectSingleNode("opq") as XmlElement;
            var opqSet = new OpqSet(s);
            if (opq != null)
                XmlOpqLoader.Load(opqSet, opq);
            s.Opq = opqSet;


            G.ValueRequired(s.Meta, "Data.Meta");
            G.ValueRequired(s.Ltr,  "Data.Ltr");
            G.ValueRequired(s.Opq,  "Data.Opq");
        }

        internal static void Dump(DataManager dm, XmlSyncStore s, IXmlDataFile db)
        {
            // The lock keeps concurrent saves of this store from using the single cache file at
            // once.
            lock (s.m_dataMetux)
            {
                // The cache writer is closed before db.Flush so everything written is in the cache
                // when Flush makes it current.
                var cache = db.OpenCache();

                try
                {
                    cache.WriteStartDocument();
                    Dump(dm, s, cache);
                    cache.WriteEndDocument();

                    cache.Flush();
                    cache.Close();

                    db.Flush();
                }
                catch (Exception err)
                {
                    // The writer is closed and the error rethrown; Persist only logs it, while
                    // Create records it in Stat.
                    Log.w(err, "Dump {0}", s.MetaPath);
                    cache.Close();
                    throw;
                }
            }
        }

        internal static void Dump(DataManager dm, XmlSyncStore s, XmlWriter xmlw)
        {            
            xmlw.WriteStartElement("data");
            xmlw.WriteAttributeString("v", "1");
            
            // sync
            XmlSetSaver.Save(s.Meta as SyncSet, xmlw);

            // ltr
            xmlw.WriteStartElement("ltr");
            // A null set still writes an empty element, so the section is always present in a
            // saved file.
            if(s.Ltr != null)
                XmlLtrSaver.Save(s.Ltr as LtrSet, xmlw);
            xmlw.WriteEndElement();

            // opq
            xmlw.WriteStartElement("opq");
            if(s.Opq != null)
                XmlOpqSaver.Save(s.Opq as OpqSet, xmlw);
            xmlw.WriteEndElement();

            xmlw.WriteEndElement();
        }
    }
}
