/*
 * Fills a record set from the children of an element, one record per child. Each record is keyed
 * by its path converted to lower case.
 */
using System;
using System.Xml;
using Sync.Common;

namespace Sync.Database.Xml.Parsers {

  using MSet = Database.Xml.Impls.MRecordSet;
  using MItem = Impls.MRecordSet.MRecordItem;

  internal class XmlRecordSetLoader {

    public static void Load(MSet recs, XmlElement e) {
      var nodes = e.ChildNodes;
      foreach (var c in nodes) {
        var m = c as XmlElement;
        var rec = LoadRecord(m);
        // Paths that differ only in case share a key. For example, "A/B.txt" and "a/b.txt" both
        // become "a/b.txt", and TryAdd keeps the first of them.
        var k = rec.Path.ToLowerInvariant();
        recs.Items.TryAdd(k, rec);
      }
    }

    internal static MItem LoadRecord(XmlElement e) {
      var rec = new MItem();
      rec.Path = e.GetAttribute("path");
      var stat = e.GetAttribute("stat");
      var msg = e.GetAttribute("msg");
      rec.Stat = new XResult(stat, msg);
      // long.Parse throws if the attribute is missing, because the value is then an empty string.
      rec.Time = long.Parse(e.GetAttribute("time"));
      rec.LV = long.Parse(e.GetAttribute("lv"));
      rec.RV = long.Parse(e.GetAttribute("rv"));
      rec.Type = e.GetAttribute("type");
      rec.Uri = XUri.Parse(e.GetAttribute("uri"), '/');
      var dstUri = e.GetAttribute("dstUri") ?? "";
      // A missing dstUri reads as empty and maps back to XUri.Unknown, which the saver never
      // writes.
      rec.DestUri = dstUri == "" ? XUri.Unknown : XUri.Parse(dstUri, '/');
      return rec;
    }
  }
}
