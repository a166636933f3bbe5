/*
 * Moves a cached file, addressed by id inside the controller's cache directory, next to a synced
 * file under a fresh numbered .sync name.
 */
using Sync.Common;

namespace Sync.Controls.Impls
{
    internal class CacheManager : ICacheManager
    {
        public SyncControler Ctx { get; }

        public CacheManager(SyncControler ctx)
        {
            Ctx = ctx;
        }

        public void MoveTo(string id, string syncPath)
        {
            string s = Ctx.GetFullPath(syncPath);
            string e = XPath.GetExtension(s);
            string d = XPath.GetDirectory(s);
            string n = XPath.GetFileNameWithoutExtension(s);

            int max = 0;
            while (true)
            {
                // Tries numbers from 1 upward until no file or directory has the candidate name.
                // For /a/doc.txt the candidates are /a/doc(1).sync.txt, then /a/doc(2).sync.txt. A
                // path that already ends in .sync gets /a/doc(1).sync without repeating the
                // extension.
                string fmt = e == ".sync" ?
                    "{0}/{1}({2}).sync" : "{0}/{1}({2}).sync{3}";

                string xp = string.Format(fmt, d, n, ++max, e);
                if (XPath.FileExists(xp) || XPath.DirectoryExists(xp))
                    continue;

                string cs = MakeCachePath(id);
                XPath.ReplaceFile(cs, s, xp);
                return;
            }
        }

        public string MakeCachePath(string id)
        {
            string dir = Ctx.MakeCacheDirectory();
            return XPath.Combine(dir, id);
        }
    }
}
