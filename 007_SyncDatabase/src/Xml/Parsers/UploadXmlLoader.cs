/*
 * Rebuilds an upload set from an XML element. The set is emptied first. Each child element then
 * becomes an MUploadItem keyed by its id, with its attributes read back under the names
 * UploadXmlSaver writes. Each item's "parts" and "nodes" children are read into the item's Parts
 * and Nodes lists.
 */
using System.Xml;
using Sync.Common;

namespace Sync.Database.Xml.Parsers {
  
  using MItem = Impls.MUploadItem;

  internal class UploadXmlLoader {

    public static void Load(Impls.MUploadSet set, XmlElement root) {
      // Clearing first makes a load replace the current contents instead of merging with them.
      set.Items.Clear();
      LoadItems(set, root);
    }

    private static void LoadItems(Impls.MUploadSet set, XmlElement root) {
      foreach (var c in root.ChildNodes) {
        var e = c as XmlElement;
        var m = LoadTreeItem(set, e);
        // If two elements share an id, TryAdd keeps the first one and ignores the later one.
        set.Items.TryAdd(m.Id, m);
      }
    }

    private static Impls.MUploadItem LoadTreeItem(Impls.MUploadSet set, XmlElement e) {
      var it = new MItem();
      it.ST = e.GetEnum("st", UploadMeta.StorageType.Ufa);
      it.Id = e.GetAttribute("id");
      it.Stor = e.GetAttribute("stor");
      it.Path = e.GetAttribute("path");
      it.UploadId = e.GetAttribute("up");
      it.Uri = XUri.Parse(e.GetAttribute("uri"), '/');
      it.Stat.Stat = e.GetAttribute("stat");
      it.ErrorCount = e.GetInt("err");
      it.MTime = e.GetLong("mtime");
      var parts = e.SelectSingleNode("parts");
      // Without a "parts" element, the item keeps the Parts list created by its constructor.
      if (parts != null) {
        it.Parts.Clear();
        LoadItemParts(set, it.Parts, parts as XmlElement);
      }
      // Nodes is always a new list, which stays empty when the element has no "nodes" child.
      it.Nodes = new System.Collections.Generic.List<UploadMeta.Node>();
      var nodes = e.SelectSingleNode("nodes");
      if(nodes != null) {
        foreach (var c in nodes.ChildNodes) {
          var m = c as System.Xml.XmlElement;
          var n = LoadItemNode(set, m);
          it.Nodes.Add(n);
        }
      }
      return it;
    }

    private static void LoadItemParts(Impls.MUploadSet set, System.Collections.Generic.List<UploadMeta.Part> parts, XmlElement e) {
      foreach (var c in e.ChildNodes) {
        var m = c as XmlElement;
        var p = LoadItemPart(set, m);
        parts.Add(p);
      }
    }

    private static UploadMeta.Part LoadItemPart(Impls.MUploadSet set, XmlElement e) {
      var p = new UploadMeta.Part();
      // A missing attribute reads as an empty string, and int.Parse throws FormatException on it.
      p.Index = int.Parse(e.GetAttribute("index"));
      var sha1 = e.GetAttribute("sha1");
      // The saver omits "sha1" when there is no hash, and GetAttribute then returns an empty
      // string; only a present attribute is decoded, so a missing hash leaves Sha1 null.
      if (e.HasAttribute("sha1")) p.Sha1 = System.Convert.FromBase64String(sha1);
      p.Size = int.Parse(e.GetAttribute("size"));
      p.Range = XRange.Parse(e.GetAttribute("range"));
      p.CommitId = e.GetAttribute("cmtid");
      return p;
    }

    private static UploadMeta.Node LoadItemNode(Impls.MUploadSet set, XmlElement e) {
      return new UploadMeta.Node {
        Addr = e.GetAttribute("d")
      };
    }
  }
}
