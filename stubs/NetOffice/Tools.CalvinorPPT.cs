// Stand-in for NetOffice.Tools' add-in base: the attributes an add-in class carries, its registration as an Office add-in, and the connection events it handles, raised as the Office application calls IDTExtensibility2.
using System;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using NetOffice.OfficeApi;

namespace NetOffice.Tools
{
    public enum RegistrySaveLocation
    {
        LocalMachine = 0,
        CurrentUser = 1
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class COMAddinAttribute : Attribute
    {
        public COMAddinAttribute(string name, string description, int loadBehavior)
        {
            Name = name;
            Description = description;
            LoadBehavior = loadBehavior;
        }

        public string Name { get; private set; }
        public string Description { get; private set; }
        public int LoadBehavior { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class CustomUIAttribute : Attribute
    {
        public CustomUIAttribute(string value)
        {
            Value = value;
        }

        public string Value { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class RegistryLocationAttribute : Attribute
    {
        public RegistryLocationAttribute(RegistrySaveLocation value)
        {
            Value = value;
        }

        public RegistrySaveLocation Value { get; private set; }
    }

    public delegate void OnConnectionEventHandler(object Application, ext_ConnectMode ConnectMode, object AddInInst, ref Array custom);
    public delegate void OnDisconnectionEventHandler(ext_DisconnectMode RemoveMode, ref Array custom);
    public delegate void OnStartupCompleteEventHandler(ref Array custom);

    /// <summary>
    /// An add-in of any Office application: each call of the application raises its event.
    /// </summary>
    public abstract class COMAddinBase : IDTExtensibility2, IRibbonExtensibility
    {
        public event OnConnectionEventHandler OnConnection;
        public event OnDisconnectionEventHandler OnDisconnection;
        public event OnStartupCompleteEventHandler OnStartupComplete;

        /// <summary>
        /// As regasm calls it: the application's add-in key for the class's ProgId, under the hive
        /// its RegistryLocation names, with the LoadBehavior, name and description of its COMAddin.
        /// </summary>
        [ComRegisterFunction]
        public static void RegisterFunction(Type type)
        {
            var addin = (COMAddinAttribute)Attribute.GetCustomAttribute(type, typeof(COMAddinAttribute));
            using (RegistryKey key = Hive(type).CreateSubKey(AddinKey(type)))
            {
                key.SetValue("LoadBehavior", addin.LoadBehavior);
                key.SetValue("FriendlyName", addin.Name);
                key.SetValue("Description", addin.Description);
            }
        }

        [ComUnregisterFunction]
        public static void UnregisterFunction(Type type)
        {
            Hive(type).DeleteSubKey(AddinKey(type), false);
        }

        static RegistryKey Hive(Type type)
        {
            var location = (RegistryLocationAttribute)Attribute.GetCustomAttribute(type, typeof(RegistryLocationAttribute));
            return location.Value == RegistrySaveLocation.LocalMachine ? Registry.LocalMachine : Registry.CurrentUser;
        }

        /// <summary>
        /// Office's key of the add-in, Software\Microsoft\Office\APPLICATION\Addins\PROGID, the application
        /// being the one whose COMAddin (NetOffice.APPLICATIONApi.Tools) the class derives from.
        /// </summary>
        static string AddinKey(Type type)
        {
            var app = type;
            while (app.BaseType != typeof(COMAddinBase)) app = app.BaseType;
            return @"Software\Microsoft\Office\" + app.Namespace.Split('.')[1].Replace("Api", "") + @"\Addins\" + Marshal.GenerateProgIdForType(type);
        }

        void IDTExtensibility2.OnConnection(object Application, ext_ConnectMode ConnectMode, object AddInInst, ref Array custom)
        {
            if (OnConnection != null) OnConnection(Application, ConnectMode, AddInInst, ref custom);
        }

        void IDTExtensibility2.OnDisconnection(ext_DisconnectMode RemoveMode, ref Array custom)
        {
            if (OnDisconnection != null) OnDisconnection(RemoveMode, ref custom);
        }

        void IDTExtensibility2.OnStartupComplete(ref Array custom)
        {
            if (OnStartupComplete != null) OnStartupComplete(ref custom);
        }

        void IDTExtensibility2.OnAddInsUpdate(ref Array custom) { }

        void IDTExtensibility2.OnBeginShutdown(ref Array custom) { }

        public virtual string GetCustomUI(string RibbonID)
        {
            return "";
        }
    }
}
