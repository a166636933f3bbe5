/*
 * Writes each item of an MDownloadSet as an item element with its fields as attributes. Each item
 * gets a parts element listing every part from ListAll, and each part gets a nodes element holding
 * its node entries. No container element is written, so the caller opens and closes the element
 * that DownloadXmlLoader later receives as its root.
 */
using System;
using Sync.Common;
using Sync.Database.Xml.Impls;
using System.Xml;

namespace Sync.Database.Xml.Parsers
{
    class DownloadXmlSaver
    {
        public static void Save(MDownloadSet set, XmlWriter xmlw)
        {
            foreach (var kv in set.Items)
            {
                xmlw.WriteStartElement("item");
                SaveItem(kv.Value, xmlw);
                xmlw.WriteEndElement();

            }
        }
        static void SaveItem(MDownloadItem item, XmlWriter xmlw)
        {
            xmlw.WriteAttributeString("id", item.Id.ToString());
            xmlw.WriteAttributeString("st", item.ST.ToString());
            xmlw.WriteAttributeString("stor", item.Stor);
            xmlw.WriteAttributeString("size", item.Size.ToString());
            xmlw.WriteAttributeString("path", item.Path);
            xmlw.WriteAttributeString("mtime", item.MTime.ToString());
            xmlw.WriteAttributeString("lmtime", item.LMTime.ToString());
            xmlw.WriteAttributeString("stat", item.Stat.Stat);
            xmlw.WriteAttributeString("dl", item.DownloadId);
            xmlw.WriteAttributeString("pre", item.Prepared);
            xmlw.WriteAttributeString("uri", item.Uri.ToString());
            // parts is written even when ListAll yields nothing, so on reload the loader always
            // clears and replaces the item's Parts.
            xmlw.WriteStartElement("parts");

            foreach (var p in item.ListAll())
            {
                xmlw.WriteStartElement("p");
                SaveItemPart(p, xmlw);
                xmlw.WriteEndElement();

            }
            xmlw.WriteEndElement();
        }
        static void SaveItemPart(DownloadMeta.Part p, XmlWriter xmlw)
        {
            xmlw.WriteAttributeString("index", p.Index.ToString());
            xmlw.WriteAttributeString("id", p.Id);
            xmlw.WriteAttributeString("crc", p.Crc.ToString());
            xmlw.WriteAttributeString("size", p.Size.ToString());

            // range goes out through ToString and comes back through XRange.Parse, so the two
            // formats must stay in step.
            xmlw.WriteAttributeString("range", p.Range.ToString());

            xmlw.WriteStartElement("nodes");
            foreach (var q in p.Nodes)
            {
                // Nodes are written as p elements too, and the loader reads every child of nodes
                // whatever its name. For example, a part with two nodes gives <p ...><nodes><p a d
                // w/><p a d w/></nodes></p>.
                xmlw.WriteStartElement("p");
                SaveItemNode(q, xmlw);
                xmlw.WriteEndElement();
            }
            xmlw.WriteEndElement();
        }
        static void SaveItemNode(DownloadMeta.Node n, XmlWriter xmlw)
        {
            xmlw.WriteAttributeString("a", n.Access.ToString());
            xmlw.WriteAttributeString("d", n.Addr);
            xmlw.WriteAttributeString("w", n.Weight.ToString());
        }

    }
}
