/*
 * Writes every queued operation of an MOpqSet as an item element under the element the caller
 * opened, after marking that element with v=1. The attributes mirror what OpqMPLoader reads.
 */
using System;
using Sync.Common;
using Sync.Database.Xml.Impls;
using System.Xml;

namespace Sync.Database.Xml.Parsers
{
    static class OpqMPSaver
    {

        public static void Save(MOpqSet opq, XmlWriter xmlw)
        {
            xmlw.WriteAttributeString("v", "1");
            foreach (var o in opq.Ops)
            {
                xmlw.WriteStartElement("item");
                SaveOpItem(o.Value, xmlw);
                xmlw.WriteEndElement();
            }
        }
        static void SaveOpItem(OpMeta.Item item, XmlWriter xmlw)
        {
            xmlw.WriteAttributeString("op", item.Op.ToString());
            xmlw.WriteAttributeString("tid", item.ExtId);
            xmlw.WriteAttributeString("path", item.Path);
            xmlw.WriteAttributeString("size", item.Size.ToString());
            xmlw.WriteAttributeString("lv", item.LV.ToString());
            xmlw.WriteAttributeString("rv", item.RV.ToString());
            // ctime and times are written as plain integers, which the loader reads back with
            // TryParse.
            xmlw.WriteAttributeString("ctime", item.CreateTime.ToString());
            xmlw.WriteAttributeString("times", item.Times.ToString());
            xmlw.WriteAttributeString("stat", item.Stat.Stat);
            xmlw.WriteAttributeString("st", item.ST);

            // Here item.Op is compared case-sensitively. Only exactly Download writes stor; any
            // other value, Upload included, writes uri.
            switch (item.Op)
            {
                case "Download":
                    {
                        xmlw.WriteAttributeString("stor", item.Stor);
                    } break;
                case "Upload":
                    {
                        xmlw.WriteAttributeString("uri", item.Uri.ToString());
                    } break;
                default:
                    {
                        xmlw.WriteAttributeString("uri", item.Uri.ToString());
                    } break;
            }
        }
    }
}
