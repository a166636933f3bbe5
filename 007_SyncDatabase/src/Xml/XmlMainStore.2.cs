/*
 * Keeps the main database state, the list of sync entries, in one XML document behind an
 * IXmlDataFile. Create opens a new file, starts from an empty set and writes it. Open parses an
 * existing file into an MMainSet, and Persist rewrites the whole document. Create, Open and
 * Persist catch exceptions and record the outcome in Stat, so callers must check Stat after each
 * call. The file write in Dump holds a per-store lock, so two saves of one store do not
 * interleave.
 */
using System;
using Sync.Common;
using Nano.Ext.Logs;
using System.Xml;
using Sync.Database.Xml.Impls;
using System.Diagnostics;
using Nano.Ext;

namespace Sync.Database.Xml
{
    public class XmlMainStore : MainStore
    {
        /// <summary>
        /// Lock taken by Dump, so writes of one store to its cache file run one at a time.
        /// </summary>
        object m_dataMetux;
        public IXmlDataFile Data { get; private set; }

        public XmlMainStore(DataManager dm, IXmlDataFile db)
            : base(dm)
        {
            Data = db;
            m_dataMetux = new object();
        }

        public void Create()
        {
            try
            {
                Data.Open(true);
                Init(Manager, this);
                // Writing right after Init puts a loadable document with empty meta and items into
                // the data file.
                Dump(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception e)
            {
                Stat = XResult.Parse(e);
            }
        }

        public void Open()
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
        }

        public override void Persist()
        {
            try
            {
                Dump(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception e)
            {
                Stat = XResult.Parse(e);
            }
        }
        public override void Distroy()
        {
            Data.Close();
            Data.Delete();
        }
        public override void Close()
        {
            Data.Close();
        }

        public static void Setup(DataManager dm, MainStore store, IXmlDataFile db)
        {
            XmlDocument doc = db.OpenDocument();
            // The main element holds a meta element and an items element, the layout Dump writes.
            XmlElement e = XmlKit.SelectSingle(doc, "main");
            Setup(dm, store, e);
        }
        public static void Setup(DataManager dm, MainStore store, XmlElement e)
        {
            // The set is fully parsed before it is assigned, so a parse failure leaves store.Meta
            // as it was.
            MMainSet set = new MMainSet(store);           
            Setup(set, e);
            store.Meta = set;
        }
        public static void Init(DataManager dm, MainStore store)
        {
            MMainSet set = new MMainSet(store);
            set.Ctx = new MainMeta();
            store.Meta = set;
        }
        /// <summary>
        /// Writes to the cache writer first and only calls db.Flush after the whole document closed
        /// cleanly; on failure the writer is closed, the error logged and rethrown, so Persist
        /// records it in Stat.
        /// </summary>
        public static void Dump(DataManager dm, XmlMainStore store, IXmlDataFile db)
        {
            lock (store.m_dataMetux)
            {
                var xmlw = db.OpenCache();
                try
                {
                    xmlw.WriteStartDocument();
                    Dump(dm, store, xmlw);
                    xmlw.WriteEndDocument();

                    xmlw.Flush();
                    xmlw.Close();
                    db.Flush();
                }
                catch (Exception e)
                {
                    Log.w(e, "Dump MainStore");
                    xmlw.Close();
                    throw;
                }
            }
        }
        public static void Dump(DataManager dm, MainStore store, XmlWriter xmlw)
        {
            xmlw.WriteStartElement("main");

            // meta is always written empty. On load its presence alone makes Setup create a fresh
            // MainMeta, so no Ctx content is kept across a save.
            xmlw.WriteStartElement("meta");
            xmlw.WriteEndElement();

            xmlw.WriteStartElement("items");
            // With no Meta the items element is still written, empty, so the document stays
            // loadable.
            if (store.Meta != null)
            {
                var list = store.Meta.ListSyncs();
                foreach (var item in list)
                {
                    xmlw.WriteStartElement("item");

                    xmlw.WriteAttributeString("fsid", item.FsId);
                    xmlw.WriteAttributeString("root", item.Path);
                    xmlw.WriteAttributeString("uri", item.Uri.ToString());
                    xmlw.WriteAttributeString("stat", item.Stat.Stat);
                    xmlw.WriteAttributeString("msg", item.Stat.Message);
                    xmlw.WriteAttributeString("st", item.ST);
                    xmlw.WriteAttributeString("sst", item.SST);
                    xmlw.WriteAttributeString("ssv", item.SSV.ToString());
                    xmlw.WriteAttributeString("ssm", item.SSM.ToString());
                    xmlw.WriteAttributeString("ctime", item.CTime.ToString());
                    xmlw.WriteAttributeString("status", item.Status);
                    xmlw.WriteAttributeString("name", item.Name);
                    xmlw.WriteAttributeString("fullpath", item.FullPath);

                    xmlw.WriteStartElement("cfg");
                    // Cfg is stored as JSON text inside a cfg child element and parsed back by
                    // Setup.
                    xmlw.WriteString(Nano.Json.Ext.JExtention.Dump(item.Cfg));
                    xmlw.WriteEndElement();

                    xmlw.WriteEndElement();

                }
            }

            xmlw.WriteEndElement();

            xmlw.WriteEndElement();

        }
        internal static void Setup(MMainSet set, XmlElement e)
        {
            Debug.Assert(e != null);
            var metaNode = e.SelectSingleNode("meta");
            // Ctx is set only when a meta element exists; otherwise it keeps whatever MMainSet's
            // constructor gave it.
            if (metaNode != null)
                set.Ctx = new MainMeta();

            set.Items.Clear();
            XmlNode node = e.SelectSingleNode("items");
            // That each child is an item element is checked only by Debug.Assert, so release
            // builds do not enforce it.
            foreach (var n in node)
            {
                XmlElement item = n as XmlElement;
                Debug.Assert(item != null && item.Name == "item");
                MainMeta.Item it = new MainMeta.Item();
                it.FsId = item.GetAttribute("fsid");
                it.Path = item.GetAttribute("root");
             
                it.Status = item.GetAttribute("status");
                it.ST = item.GetAttribute("st");
                it.SST = item.GetAttribute("sst");
                it.Name = item.GetAttribute("name");
                it.SSV = Int64.Parse(item.GetAttribute("ssv"));
                it.SSM = Int64.Parse(item.GetAttribute("ssm"));
                // ctime is optional and defaults to the current XTime.UtcNow; ssv and ssm are
                // parsed strictly and throw when missing.
                it.CTime = XmlKit.GetLong(item, "ctime", XTime.UtcNow);
                it.Uri = XUri.Parse(item.GetAttribute("uri"), '/');
                // Stat starts from XResult.OK and then takes the saved stat and msg strings.
                it.Stat = XResult.OK;
                it.Stat.Stat = item.GetAttribute("stat");
                it.Stat.Message = item.GetAttribute("msg");
                it.Cfg = Nano.Json.JNode.NewObject();
                it.FullPath = item.GetAttribute("fullpath");

                var cfgnode = item.SelectSingleNode("cfg");
                // An absent or empty cfg leaves Cfg as the empty JSON object created above.
                if (cfgnode != null && cfgnode.InnerText != null && cfgnode.InnerText != "")
                {
                    it.Cfg = Nano.Json.JNode.Parse(cfgnode.InnerText);
                } 
                // Entries are keyed by fsid, and TryAdd keeps the first when two share one.
                set.Items.TryAdd(it.FsId, it);
            }
        }
    }
}
