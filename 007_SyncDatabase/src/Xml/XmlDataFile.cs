/*
 * Two backings for a store's XML data: a file on disk and a text entry in StoreFactory's registry.
 * Callers open the data file, write a full document to the writer from OpenCache, close that
 * writer and call Flush, which makes the written document current; OpenDocument reads the current
 * document. LocalDataFile keeps a shared stream on its file between saves, writes to a "~$" cache
 * file beside it, and swaps with ReplaceFile using a backup. MemDataFile writes to a MemoryStream
 * and on Flush replaces the registry entry, always under the "sync" type whatever the store kind.
 */
using System;
using System.Xml;
using System.IO;
using Sync.Threadings;
using Sync.Common;
using Nano.Ext.Logs;
using Sync.Database;
using System.Diagnostics;

namespace Sync.Database.Xml
{
    public class LocalDataFile : IXmlDataFile, IDataFile
    {
        public string Path { get; }
        public FileStream Stream;
        
        public LocalDataFile(string path)
        {
            Path = path;
        }

        public void Open(bool create = true)
        {
            Debug.Assert(Stream == null);
            Debug.Assert(Path != null);

            try
            {
                if (create)
                {
                    XPath.EnableFilePath(Path);
                }

                // check for backup
                var bkPath = GetBackupFileName();
                // A data file missing while its backup exists is restored from the backup before
                // opening.
                if (!XPath.FileExists(Path) && XPath.FileExists(bkPath))
                {
                    XPath.Move(bkPath, Path);
                }

                var fileMode = create ? FileMode.OpenOrCreate : FileMode.Open;
                // ReadWrite sharing lets OpenDocument open its own read stream while this one is
                // held.
                Stream = new FileStream(Path, fileMode, FileAccess.ReadWrite, FileShare.ReadWrite);
            }
            catch (FileNotFoundException fnfe)
            {
                Log.w(fnfe, "LocalDataFile.Open Failed, file not found: {0}", Path);
                throw G.Error("LERR_DATA_STORE_OPEN_FAILED", fnfe.Message, fnfe);
            }
            catch (DirectoryNotFoundException dnfe)
            {
                Log.w(dnfe, "LocalDataFile.Open Failed, path not found: {0}", Path);
                throw G.Error("LERR_DATA_STORE_OPEN_FAILED", dnfe.Message, dnfe);
            }
        }

        public XmlWriter OpenCache()
        {
            string cache = GetCacheFileName();
            XPath.EnableFilePath(cache);
            return XmlKit.CreateWriter(cache);
        }
		/// <summary>
		/// The held stream must be closed before ReplaceFile, or the swap fails on the open handle.
		/// The finally block reopens the file; the backup is removed only after a successful
		/// swap.
		/// </summary>
		public void Flush()
		{
			string cache = GetCacheFileName();
			// With no cache file nothing is swapped and the held stream is left open.
			if(XPath.FileExists(cache))
			{
			    string bk = GetBackupFileName();

			    try
			    {
			    	Close();
		    		XPath.ReplaceFile(cache, Path, bk);
		    		XPath.DeleteFile(bk);
			    }
			    catch (Exception e)
			    {
			        Log.w(e, "Flush Data File{0}", cache, Path);
			        throw;
			    }
                finally
                {
                    // Reopening allows creation and first restores the data file from the backup
                    // if the swap left only the backup.
                    Open();
                }
            }
		}

        public XmlDocument OpenDocument()
        {
            using (FileStream fs = new FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                return XmlKit.Load(fs, true);
            }
        }

        public void Close()
        {
            if (Stream != null)
            {
                Stream.Close();
                Stream.Dispose();
                Stream = null;
            }
        }
        public void Delete()
        {
            Close();

            // cleaning 
            G.Ignore(() => XPath.DeleteFile(GetCacheFileName()));
            G.Ignore(() => XPath.DeleteFile(GetBackupFileName()));

            if (XPath.FileExists(Path))
                XPath.DeleteFile(Path);
        }

        private string GetCacheFileName()
        {
            string name = XPath.GetFileName(Path);
			string dir = XPath.GetDirectory(Path);
			// For .../meta.dat the cache is "~$meta.dat" in the same folder and the backup is
			// "~$meta.dat.bk".
			return XPath.Combine(dir, "~$" + name);
        }

        private string GetBackupFileName()
        {
            string name = XPath.GetFileName(Path);
			string dir = XPath.GetDirectory(Path);
			return XPath.Combine(dir, "~$" + name + ".bk");
        }
    }

    public class MemDataFile : IXmlDataFile, IDataFile
    {
        /// <summary>
        /// Holds the document written since OpenCache until Flush or Close; null when nothing is
        /// pending.
        /// </summary>
        private MemoryStream m_cache;

        public string Path { get; }
        
        public MemDataFile(string path)
        {
            Path = path;
            m_cache = null;
        }

        public void Open(bool create = true)
        {
            Debug.Assert(Path != null);

            try
            {
                var xml = StoreFactory.Instance.LoadXml("sync", Path);
                // Opening without create requires the document to be registered already. Opening
                // with create registers an empty string only when the document is missing, since
                // RegisterXml throws if the key already exists.
                G.Verify(create || xml != null, "ERR_FILE_NOT_FOUND");
                if (create && xml == null)
                    StoreFactory.Instance.RegisterXml("sync", Path, "");
            }
            catch(Exception err)
            {
                Log.e(err, "LocalDataFile.Open Failed: {0}", Path);

                throw G.Error("LERR_DATA_STORE_OPEN_FAILED", err.Message, err);
            }
        }

        public XmlWriter OpenCache()
        {
            // Starting a new write discards any unflushed one.
            if (m_cache != null)
                m_cache.Close();
            m_cache = new MemoryStream();

            return XmlKit.CreateWriter(m_cache);
        }
        public void Flush()
        {
            if (m_cache == null)
                return;

            using (var reader = new StreamReader(m_cache))
            {
                // Writing left the position at the end, so it is rewound before the whole text is
                // read.
                m_cache.Seek(0, SeekOrigin.Begin);
                // The old entry is removed first because RegisterXml throws on an existing key.
                StoreFactory.Instance.RemoveXml("sync", Path);
                StoreFactory.Instance.RegisterXml("sync", Path, reader.ReadToEnd());
            }
            // Disposing the reader has closed the stream, so it is dropped.
            m_cache = null;
        }

        public XmlDocument OpenDocument()
        {
            return StoreFactory.Instance.LoadXml("sync", Path);
        }

        public void Close()
        {
            if (m_cache != null)
                m_cache.Close();

            m_cache = null;
        }
        public void Delete()
        {
            // Only the pending cache is dropped; the registered document stays in StoreFactory.
            Close();
        }
    }

}
