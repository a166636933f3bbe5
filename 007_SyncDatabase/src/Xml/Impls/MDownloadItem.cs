/*
 * Keeps a download item's ordered list of parts together with a lock object, so that enumerating
 * the parts and clearing them from the owning set can share one lock.
 */
using System.Collections.Generic;
using Sync.Common;

namespace Sync.Database.Xml.Impls {
  using MetaItem = DownloadMeta.Item;
  using MetaPart = DownloadMeta.Part;

  public class MDownloadItem : MetaItem {

    public List<MetaPart> Parts { get; private set; }

    internal object m_partsMetux = new object();

    /// <summary>
    /// The lock is held for the whole enumeration: it is taken on the first MoveNext and released
    /// only when the loop ends or the enumerator is disposed.
    /// </summary>
    public IEnumerable<MetaPart> ListAll() {
      lock (m_partsMetux) {
        foreach (var t in Parts) {
          yield return t;
        }
      }
    }

    public MDownloadItem() {
      Parts = new List<MetaPart>();
    }
  }
}
