/*
 * Reports which operating system the process runs on by comparing Environment.OSVersion.Platform
 * with PlatformID values. The two version checks also test the major and minor Windows version
 * numbers. Each method reads the platform afresh and no state is shared.
 */
using System;

namespace Sync.Common.Common {

    public static class XPlatform {

        public static bool IsWindows() {
            var p = Environment.OSVersion.Platform;
            return p == PlatformID.Win32NT;
        }

        public static bool IsMac() {
            var p = Environment.OSVersion.Platform;
            return p == PlatformID.MacOSX;
        }

        public static bool IsLinux() {
            var p = Environment.OSVersion.Platform;
            return p == PlatformID.Unix;
        }

        public static bool IsPassXP()
        {
            if( IsWindows() )
            {
                var v = Environment.OSVersion.Version;
                // Any major version of 6 or above passes, so 6.1 or 10.0 returns true, while 5.1
                // returns false.
                if( v.Major >= 6 )
                    return true;
            }
            return false;
        }


        public static bool IsBelowXP () {
            if( IsWindows() ) {
                var v = Environment.OSVersion.Version;
                // Only major 5 with a minor above 0 passes, so 5.1 or 5.2 returns true, while 5.0
                // and 6.1 return false.
                if( v.Major == 5 && v.Minor > 0 )
                    return true;
            }
            return false;
        }

    }

}
