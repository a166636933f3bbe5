using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using Microsoft.Win32;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Model;

namespace CalvinorPPTPlugin_x64.Tests
{
    /// <summary>
    /// The desktop client stand-in and the example, started as a user starts them; and a client
    /// installed where none answers. The Excel add-in's and the library's tests share this file.
    /// </summary>
    static class Client
    {
        public static Process Start(string program, string arguments)
        {
            return Process.Start(new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, program), arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            });
        }

        /// <summary>
        /// The client's add-in side on the cloud disk of its own host; it listens once it has said so.
        /// </summary>
        public static Process StartAddinSide(string disk, string option = "")
        {
            Process client = Start("DesktopClient.exe", "addin " + disk + " " + option);
            client.StandardOutput.ReadLine();
            return client;
        }

        /// <summary>
        /// Where the content of a file on that cloud disk is kept, or null when the disk has no such file.
        /// </summary>
        public static string Stored(string disk, string path)
        {
            CalviNor.Init(new ServerConfig { Host = disk });
            NdFsInfoResponse info = CalviNor.Agent.fs.InfoByPath(0, path);
            return info.Succeeded ? Path.Combine(CalviNor.Agent.Context.Root, "blobs", info.Item.Stor) : null;
        }

        /// <summary>
        /// OfficeHost.exe /register or /unregister of the add-in class, as regasm calls it: the LoadBehavior,
        /// FriendlyName and Description of Office's key of the add-in then, or null where there is no key.
        /// </summary>
        public static object[] Host(string verb, Type addin, RegistryKey hive, string key)
        {
            MethodInfo main = Assembly.Load("OfficeHost").GetType("OfficeHost.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
            main.Invoke(null, new object[] { new[] { verb, addin.Assembly.Location, addin.FullName } });
            using (RegistryKey added = hive.OpenSubKey(key))
                return added == null ? null : new[] { added.GetValue("LoadBehavior"), added.GetValue("FriendlyName"), added.GetValue("Description") };
        }

        /// <summary>
        /// Installs a launcher that only leaves a mark in its folder, runs what should start it,
        /// and tells whether it was started.
        /// </summary>
        public static bool StartsTheLauncher(System.Action run)
        {
            string key = Environment.Is64BitOperatingSystem ? @"SOFTWARE\Wow6432Node\Calvinor" : @"SOFTWARE\Calvinor";
            string install = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "CalvinorInstall")).FullName;
            string launcher = Path.Combine(install, "DesktopClient.exe"), mark = Path.Combine(install, "started.txt");
            File.WriteAllText(launcher, "#!/bin/sh\necho started > started.txt\n");
            Process.Start("chmod", "+x \"" + launcher + "\"").WaitForExit();
            File.Delete(mark);
            using (RegistryKey setup = Registry.LocalMachine.CreateSubKey(key))
                setup.SetValue("InstallPath", install);
            try
            {
                run();
                for (int i = 0; i < 50 && !File.Exists(mark); i++)
                    Thread.Sleep(100);
                return File.Exists(mark);
            }
            finally
            {
                Registry.LocalMachine.DeleteSubKeyTree(key);
            }
        }
    }
}
