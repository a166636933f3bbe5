/*
 * Writes an MLtrSet tree as nested XML by walking it from the root, opening each item's element on
 * entry and closing it on exit, so the nesting follows the parent links. The root item gets no
 * element of its own. Its attributes, plus v and seed, go onto the element the caller already
 * opened, which is the layout LtrMPLoader expects.
 */
using Sync.Common;
using Sync.Database.Xml.Impls;
using System.Xml;

namespace Sync.Database.Xml.Parsers
{
    static class LtrMPSaver
    {
        public static void Save(MLtrSet ltr, string dir)
        {
            // This overload writes to ~$ltr.db inside dir and wraps the tree in a tree element;
            // the writer is closed even when writing throws.
            string path = XPath.Combine(dir, "~$ltr.db");
            XmlWriter xw = Nano.Xml.XmlKit.CreateXmlWriter(path);
            try
            {
                xw.WriteStartDocument();
                xw.WriteStartElement("tree");
                Save(ltr, xw);
                xw.WriteEndElement();
                xw.WriteEndDocument();
            }
            finally
            {
                xw.Close();
            }
        }
        public static void Save(MLtrSet ltr, XmlWriter xmlw)
        {
            XTree.WalkTree<MLtrSet.LMPItem>(ltr.Root, p => p.Children.Values, (parent, item, isBegin) => SaveTree(ltr, parent, item, isBegin, xmlw));
        }
        static bool SaveTree(MLtrSet ltr, MLtrSet.LMPItem parent, MLtrSet.LMPItem item, bool isBegin, XmlWriter xmlw)
        {
            if (isBegin)
            {
                BeginSaveTreeItem(ltr, parent, item, xmlw);
                return true;
            }
            else
            {
                EndSaveTreeItem(ltr, parent, item, xmlw);
                return true;
            }
        }
        static void BeginSaveTreeItem(MLtrSet ltr, MLtrSet.LMPItem parent, MLtrSet.LMPItem item, XmlWriter xmlw)
        {
            // A null parent marks the root, whose attributes land on the caller's open element
            // instead of a new item element.
            if (parent == null)
            {
                xmlw.WriteAttributeString("v", "1");
                xmlw.WriteAttributeString("seed", ltr.Seed.ToString());
            }
            else
            {
                xmlw.WriteStartElement("item");
            }
            xmlw.WriteAttributeString("id", item.Id.ToString());
            xmlw.WriteAttributeString("lv", item.LV.ToString());
            xmlw.WriteAttributeString("rv", item.RV.ToString());
            xmlw.WriteAttributeString("rcv", item.RCV.ToString());
            xmlw.WriteAttributeString("attr", item.Attr.ToString());
            xmlw.WriteAttributeString("name", item.Name);
            xmlw.WriteAttributeString("stor", item.Stor);
            xmlw.WriteAttributeString("size", item.Size.ToString());
        }
        static void EndSaveTreeItem(MLtrSet ltr, MLtrSet.LMPItem parent, MLtrSet.LMPItem item, XmlWriter xmlw)
        {
            // Only non-root items opened an element, so only they close one here.
            if (parent != null)
                xmlw.WriteEndElement();
        }
    }
}
