/*
 * Groups backup items under an Id and Path, keying each item by a long in a concurrent dictionary
 * that the constructor creates and only this class can replace.
 */
using System.Collections.Concurrent;

namespace Sync.Models
{
    public class FileBackup
    {
        public class Item
        {
            public string Name;
            public long LV;
            public long RV;
            public long Size;
            public string Stor;
        }

        public string Id;

        public string Path;

        public ConcurrentDictionary<long, Item> Items { get; private set; }

        public FileBackup()
        {
            Items = 
                new ConcurrentDictionary<long, Item>();
        }
    }
}
