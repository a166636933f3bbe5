/*
 * Holds a node's Id, the LV, RV and RCV values, attributes, name, Stor and size; LCName lowercases
 * the name (null stays null) and IsDirectory tests bit 0x10.
 */
namespace Sync.Models
{
    public class NodeInfo
    {
        public long Id;
        public long RV;
        public long LV;
        public long RCV;
        public int Attr;
        public string Name;
        public string Stor;
        public long Size;

        public string LCName { get { return Name?.ToLowerInvariant(); } }

        public bool IsDirectory()
        {
            return ((Attr & 0x10) == 0x10);
        }

        public override string ToString()
        {
            return string.Format(
                "{0}(lv:{1},rv:{2},a:{3})",
                Name, LV, RV, Attr);
        }
    }
}
