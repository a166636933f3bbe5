// Stand-in for the cloud disk's desktop client: the side named first runs, the add-ins' side when none is named.
using System.Linq;

namespace DesktopClient
{
    public class Program
    {
        /// <summary>
        /// DesktopClient.exe [addin] [DISK_HOST] [--not-logged-in] [--install]
        /// DesktopClient.exe service SERVICE_EXE pipes|tcp FOLDER [ACTION_JSON ...]
        /// </summary>
        public static int Main(string[] args)
        {
            if (args.Length > 0 && args[0] == "service")
                return ServiceSide.Run(args.Skip(1).ToArray());
            if (args.Length > 0 && args[0] == "addin")
                args = args.Skip(1).ToArray();
            new AddinSide(args).Run();
            return 0;
        }
    }
}
