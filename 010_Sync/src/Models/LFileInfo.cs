/*
 * Describes a local file or directory: Version is MTime, LCName gives the lowercased name (null
 * when Name is null) and IsDirectory tests attribute bit 0x10.
 */
namespace Sync.Models
{
    public class LFileInfo
    {
        public string Name;
        public int Attr;
        public string FullName;
        public long Size;
        public long ATime;
        public long CTime;
        public long MTime;

        public long Version { get { return MTime; } }

        public bool IsDirectory()
        {
            return ((Attr & 0x10) == 0x10);
        }

        public string LCName { get { return Name?.ToLowerInvariant(); } }

        public override string ToString()
        {
            return string.Format(
                "{0}(Local, v:{1}, a:{2})",
                Name, Version, Attr);
        }
    }
}
