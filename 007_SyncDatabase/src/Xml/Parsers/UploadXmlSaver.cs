/*
 * Writes an upload set through an XmlWriter in the layout UploadXmlLoader reads. A version
 * attribute goes on the element the caller has already opened. Then one "item" element is written
 * per entry, with parts and nodes nested as "p" elements under "parts" and "nodes".
 */
using System.Xml;

namespace Sync.Database.Xml.Parsers {

  using MSet = Database.Xml.Impls.MUploadSet;
  using MItem = Impls.MUploadItem;

  internal class UploadXmlSaver {

    public static void Save(MSet set, XmlWriter xmlw) {
      // The attribute is written to the caller's open element, so it must come before any child
      // element is started.
      xmlw.WriteAttributeString("v", "1");
      foreach (var kv in set.Items) {
        xmlw.WriteStartElement("item");
        SaveItem(kv.Value, xmlw);
        xmlw.WriteEndElement();
      }
    }

    private static void SaveItem(MItem item, System.Xml.XmlWriter xmlw) {
      xmlw.WriteAttributeString("id", item.Id.ToString());
      xmlw.WriteAttributeString("st", item.ST.ToString());
      xmlw.WriteAttributeString("stor", item.Stor);
      xmlw.WriteAttributeString("path", item.Path);
      xmlw.WriteAttributeString("mtime", item.MTime.ToString());
      xmlw.WriteAttributeString("stat", item.Stat.Stat);
      xmlw.WriteAttributeString("err", item.ErrorCount.ToString());
      xmlw.WriteAttributeString("up", item.UploadId);
      xmlw.WriteAttributeString("uri", item.Uri.ToString());
      xmlw.WriteStartElement("parts");
      foreach (var p in item.Parts) {
        xmlw.WriteStartElement("p");
        SaveItemPart(p, xmlw);
        xmlw.WriteEndElement();
      }
      xmlw.WriteEndElement();
      // The "nodes" element is written even when Nodes is null, so the loader reads back an empty
      // list.
      xmlw.WriteStartElement("nodes");
      if (item.Nodes != null) {
        foreach (var p in item.Nodes) {
          xmlw.WriteStartElement("p");
          SaveItemNode(p, xmlw);
          xmlw.WriteEndElement();
        }
      }
      xmlw.WriteEndElement();
    }

    private static void SaveItemPart(UploadMeta.Part p, XmlWriter xmlw) {
      xmlw.WriteAttributeString("index", p.Index.ToString());
      // The attribute is left out for a null hash; the loader checks HasAttribute to keep Sha1
      // null.
      if (p.Sha1 != null) xmlw.WriteAttributeString("sha1", System.Convert.ToBase64String(p.Sha1));
      xmlw.WriteAttributeString("size", p.Size.ToString());
      xmlw.WriteAttributeString("range", p.Range.ToString());
      xmlw.WriteAttributeString("cmtid", p.CommitId);
    }

    private static void SaveItemNode(UploadMeta.Node n, XmlWriter xmlw) {
      xmlw.WriteAttributeString("d", n.Addr);
    }
  }
}
