using System.Runtime.InteropServices;

namespace ConsoleApplication1
{
    class Inet
    {
        //Creating an enum to hold the various internet connection states.
        private enum InternetConnectionState : int
        {
            INTERNET_CONNECTION_MODEM = 0x1,
            INTERNET_CONNECTION_LAN = 0x2,
            INTERNET_CONNECTION_PROXY = 0x4,
            INTERNET_RAS_INSTALLED = 0x10,
            INTERNET_CONNECTION_OFFLINE = 0x20,
            INTERNET_CONNECTION_CONFIGURED = 0x40
        }

        //Creating a function that uses the API function...
        [DllImport("wininet.dll", CharSet = CharSet.Auto)]
        private extern static bool InternetGetConnectedState(ref InternetConnectionState lpdwFlags, int dwReserved);

        //Function to use......
        public static bool IsConnected()
        {
            bool Connection = false;
            InternetConnectionState flags = 0;

            Connection = InternetGetConnectedState(ref flags, 0);
            return Connection;
        }
    }
}
