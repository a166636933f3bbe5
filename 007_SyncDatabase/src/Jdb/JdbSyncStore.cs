/*
 * Ties a sync store to one JsonDatabase and builds its Meta, Ltr and Opq sets on top of it. Create
 * opens a new database and seeds it through Init, while Open attaches to an existing one through
 * Setup; one of them must run before the sets or the meta accessors are used. Meta values share
 * the database under the "_meta_." prefix.
 */
using LevelDB;

using Nano.Json;
using Nano.Json.Ext;

using Sync.Common;

using Sync.Database.Jdb.Impls;

namespace Sync.Database.Jdb
{
    internal class JdbSyncStore : SyncStore, IJdbStore
    {
        public JsonDatabase Data { get; }

        public JdbSyncStore(DataManager dm, JsonDatabase db, string path, string metaPath) :
            base(dm, path, metaPath)
        {
            Data = db;
        }

        public void Open()
        {
            try
            {
                // Opening with false leaves CreateIfMissing and ErrorIfExists off, so the database
                // must already exist; a LevelDB failure is passed to G.Verify with the store-open
                // error code.
                Data.Open(false);
                Setup(Manager, this, Data );
            }
            catch (LevelDBException x)
            {
                G.Verify("LERR_DATA_STORE_OPEN_FAILED", x.Message );
            }
        }

        public void Create(string fsId, long userId, XUri uri)
        {
            // Opening with true turns on both CreateIfMissing and ErrorIfExists, so LevelDB fails
            // if a database already exists at this path; nothing is caught here.
            Data.Open(true);
            Init(Manager, this, userId, fsId, uri);
            Dump(Manager, this, Data);
        }

        public override void Persist()
        {
            if (Data != null)
                Dump(Manager, this, Data);
        }
       
        public override void Close()
        {
            Data.Close();
        }

        public override void Distroy()
        {
            Data.Destroy();
        }

        public JNode Get( string meta )
        {
            return Data.Get( "_meta_." + meta );
        }
        
        public void Put( string meta, JNode n )
        {
            Data.Put("_meta_."+meta, n );
        }

        private static void Init(DataManager dm, JdbSyncStore ss, long userId, string fsId, XUri uri )
        {
            // initialize 'fileset' table, explicit create 'Meta'

            ss.Meta = new JdbSyncSet(ss);
            ss.Meta.Create(fsId, "Both", userId, uri);

            // initialize 'ltr' table, explicit create 'rev data'
            ss.Put("ltr.Seed", (JNode)0);
            ss.Ltr = new JdbLtrSet(ss);
            ss.Ltr.CreateItem(null, XPath.GetFileName(uri.Path),
                FileTypes.Directory, 0, 0, "", 0, 0);

            ss.Opq = new JdbOpqSet(ss);
        }

        private void Setup(DataManager dm, JdbSyncStore ss, JsonDatabase db )
        {
            ss.Meta = new JdbSyncSet(ss);
            ss.Ltr = new JdbLtrSet(ss);
            ss.Opq = new JdbOpqSet(ss);
        }

        private void Dump(DataManager dm, JdbSyncStore ss, JsonDatabase db )
        {
            db.Flush();
        }
    }
}
