using System;
using System.IO;
using System.Diagnostics;

namespace Sync.Common.Test
{
    /// <summary>
    /// a help class to setup and cache testing domain.
    /// NOTE: keep in mind that it is a dangerous TestDomain before full understand about it.
    /// be blunder's monster.
    /// </summary>
    internal class TestDomain
    {
        /// <summary>
        /// Folder the test binaries are copied into. It is also the base directory of the
        /// AppDomain.
        /// </summary>
        string m_path;
        public TestDomain(string path)
        {
            m_path = path;
            if (!Directory.Exists(m_path))
                Directory.CreateDirectory(m_path);
        }

        AppDomain m_domain = null;

        /// <summary>
        /// copies the source file to the domain directory when it is newer than the destiny file.
        /// </summary>
        /// <param name="srcPath">source path such as c:\Debug after compiling</param>
        /// <param name="srcName">source name such as a.dll</param>
        /// <param name="dstName">destiny name such as a.module.dll</param>
        public void UpdateFile(string srcPath, string srcName, string dstName)
        {
            var src = new FileInfo(Path.Combine(srcPath, srcName));
            var dst = new FileInfo(Path.Combine(m_path, dstName));
            if (!src.Exists)
                throw new Exception(string.Format("File not found, {0}", src.FullName));
            // A missing destination reports the earliest file time, so the first copy always
            // happens. An older source never overwrites a newer destination.
            if (src.LastWriteTimeUtc > dst.LastWriteTimeUtc)
            {
                Console.WriteLine(string.Format("Updating {0}", dstName));
                src.CopyTo(dst.FullName, true);
            }
        }

        public void UpdateBinaryAndPdb(string srcPath, string srcName, string dstName, bool updatPdb=true)
        {
            UpdateFile(srcPath, srcName, dstName);
            if (updatPdb)
            {
                //sync.Common.pdb
                string pdbSrcName = Path.ChangeExtension(srcName, ".pdb");
                string pdbDstName = Path.ChangeExtension(dstName, ".pdb");
                UpdateFile(srcPath, pdbSrcName, pdbDstName);
            }
        }

        public AppDomain CreateDomain(string name)
        {
            AppDomainSetup setup = new AppDomainSetup();
            setup.ApplicationBase = m_path;
            // The domain reuses this domain's evidence. Without this, it would not share the same
            // trust.
            m_domain = AppDomain.CreateDomain(name, AppDomain.CurrentDomain.Evidence, setup);
            return m_domain;
        }
        /// <summary>
        /// create instance for specified  assembly file and type name used to test.
        /// </summary>
        /// <param name="assemblyName">c:\a.exe or a.dll</param>
        public object CreateInstance(string assemblyName, string typeName)
        {
            // CreateInstance only works after CreateDomain. The type must be MarshalByRefObject to
            // come back as a proxy.
            return m_domain.CreateInstanceAndUnwrap(assemblyName, typeName);
        }
    }
}
