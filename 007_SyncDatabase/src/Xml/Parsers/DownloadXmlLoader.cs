/*
 * Rebuilds an MDownloadSet from XML, the layout DownloadXmlSaver writes. Each child element of the
 * root becomes one MDownloadItem read from its attributes. An optional parts element becomes a
 * list of DownloadMeta.Part entries, and each part may hold a nodes list. Load empties the set
 * first, so afterwards it holds only what the XML lists.
 */
using System;
using Sync.Common;
using Sync.Database.Xml.Impls;
using System.Collections.Generic;
using System.Xml;

namespace Sync.Database.Xml.Parsers
{
    class DownloadXmlLoader
    {

        public static void Load(MDownloadSet set, XmlElement root)
        {
            // Clearing first makes a reload replace the set rather than merge into it.
            set.Items.Clear();

            LoadItems(set, root);
        }
        static void LoadItems(MDownloadSet set, XmlElement root)
        {
            // Child element names are not checked; every child is read as an item.
            foreach (var n in root.ChildNodes)
            {
                XmlElement item = n as XmlElement;
                MDownloadItem it = LoadTreeItem(set, item);
                // Items are keyed by the id attribute, and TryAdd keeps the first item when two
                // share an id.
                set.Items.TryAdd(it.Id, it);
            }
        }
        static MDownloadItem LoadTreeItem(MDownloadSet set, XmlElement item)
        {
            MDownloadItem it = new MDownloadItem();
            // A missing st attribute falls back to Ufa, which is passed as the default.
            it.ST = XmlKit.GetEnum<DownloadMeta.StorageType>(item, "st", DownloadMeta.StorageType.Ufa);
            it.Id = item.GetAttribute("id");
            it.Stor = item.GetAttribute("stor");
            it.Path = item.GetAttribute("path");
            it.DownloadId = item.GetAttribute("dl");
            it.Prepared = item.GetAttribute("pre");
            it.Uri = XUri.Parse(item.GetAttribute("uri"), '/');
            it.Stat.Stat = item.GetAttribute("stat");
            // mtime and size go through Int64.Parse, so a missing or non-numeric value throws and
            // aborts the whole load; lmtime is read through XmlKit.GetLong.
            it.MTime = Int64.Parse(item.GetAttribute("mtime"));
            it.LMTime = XmlKit.GetLong(item, "lmtime");
            it.Size = Int64.Parse(item.GetAttribute("size"));

            XmlNode parts = item.SelectSingleNode("parts");
            // Without a parts element the item keeps whatever Parts it was constructed with; with
            // one, the list is cleared and refilled in document order.
            if (parts != null)
            {
                it.Parts.Clear();
                LoadItemParts(set, it.Parts, (XmlElement)parts);
            }
            return it;
        }
        static void LoadItemParts(MDownloadSet set, List<DownloadMeta.Part> parts, XmlElement e)
        {
            foreach (var n in e.ChildNodes)
            {
                XmlElement pe = n as XmlElement;
                DownloadMeta.Part p = LoadItemPart(set, pe);
                parts.Add(p);
            }
        }
        static DownloadMeta.Part LoadItemPart(MDownloadSet set, XmlElement e)
        {
            var p = new DownloadMeta.Part();
            // index, crc and size are parsed strictly, crc as an unsigned 32-bit value, so each
            // must be present.
            p.Index = int.Parse(e.GetAttribute("index"));
            p.Crc = uint.Parse(e.GetAttribute("crc"));
            p.Id = e.GetAttribute("id");
            p.Size = int.Parse(e.GetAttribute("size"));
            p.Range = XRange.Parse(e.GetAttribute("range"));
            p.Nodes = new List<DownloadMeta.Node>();

            XmlNode nodes = e.SelectSingleNode("nodes");
            if (nodes != null)
            {
                foreach (var x in nodes.ChildNodes)
                {
                    XmlElement ne = x as XmlElement;
                    DownloadMeta.Node n = LoadItemNode(set, ne);
                    p.Nodes.Add(n);
                }
            }
            return p;
        }
        static DownloadMeta.Node LoadItemNode(MDownloadSet _, XmlElement e)
        {
            DownloadMeta.Node n = new DownloadMeta.Node();
            n.Access = int.Parse(e.GetAttribute("a"));
            n.Addr = e.GetAttribute("d");
            n.Weight = int.Parse(e.GetAttribute("w"));
            return n;
        }

    }
}
