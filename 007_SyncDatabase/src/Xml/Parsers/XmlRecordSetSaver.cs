/*
 * Writes each record of a set as a "record" element whose attributes are the ones
 * XmlRecordSetLoader reads back.
 */
namespace Sync.Database.Xml.Parsers {

  using MSet = Database.Xml.Impls.MRecordSet;
  using MItem = Impls.MRecordSet.MRecordItem;
  using System.Xml;
  using Sync.Common;
  using Sync.Database.Xml.Impls;

  internal class XmlRecordSetSaver {

    public static void Save(MSet set, XmlWriter xmlw) {
      var items = set.Items;
      // Dictionary keys are not written; the loader rebuilds them from the path.
      // ConcurrentDictionary does not guarantee any particular enumeration order.
      foreach (var kv in items) {
        SaveRecord(kv.Value, xmlw);
      }
    }

    internal static void SaveRecord(MItem it, XmlWriter xmlw) {
      xmlw.WriteStartElement("record");
      xmlw.WriteAttributeString("path", it.Path);
      xmlw.WriteAttributeString("stat", it.Stat.Stat);
      xmlw.WriteAttributeString("msg", it.Stat.Message);
      xmlw.WriteAttributeString("time", it.Time.ToString());
      xmlw.WriteAttributeString("lv", it.LV.ToString());
      xmlw.WriteAttributeString("rv", it.RV.ToString());
      xmlw.WriteAttributeString("type", it.Type);
      xmlw.WriteAttributeString("uri", it.Uri.ToString());
      // Unknown is represented by leaving the attribute out, which the loader maps back to
      // XUri.Unknown.
      if(it.DestUri != XUri.Unknown) xmlw.WriteAttributeString("dstUri", it.DestUri.ToString());
      xmlw.WriteEndElement();
    }
  }
}
