/*
 * Reads the operation queue of an MOpqSet from XML, one OpMeta.Item per child element, replacing
 * whatever the queue held. Items are keyed by lowercase path, so each path, whatever its case,
 * holds at most one queued operation.
 */
using System;
using Sync.Common;
using Sync.Database.Xml.Impls;
using System.Xml;

namespace Sync.Database.Xml.Parsers
{
    static class OpqMPLoader
    {
        public static void Load(MOpqSet opq, string dir)
        {
            string path = XPath.Combine(dir, "opq.db");
            XmlDocument doc = XmlKit.Load(path);
            Load(opq, doc.DocumentElement);
            doc.Clone();
        }
        public static void Load(MOpqSet opq, XmlElement root)
        {
            opq.Ops.Clear();

            foreach (var o in root.ChildNodes)
            {
                XmlElement e = o as XmlElement;
                OpMeta.Item item = LoaderOpItem(opq, e);

                // A path that matches an earlier one when case is ignored makes TryAdd return
                // false, and that result is passed to G.Verify with an internal-error code.
                bool ok = opq.Ops.TryAdd(item.Path.ToLowerInvariant(), item);
                G.Verify(ok, "ERROR_INTERNAL_ERROR", null);
            }
        }
        static OpMeta.Item LoaderOpItem(MOpqSet opq, XmlElement e)
        {
            OpMeta.Item item = new OpMeta.Item();
            item.Op = e.GetAttribute("op");
            item.Path = e.GetAttribute("path");
            item.ExtId = e.GetAttribute("tid");
            item.LV = Int64.Parse(e.GetAttribute("lv"));
            item.RV = Int64.Parse(e.GetAttribute("rv"));
            item.Stat.Stat = e.GetAttribute("stat");
            item.Size = Int64.Parse(e.GetAttribute("size"));
            // ctime and times are optional. An absent or non-numeric ctime becomes the current
            // XTime.Timestamp, and an absent or non-numeric times becomes 0.
            if (!Int64.TryParse(e.GetAttribute("ctime"), out item.CreateTime))
                item.CreateTime = XTime.Timestamp;
            item.ST = e.GetAttribute("st");
            if (!Int32.TryParse(e.GetAttribute("times"), out item.Times))
                item.Times = 0;
            // The op is matched ignoring case: download reads stor, and every other op reads uri.
            switch (item.Op.ToLowerInvariant())
            {
                case "download":
                    {
                        item.Stor = e.GetAttribute("stor");
                    } break;
                case "upload":
                    {
                        item.Uri = XUri.Parse(e.GetAttribute("uri"), '/');
                    } break;
                default:
                    {
                        item.Uri = XUri.Parse(e.GetAttribute("uri"), '/');
                    } break;
            }
            return item;
        }
    }
}
