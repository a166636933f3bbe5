/*
 * Runs data commands on one background worker and owns the user's main store. MainThread passes
 * commands through a single slot, Current, guarded by m_cmdMetux. AddCommand waits for the slot to
 * empty, fills it and pulses. MainProc runs the command while still holding the lock, clears the
 * slot, pulses again and signals the command after releasing the lock. DataManager starts the
 * worker in Init before it opens or creates the main store, and builds its stores through
 * StoreFactory, retaining each one before the using block disposes it.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Threading;
using System.Diagnostics;
using Nano.Ext.Logs;
using Sync.Common;
using Sync.Threadings;

namespace Sync.Database
{
    class MainThread
    {
        private Thread m_thread;
        /// <summary>
        /// The single command slot: null means the worker is idle and a new command may be placed.
        /// </summary>
        private DataCommand Current;
        public bool IsQuit { get; private set; }

        private DataManager Manager { get; }
        private object m_cmdMetux;

        public MainThread(DataManager dm)
        {
            Manager = dm;
            Current = null;
            m_cmdMetux = new object();
        }
        /// <summary>
        /// Blocks the caller until the worker has run the command, but only when the command is
        /// Waitable. A second call made before the worker takes the first command waits until
        /// the slot is free.
        /// </summary>
        public void AddCommand(DataCommand cmd)
        {
            lock(m_cmdMetux)
            {
                // Waits only while a started, running worker still holds an earlier command; after
                // quit the loop ends and the check below rejects the command.
                while (Current != null && !IsQuit && m_thread != null)
                {
                    Monitor.Wait(m_cmdMetux);
                }
                G.Verify(! IsQuit, "LERR_LOOPER_QUITED");

                Current = cmd;
                Monitor.PulseAll(m_cmdMetux);
            }

            // Called outside the lock so the worker can take the slot and run the command while
            // this thread waits.
            cmd.Wait();
        }
        public void Start()
        {
            Current = null;
            Debug.Assert(m_thread == null);

            m_thread = new Thread(MainProc);
            m_thread.IsBackground = true;
            m_thread.Start();
        }
        private void MainProc()
        {
            for (; ; )
            {
                DataCommand msg;

                lock (m_cmdMetux)
                {
                    if (Current == null)
                    {
                        Monitor.Wait(m_cmdMetux);
                        continue;
                    }
                    // A quit command is never executed or signalled; the pulse lets AddCommand
                    // callers waiting for the slot see IsQuit.
                    if (Current.What == 0)
                    {
                        IsQuit = true;
                        Monitor.PulseAll(m_cmdMetux);
                        return;
                    }

                    msg = Current;
                    // Execute runs under the lock, so senders block in AddCommand for its whole
                    // duration; Stat is set before NotifyAll, so a waiter reads the final result.
                    Dispatch(Current);
                    Current = null;
                    Monitor.PulseAll(m_cmdMetux);
                }

                msg.NotifyAll();
            }
        }

        private void Dispatch(DataCommand cmd)
        {
            using (new XStopWatch("dct.Dispatch", "Cmd:{0}", cmd.GetType().Name))
            {
                cmd.Stat = cmd.Execute();
            }
        }

        public void Stop()
        {
            if (m_thread != null)
            {
				// Waitable is false on a new command, so AddCommand returns without the worker
				// ever signalling it, and Join then waits for MainProc to return.
				AddCommand(new DataCommand()); // What = 0
                m_thread.Join();
                m_thread = null;
            }
        }
    }

    public class DataManager
    {
        public long UserId;
        public string BasePath;
        public ConcurrentDictionary<string, SyncStore> Syncs;
        public MainStore Store { get; protected set; }
        
        private MainThread Looper { get; }



        public DataManager()
        {
            Looper = new MainThread(this);
            Syncs = new ConcurrentDictionary<string, SyncStore>();
        }

        public void Init(long userId, string dir)
        {
            UserId = userId;
            BasePath = dir;
            Looper.Start();

            // For userId 42 the main store lives in the folder u42 under dir.
            string meta = XPath.Combine(dir, $"u{userId}");
            Store = ObtainMainStore(meta);
            // Stat here comes from the loaded store or, if loading failed, from the newly created
            // one.
            G.Verify(Store.Stat);
        }
        public void Uninit()
        {
            if (Store != null)
            {
                Store.Persist();
                Store.Close();
                Store = null;
            }
            Looper.Stop();
        }

        private MainStore ObtainMainStore(string dir)
        {
            MainStore ms = null;
            try
            {
                // Open failures do not throw; they are recorded in Stat, so the Verify below is
                // what sends them to the catch.
                ms = LoadMainStore(dir);
                G.Verify(ms.Stat);
                return ms;
            }
            catch(Exception err)
            {
                ms?.Dispose();
                Log.w(err, "[Data] Obtain Main Store {0}", dir);
                // A created store starts with an empty item set and its first save replaces the
                // file at this path.
                return CreateMainStore(dir);
            }
        }

        private MainStore CreateMainStore(string meta)
        {
            StoreParam sp = new StoreParam("main", meta);
            using (MainStore ms = StoreFactory.Create<MainStore>(this, sp))
            {
                return ms.Retain();
            }
        }
        public SyncStore CreateSyncStore(string meta, long uid, string fsId, string path, XUri uri, string st)
        {
            // Data is an anonymous object; StoreFactory reads its properties by name, so the
            // property names here must match.
            StoreParam sp = new StoreParam("sync", meta, new { UserId = uid, Id = fsId, Path = path, Uri = uri, ST = st });
            using (SyncStore ss = StoreFactory.Create<SyncStore>(this, sp))
            {
                return ss.Retain();
            }
        }
        public CtrlStore CreateCtrlStore(string meta, string path)
        {
            StoreParam sp = new StoreParam("ctrl", meta, new { Path = path });
            using (CtrlStore cs = StoreFactory.Create<CtrlStore>(this, sp))
            {
                return cs.Retain();
            }
        }

        private MainStore LoadMainStore(string meta)
        {
            StoreParam sp = new StoreParam("main", meta);
            using (MainStore ms = StoreFactory.Open<MainStore>(this, sp))
            {
                return ms.Retain();
            }
        }
        public SyncStore LoadSyncStore(string meta, long uid, string fsId, string path, XUri uri, string st)
        {
            // Opening reads only Path from Data; the user, id and uri are compared against the
            // stored identity below.
            StoreParam sp = new StoreParam("sync", meta, new { UserId = uid, Id = fsId, Path = path, Uri = uri });
            using (SyncStore ss = StoreFactory.Open<SyncStore>(this, sp))
            {
                try
                {
                    G.Verify(ss.Stat);

                    SyncMeta item = ss.Meta.Get();
                    // A mismatch in user, uri or FsId marks the store failed rather than throwing,
                    // so callers must check Stat.
                    G.Verify(item.UserId == uid, "LERR_DATA_USER_ID_NOT_MATCHED", "Wrong UserId: {0} => {1}", uid, item.UserId);
                    G.Verify(item.Uri == uri, "LERR_DATA_URI_NOT_MATCHED", "Wrong Uri: {0} => {1}", uri, item.Uri);
                    G.Verify(item.FsId == fsId, "LERR_DATA_FSID_NOT_MATCHED", "Wrong FsId: {0} => {1}", fsId, item.FsId);
                }
                catch(Exception err)
                {
                    ss.Stat = XResult.Parse(err);
                }

                return ss.Retain();
            }
        }
        public CtrlStore LoadCtrlStore(string meta, string path)
        {
            StoreParam sp = new StoreParam("ctrl", meta, new { Path = path });
            using (CtrlStore cs = StoreFactory.Open<CtrlStore>(this, sp))
            {
                return cs.Retain();
            }
        }

        public void CleanSyncStore(string meta, SyncStore ss)
        {
            // Distroy deletes the store's data files and later Persist calls write nothing.
            ss.Distroy();
        }
        public void CleanCtrlStore(string meta, CtrlStore cs)
        {
            cs.Distroy();
        }

        public void Execute(DataCommand msg)
        {
            // Blocks until the command has run when it is Waitable.
            Looper.AddCommand(msg);
        }
    }
}
