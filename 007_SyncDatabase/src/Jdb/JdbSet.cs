/*
 * Gives one named set its own key space inside the shared JsonDatabase. Every key is prefixed with
 * the set name and a dot before it reaches the store, and the iterator filters by the same prefix,
 * so sets sharing one database do not see each other's entries.
 */
using LevelDB;

using Nano.Json;

namespace Sync.Database.Jdb
{
    public class JdbSet : DataSet
    {
        public string Name { get; protected set; }

        private JsonDatabase Db { get; }

        public JdbSet(IJdbStore store) :
            base(store)
        {
            Db = store.Data;
        }

        public string K(Slice key)
        {
            return Name + "." + key;
        }

        public void Put(Slice key, JNode value)
        {
            Db.Put(K(key), value);
        }

        public JNode Get(Slice key)
        {
            return Db.Get(K(key));
        }

        public bool TryGet(Slice key, out JNode value)
        {
            return Db.TryGet(K(key), out value);
        }

        public void Delete(Slice key)
        {
            Db.Delete(K(key));
        }

        public JdbIterator NewIterator()
        {
            var it = Db.NewIterator();
            return new JdbIterator(it, Name);
        }
    }
}
