/*
 * Keeps a control store's records, uploads and downloads in one XML document, and adds
 * XmlDatabase, a separate file wrapper using the same write-then-swap scheme. XmlCtrlStore.Create
 * opens the data file with creation allowed and saves three empty sets at once. Open requires the
 * file and loads each section. Persist writes the whole store to the data file's cache and swaps
 * it in through Flush. Open and Create put failures into Stat, while Persist only logs them.
 * XmlDatabase holds a stream on its file, writes a replacement beside it, and Switch swaps the
 * replacement in.
 */
using Sync.Common;
using Sync.Database;
using Sync.Database.Xml.Impls;
using Sync.Database.Xml.Parsers;
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;
using Nano.Ext.Logs;
using Sync.Database.Xml;

namespace Sync.Database.Xml
{
    internal class XmlCtrlStore : CtrlStore
    {
        public IXmlDataFile Data { get; internal set; }
        private object m_dataMetux;
        public XmlCtrlStore(DataManager dm, IXmlDataFile db, string basePath, string metaPath) : base(dm, basePath, metaPath)
        {
            Data = db;
            BasePath = basePath;
            MetaPath = metaPath;
            m_dataMetux = new object();
        }

        public void Create()
        {
            try
            {
                Data.Open();
                Init(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception err)
            {
                Stat = XResult.Parse(err);
            }
        }
        public void Open()
        {
            try
            {
                // false means the file must already exist; a missing file ends in Stat rather than
                // an exception.
                Data.Open(false);
                Setup(Manager, this, Data);
                Stat = XResult.OK;
            }
            catch (Exception err)
            {
                Stat = XResult.Parse(err);
            }
        }
        public override void Persist()
        {
            try
            {
                if (Data != null)
                    Dump(Manager, this, Data);
            }
            catch (Exception err)
            {
                Log.w(err, "Persist:{0}", MetaPath);
            }
        }
        public override void Close()
        {
            Data.Close();
        }
        public override void Distroy()
        {
            if (Data != null)
            {
                // Data is cleared so later Persist calls write nothing.
                Data.Delete();
                Data = null;
            }
        }

        internal static void Init(DataManager dm, XmlCtrlStore s, IXmlDataFile db)
        {
            s.Records = new MRecordSet(s);
            s.Uploads = new MUploadSet(s);
            s.Downloads = new MDownloadSet(s);
            // Saving straight away gives a new store a readable file with empty sections.
            Dump(dm, s, db);
        }
        internal static void Setup(DataManager dm, XmlCtrlStore s, IXmlDataFile db)
        {
            XmlDocument doc = db.OpenDocument();
            Setup(dm, s, doc.DocumentElement);
        }

        internal static void Setup(DataManager dm, XmlCtrlStore s, XmlElement e)
        {
            // A missing section leaves the matching set empty rather than failing.
            XmlElement el = XmlKit.SelectSingle(e, "records");
            var records = new MRecordSet(s);
            if (el != null)
                XmlRecordSetLoader.Load(records, el);

            el = XmlKit.SelectSingle(e, "ups");
            var uploads = new MUploadSet(s);
            if (el != null)
                UploadXmlLoader.Load(uploads, el);

            el = XmlKit.SelectSingle(e, "dls");
            var downloads = new MDownloadSet(s);
            if (el != null)
                DownloadXmlLoader.Load(downloads, el);

            // The sets are assigned only after all three loaded, so a loader exception leaves the
            // store's previous sets in place.
            s.Records = records;
            s.Uploads = uploads;
            s.Downloads = downloads;
        }


        /// <summary>
        /// The lock serialises saves of this store, because they share one cache file. A failed
        /// write is logged and rethrown, and the main file keeps its last contents because Flush
        /// is skipped.
        /// </summary>
        internal static void Dump(DataManager dm, XmlCtrlStore s, IXmlDataFile db)
        {
            lock (s.m_dataMetux)
            {
                XmlWriter w = db.OpenCache();
                try
                {
                    w.WriteStartDocument();
                    Dump(dm, s, w);
                    w.WriteEndDocument();
                    w.Flush();

                    // The writer is closed before Flush so all buffered output is in the cache
                    // when Flush swaps it in.
                    w.Close();

                    db.Flush();
                }
                catch (Exception err)
                {
                    Log.w(err, "Dump {0}", s.MetaPath);
                    w.Close();
                    throw;
                }
            }
        }
        internal static void Dump(DataManager dm, XmlCtrlStore s, XmlWriter xmlw)
        {
            xmlw.WriteStartElement("ctrl");
            // Layout: ctrl root with v="1", then records, dls and ups; Setup finds each section by
            // name, so the order does not matter to loading.
            xmlw.WriteAttributeString("v", "1");

            xmlw.WriteStartElement("records");
            if (s.Records != null)
                XmlRecordSetSaver.Save(s.Records as MRecordSet, xmlw);
            xmlw.WriteEndElement();

            xmlw.WriteStartElement("dls");
            if (s.Downloads != null)
                DownloadXmlSaver.Save(s.Downloads as MDownloadSet, xmlw);
            xmlw.WriteEndElement();

            xmlw.WriteStartElement("ups");
            if (s.Uploads != null)
                UploadXmlSaver.Save(s.Uploads as MUploadSet, xmlw);
            xmlw.WriteEndElement();

            xmlw.WriteEndElement();
        }
    }

    public class XmlDatabase
    {
        public string Path { get; }
        public FileStream Stream;

        public XmlDatabase(string path)
        {
            Path = path;
        }

        public bool Open(bool create = true)
        {
            Debug.Assert(Stream == null);
            Debug.Assert(Path != null);

            try
            {
                // With create, a missing file is made; without it, a missing file makes Open
                // return false. Other I/O errors propagate.
                FileMode fileMode = create ? FileMode.OpenOrCreate : FileMode.Open;
                Stream = new FileStream(Path, fileMode, FileAccess.ReadWrite, FileShare.ReadWrite);

                return true;
            }
            catch (FileNotFoundException err)
            {
                Log.e(err, "open Xml database failed: {0}", Path);

                return false;
            }
        }

        public XmlWriter CreateTmpWriter()
        {
            string name = XPath.GetFileName(Path);
            string dir = XPath.GetDirectory(Path);
            // The replacement is named "~$" plus the file name in the same folder, e.g.
            // "~$ctrl.dat", which Switch looks for.
            string tmp = XPath.EnableSubFile(dir, $"~$" + name);

            return XmlKit.CreateWriter(tmp);
        }

        public void Switch()
        {
            string name = XPath.GetFileName(Path);
            string dir = XPath.GetDirectory(Path);
            string old = XPath.Combine(dir, "~$" + name);

            // Without a pending replacement file Switch does nothing.
            if (XPath.FileExists(old))
            {
                string tmp = XPath.EnableSubFile(dir, name + ".tmp");
                // The held stream is closed so the file can be replaced, then reopened on the new
                // contents.
                Close();
                // The old contents go to a backup with a .tmp suffix, deleted once the file is
                // reopened.
                XPath.ReplaceFile(old, Path, tmp);
                Open();
                XPath.DeleteFile(tmp);
            }
        }

        public XmlDocument Load()
        {
            // A separate read-only stream; both it and the held stream share ReadWrite, so reading
            // works while Stream stays open.
            using (FileStream fs = new FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                return XmlKit.Load(fs, true);
            }
        }

        public void Close()
        {
            // Clearing Stream lets Close be called again and Open be called afterwards.
            if (Stream != null)
            {
                Stream.Close();
                Stream = null;
            }
        }
    }
}
