/*
 * Stores the user's list of main items as a "main" XML document with a v attribute, the owning
 * user id and an items section. Open needs the file to exist and rejects a document written for
 * another user; Create starts with an empty set and saves it at once. Open and Create put any
 * failure into Stat and log it; Persist does the same, unlike the sync and ctrl stores, which only
 * log.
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
    internal class XmlMainStore : MainStore
    {
        public IXmlDataFile Data { get; internal set; }
        private object m_dataMetux;

        public XmlMainStore(DataManager dm, IXmlDataFile data) : base(dm)
        {
            Data = data;
            m_dataMetux = new object();
        }

        public void Open()
        {
            try
            {
                Data.Open(false); 
                Setup(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception err)
            {
                Stat = XResult.Parse(err);
                Log.w(err, "[Data] XmlMainSet.Open({0}):{1}", Data.Path, err.FullMessage());
            }
        }

        public void Create()
        {
            try
            {
                Data.Open(true);
                Init(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception err)
            {
                Log.w(err, "Create MainStore {0}", err.Message);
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
                Log.w(err, "Persist");
                Stat = XResult.Parse(err);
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
                Data.Delete();
                Data = null;
            }
        }

        internal static void Init(DataManager dm, XmlMainStore s, IXmlDataFile data)
        {
            s.Meta = new MainSet(s);

            Dump(dm, s, data);
        }
        internal static void Setup(DataManager dm, XmlMainStore s, IXmlDataFile data)
        {
            XmlDocument xmlDoc = data.OpenDocument();
            // The document root must be "main"; any other root gives a null element and Setup
            // fails, which Open records in Stat.
            Setup(dm, s, xmlDoc.SelectSingleNode("main") as XmlElement);
        }
        internal static void Setup(DataManager dm, XmlMainStore s, XmlElement main)
        {
            // main
            long userId = long.Parse(main.Attributes["user"].Value);
            // A file written for user 42 opened by a manager whose UserId is 7 fails here;
            // DataManager then creates a fresh, empty store in its place.
            G.Verify(userId == dm.UserId, "LERR_DATA_USER_ID_NOT_MATCHED");

            XmlElement items = XmlKit.SelectSingle(main, "items");
            var ms = new MainSet(s);
            if (items != null)
                MainXmlLoader.Load(items, ms);

            // Meta is replaced only after the items loaded, so a loader exception keeps the
            // previous set.
            s.Meta = ms;
        }

        /// <summary>
        /// Any error inside the write is logged and rethrown, so callers can record
        /// whether the save reached disk.
        /// </summary>
        internal static void Dump(DataManager dm, XmlMainStore s, IXmlDataFile data)
        {
            lock (s.m_dataMetux)
            {
                var xw = data.OpenCache();
                try
                {
                    xw.WriteStartDocument();
                    Dump(dm, s, xw);
                    xw.WriteEndDocument();
                    xw.Flush();

                    xw.Close();

                    data.Flush();
                }
                catch (Exception err)
                {
                    Log.w(err, "Dump");
                    xw.Close();
                    throw;
                }
            }
        }
        internal static void Dump(DataManager dm, XmlMainStore s, System.Xml.XmlWriter xmlw)
        {
            xmlw.WriteStartElement("main");
            xmlw.WriteAttributeString("v", "1");
            // The user attribute always comes from the manager, so each save stamps the current
            // user.
            xmlw.WriteAttributeString("user", dm.UserId.ToString());

            xmlw.WriteStartElement("items");
            // A null Meta still writes an empty items element.
            if (s.Meta != null)
                MainXmlSaver.Save(s.Meta as MainSet, xmlw);
            xmlw.WriteEndElement();
            xmlw.WriteEndElement();
        }
    }

}
