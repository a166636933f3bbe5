using OpenMcdf;
using System;

namespace BatchPrint
{
    /// <summary>
    /// Checks on Office files made before Office is started.
    /// </summary>
    class MsOfficeHelper
    {
        /// <summary>
        /// A password-protected Office Open XML file is a compound file holding an EncryptedPackage
        /// stream. Anything else, a missing file included, is not protected.
        /// </summary>
        public static bool IsPasswordProtected(string path)
        {
            try
            {
                using (RootStorage root = RootStorage.OpenRead(path))
                {
                    return root.ContainsEntry("EncryptedPackage");
                }
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
