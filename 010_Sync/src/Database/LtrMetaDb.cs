/*
 * Copies tree node fields in both directions between stored LtrMeta items and NodeInfo objects.
 */
using Sync.Common;
using Sync.Engines;
using Sync.Database;
using Sync.Models;

using Nano.Json;

namespace Sync.Database
{
    using Item = LtrMeta.Item;

    public static class LtrMetaDb
    {
        /// <summary>
        /// Builds a new NodeInfo that carries the item's Id along with every other field.
        /// </summary>
        public static NodeInfo ToNode(this Item item)
        {
            NodeInfo ni = new NodeInfo();
            ni.Name = item.Name;
            ni.Stor = item.Stor;
            ni.RV = item.RV;
            ni.LV = item.LV;
            ni.RCV = item.RCV;
            ni.Attr = item.Attr;
            ni.Size = item.Size;
            ni.Id = item.Id;
            return ni;
        }
        /// <summary>
        /// Copies every field except Id onto the item and always returns true; the item keeps its
        /// own Id.
        /// </summary>
        public static bool FromNode(this Item item, NodeInfo node)
        {
            item.Stor = node.Stor;
            item.Name = node.Name;
            item.RV = node.RV;
            item.LV = node.LV;
            item.RCV = node.RCV;
            item.Attr = node.Attr;
            item.Size = node.Size;
            return true;
        }
        public static bool Update(this NodeInfo node,Item item)
        {
            // Id is checked here, not copied; every other field is overwritten from the item.
            G.Assert(node.Id == item.Id);
            node.Stor = item.Stor;
            node.Name = item.Name;
            node.RV = item.RV;
            node.LV = item.LV;
            node.RCV = item.RCV;
            node.Attr = item.Attr;
            node.Size = item.Size;
            return true;
        }
    }
}
