using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;
using NetOffice;
using NetOffice.ExcelApi;
using NetOffice.OfficeApi;
using NetOffice.WordApi;
using System.Xml;
using System.Diagnostics;
using PeldaVex.Properties;
using stdole;
using ExcelApplication = NetOffice.ExcelApi.Application;
using WordApplication = NetOffice.WordApi.Application;
using Window = NetOffice.WordApi.Window;

namespace PeldaVex
{
    /// <summary>
    /// Office add-in made in C#
    /// </summary>
    [Guid("65E09829-E3FE-4E27-89D9-AA3D7408B736"), ProgId("PeldaVex.Addin"), ComVisible(true)]
    public class Addin : NetOffice.Tools.IDTExtensibility2, IRibbonExtensibility
    {
        #region Registration Logic

        /// <summary>
        /// These WOW6432Node paths are the 32-bit registry view, written alongside the native paths
        /// below.
        /// </summary>
        private static readonly string _addinOfficeWordRegistryKey32Node = @"Software\WOW6432Node\Microsoft\Office\Word\AddIns\";
        private static readonly string _addinOfficeExcelRegistryKey32Node = @"Software\WOW6432Node\Microsoft\Office\Excel\AddIns\";
        private static readonly string _addinOfficeWordRegistryKey = @"Software\Microsoft\Office\Word\AddIns\"; 
        private static readonly string _addinOfficeExcelRegistryKey = @"Software\Microsoft\Office\Excel\AddIns\"; 

        /// <summary>
        /// Registry_s for friendlyname, Description and prodid to pass the xml test
        /// </summary>
        private static readonly string _prodId = "PeldaVex.Addin";

        private static readonly string _addinFriendlyName = "PeldaVex";
        private static readonly string _addinDescription = "PeldaVex to convert word document to PDF";

        /// <summary>
        /// Register the add-in
        /// </summary>
        /// <param name="type">Com class type</param>
        [ComRegisterFunction()]
        public static void RegisterFunction(Type type)
        {
            try
            {
                // Assembly path 
                var assemb = Assembly.GetAssembly(typeof(Addin));
                RegistryKey rk2 = Registry.ClassesRoot.CreateSubKey(string.Format(@"CLSID\{0}{1}{2}\{3}\{4}", '{', type.GUID.ToString().ToUpper(), '}', @"InprocServer32", @"1.0.0.0"));
                rk2.SetValue("CodeBase", assemb.CodeBase);
                rk2.Close();

                Registry.ClassesRoot.CreateSubKey(string.Format(@"CLSID\{0}{1}{2}\{3}", '{', type.GUID.ToString().ToUpper(), '}', @"Programmable"));
                // CreateSubKey opens the key if it exists. The default value is written only when
                // none is set, so an existing one is never overwritten.
                rk2 = Registry.ClassesRoot.CreateSubKey(@"Interface\{000C0601-0000-0000-C000-000000000046}");
                var pathWo = rk2.GetValue(@"") as string;
                if (pathWo == null)
                {
                    rk2.SetValue(@"", @"Office .NET Framework Lockback Bypass Key");
                }
                rk2.Close();

                //*******************************************************************************
                //HKEY_LOCAL_MACHINE
                //Software\Microsoft\Office\Word\Addins\PROGRAMMEDID
                //  REG_DWORD   LoadBehavior 3
                //  REG_SZ      Description
                //*******************************************************************************
                try
                {
                    // Each host and registry view is written in its own try block, so a failure on
                    // one, for example a missing WOW6432Node, does not skip the others.
                    // LoadBehavior 3 makes the host load the add-in at startup.
                    Registry.LocalMachine.CreateSubKey(_addinOfficeWordRegistryKey + _prodId);
                    RegistryKey keyAddinForWord = Registry.LocalMachine.OpenSubKey(_addinOfficeWordRegistryKey + _prodId, true);
                    keyAddinForWord.SetValue(@"LoadBehavior", Convert.ToInt32(3));
                    keyAddinForWord.SetValue(@"FriendlyName", _addinFriendlyName);
                    keyAddinForWord.SetValue(@"Description", _addinDescription);
                    keyAddinForWord.Close();
                }
                catch (Exception){ /* continue */ }

                //// Register for WOW64
                try
                {
                    Registry.LocalMachine.CreateSubKey(_addinOfficeWordRegistryKey32Node + _prodId);
                    RegistryKey keyAddinForWord32Node = Registry.LocalMachine.OpenSubKey(_addinOfficeWordRegistryKey32Node + _prodId, true);
                    keyAddinForWord32Node.SetValue(@"LoadBehavior", Convert.ToInt32(3));
                    keyAddinForWord32Node.SetValue(@"FriendlyName", _addinFriendlyName);
                    keyAddinForWord32Node.SetValue(@"Description", _addinDescription);
                    keyAddinForWord32Node.Close();
                }
                catch (Exception){ /* continue */}  


                try
                {
                    Registry.LocalMachine.CreateSubKey(_addinOfficeExcelRegistryKey + _prodId);
                    RegistryKey keyAddinForExcel = Registry.LocalMachine.OpenSubKey(_addinOfficeExcelRegistryKey + _prodId, true);
                    keyAddinForExcel.SetValue(@"LoadBehavior", Convert.ToInt32(3));
                    keyAddinForExcel.SetValue(@"FriendlyName", _addinFriendlyName);
                    keyAddinForExcel.SetValue(@"Description", _addinDescription);
                    keyAddinForExcel.Close();
                }
                catch (Exception) { /* continue */ }

                //// Register for WOW64
                try
                {
                    Registry.LocalMachine.CreateSubKey(_addinOfficeExcelRegistryKey32Node + _prodId);
                    RegistryKey keyAddinForExcel32Node = Registry.LocalMachine.OpenSubKey(_addinOfficeExcelRegistryKey32Node + _prodId, true);
                    keyAddinForExcel32Node.SetValue(@"LoadBehavior", Convert.ToInt32(3));
                    keyAddinForExcel32Node.SetValue(@"FriendlyName", _addinFriendlyName);
                    keyAddinForExcel32Node.SetValue(@"Description", _addinDescription);
                    keyAddinForExcel32Node.Close();
                }
                catch (Exception) { /* continue */ } 


            }
            catch (Exception e)
            {
                // For message "x" this yields two newlines, "Details:", two newlines, then "x".
                string sBuilder = string.Format("{1}{1}Details:{1}{1}{0}", e.Message, Environment.NewLine);
                MessageBox.Show("An error occured." + sBuilder, "Register "+_prodId, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Unegister the add-in
        /// </summary>
        /// <param name="type">Com class type</param>
        [ComUnregisterFunction()]
        public static void UnregisterFunction(Type type)
        {
            try
            {
                // Passing false means a key that is already gone raises no exception, so uninstall
                // can run more than once.
                Registry.ClassesRoot.DeleteSubKey(string.Format(@"CLSID\{0}{1}{2}\{3}", '{', type.GUID.ToString().ToUpper(), '}', @"Programmable"), false);
                Registry.LocalMachine.DeleteSubKey(_addinOfficeWordRegistryKey + _prodId, false);
                Registry.LocalMachine.DeleteSubKey(_addinOfficeExcelRegistryKey + _prodId, false);
                Registry.LocalMachine.DeleteSubKey(_addinOfficeWordRegistryKey32Node + _prodId, false);
                Registry.LocalMachine.DeleteSubKey(_addinOfficeExcelRegistryKey32Node + _prodId, false);
            }
            catch (Exception e)
            {
                string sBuilder = string.Format("{1}{1}Details:{1}{1}{0}", e.Message,Environment.NewLine);
                MessageBox.Show("An error occured." + sBuilder, "Unregister "+_prodId, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
         #endregion Registration Logic
        
        #region Constructor Destructor

         #region Addin ctor
        public Addin()
        {
        }
        #endregion ctor Addin

        #endregion Constructor Destructor

        #region IDTExtensibility2 Member

        /// <summary>
        /// Event on Connect
        /// </summary>
        /// <param name="custom">Custom arguments</param> 
        void NetOffice.Tools.IDTExtensibility2.OnConnection(object Application, NetOffice.Tools.ext_ConnectMode ConnectMode, object AddInInst, ref Array custom)
        {
            // Any exception during connection is ignored, which can leave _officeApplication unset
            // for every later ribbon callback.
            try
            {
                
                // The post-install program runs only when VersionDate under the current user's key
                // is missing or empty. WaitForExit blocks host startup until it finishes.
                if (String.IsNullOrEmpty(RegistryHelper.ReadValue<string>(Registry.CurrentUser, @"Software\Evriza PDF Creator (Printer)", "VersionDate")))
                {
                    var pProcess = new Process();
                    var postinstallPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                    // The program is looked for one folder above the add-in assembly. With the
                    // assembly in C:\X\Addin\, this runs C:\X\DalneNo.exe.
                    postinstallPath = Directory.GetParent(postinstallPath).FullName;
                    pProcess.StartInfo.FileName = Path.Combine(postinstallPath, "DalneNo.exe");
                    pProcess.StartInfo.ErrorDialog = true;
                    pProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                    pProcess.StartInfo.CreateNoWindow = true;
                    pProcess.Start();
                    pProcess.WaitForExit();
                }

                // The proxy is wrapped once only to test which host loaded the add-in. If it is
                // neither Excel nor Word, _officeApplication stays null and _officeTypeObj keeps
                // its default.
                COMObject currentApplicationObj = NetOffice.Core.Default.CreateObjectFromComProxy(null, Application);
                
                if (currentApplicationObj is ExcelApplication)
                {
                    _officeTypeObj = OfficeTypes.Excel;
                    _officeApplication = new NetOffice.ExcelApi.Application(null, Application);
                }

                else if (currentApplicationObj is WordApplication)
                {
                    _officeTypeObj = OfficeTypes.Word;
                    _officeApplication = new NetOffice.WordApi.Application(null, Application);
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Event on Disconnect
        /// </summary>
        /// <param name="RemoveMode">The mode used to remove the add-in</param>
        /// <param name="custom">Custom arguments</param>
        void NetOffice.Tools.IDTExtensibility2.OnDisconnection(NetOffice.Tools.ext_DisconnectMode RemoveMode, ref Array custom)
        { 
            try
            {
                // Disposal is cast by the same type recorded in OnConnection, so the two must stay
                // in step.
                if (_officeTypeObj == OfficeTypes.Excel)
                {
                    ((ExcelApplication)_officeApplication).Dispose();
                }

                else if (_officeTypeObj == OfficeTypes.Word)
                {
                    ((WordApplication)_officeApplication).Dispose();
                }
            }
            catch (Exception)
            {

            }
        }

        void NetOffice.Tools.IDTExtensibility2.OnAddInsUpdate(ref Array custom)
        {
            // do nothing
        }

        void NetOffice.Tools.IDTExtensibility2.OnBeginShutdown(ref Array custom)
        {
        }

        void NetOffice.Tools.IDTExtensibility2.OnStartupComplete(ref Array custom)
        {
            // The toggle and Buy visibility are read here, after startup completes, not during
            // connection.
            InitializeToggleButtonAndCopyInIFile();
        }
        #endregion IDTExtensibility2 Member

        #region IRibbonExtensibility Member

        /// <summary>
        /// Get the CustomUI
        /// </summary>
        /// <returns>the custom UI as XML string </returns>
        public string GetCustomUI(string RibbonID)
        {
            try
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(ReadString("RibbonUI.xml"));

                XmlNodeList listOfItems = (doc.DocumentElement).GetElementsByTagName("item");
                XmlNode node = null;
                // There is no break, so if several items share the id the last match becomes the
                // anchor.
                foreach (XmlNode item in listOfItems)
                {
                    if ((item as XmlElement).GetAttribute("id") == "LetterHead_Def")
                    {
                        node = item;
                    }
                }

                if (node != null)
                {
                    EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
                    handler.ActiveApplication = _officeApplication;
                    var collNames = handler.GetLetterheadSets();

                    foreach (string letterHeadName in collNames)
                    {
                        XmlElement item = doc.CreateElement("item", doc.DocumentElement.NamespaceURI);
                        item.SetAttribute("id", letterHeadName);
                        item.SetAttribute("label", letterHeadName);
                        item.RemoveAttribute("xmlns");

                        // New sets go under the anchor's parent, after its existing children, in
                        // the order GetLetterheadSets returns them.
                        node.ParentNode.AppendChild(item);                        
                    }
                }


                StringWriter sw = new StringWriter();
                XmlTextWriter xtw = new XmlTextWriter(sw);
                doc.WriteTo(xtw);
                string xmlString = sw.ToString();
                return xmlString;
            }
            catch (Exception)
            {
                // Any failure, including a missing RibbonUI.xml resource, returns an empty string
                // instead of throwing out to the host.
                return ""; 
            }            
        }

        public stdole.IPictureDisp GetImage(NetOffice.OfficeApi.IRibbonControl control)
        {
            switch (control.Id)
            {
                case "EvrizaFolder":
                    return PictureConverter.ImageToPictureDisp(Resources.buttons_normal_Folder);
                case "EvrizaEmailAttach":
                    return PictureConverter.ImageToPictureDisp(Resources.buttons_normal_Email);
                case "EvrizaPrint":
                    return PictureConverter.ImageToPictureDisp(Resources.buttons_normal_Printer);
                case "EvrizaMagicWand":
                    return PictureConverter.ImageToPictureDisp(Resources.buttons_normal_MW);
                case "EvrizaLetterHead":
                    // The letterhead icon follows _bActivateToggle and changes only after the
                    // control is invalidated.
                    if (_bActivateToggle)
                    {
                        return PictureConverter.ImageToPictureDisp(Resources.letterhead_on);
                    }
                    else
                    {
                        return PictureConverter.ImageToPictureDisp(Resources.letterhead_off);
                    }
                case "EvrizaSettings":
                    return PictureConverter.ImageToPictureDisp(Resources.buttons_normal_Sett);
                case "EvrizaHelp":
                    return PictureConverter.ImageToPictureDisp(Resources.evriza_ribbon_help);
                case "EvrizaBuy":
                    return PictureConverter.ImageToPictureDisp(Resources.evriza_ribbon_buy);
                    case "LetterheadSetRefresh":
                    return PictureConverter.ImageToPictureDisp(Resources.evriza_ribbon_Refresh);
                default:
                    return null;
            }
        }

        public string GetScreentip(NetOffice.OfficeApi.IRibbonControl control)
        {
            // Every control bound to this callback gets the same letterhead text, whatever its id.
            return "Add Letter Head to PDF is now Switched " + ((_bActivateToggle) ? "ON" : "OFF");
        }

        /// <summary>
        /// Callback for custom UI interactions
        /// </summary>
        /// <param name="control"></param>
        public void SavePDFToFolder_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            handler.EvrizaFolderHandler(_bActivateToggle);

            // Invalidating makes the host call the control's get callbacks again.
            RibbonUI.InvalidateControl(control.Id);
        }


        public void EmailAttach_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            handler.EvrizaEmailHandler(_bActivateToggle);

            RibbonUI.InvalidateControl(control.Id);
        }

        public void Print_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            handler.EvrizaPrintHandler(_bActivateToggle);

            RibbonUI.InvalidateControl(control.Id);
        }

        public void MagicWand_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            handler.EvrizaMagicWandHandler(_bActivateToggle);
            
            RibbonUI.InvalidateControl(control.Id);
        }

        public void LetterHeadToggle_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            // The order matters. The flag is flipped first, then persisted, then the control is
            // invalidated, so the re-queried GetImage and GetScreentip see the new value.
            _bActivateToggle = !_bActivateToggle;

            UpdateToggleValueToInifile();
            
            RibbonUI.InvalidateControl(control.Id);
        }

        public void EvrizaSettings_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            handler.EvrizaSettingsHandler();

            RibbonUI.InvalidateControl(control.Id);
        }

        public void EvrizaHelp_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            handler.EvrizaHelpsHandler();

            RibbonUI.InvalidateControl(control.Id);
        }

        public void EvrizaBuy_Click(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            handler.EvrizaBuyHandler();

            RibbonUI.InvalidateControl(control.Id);
        }
        #endregion IRibbonExtensibility Member

        #region Ribbon Callbacks

        /// <summary>
        /// Callback on load of ribbons.
        /// </summary>
        /// <param name="ribbonUI"></param>
        public void OnLoadRibonUI(NetOffice.OfficeApi.IRibbonUI ribbonUI)
        {
            RibbonUI = ribbonUI;
        }

        #region Ribbon Properties
        /// <summary>
        /// Ribbon Object
        /// </summary>
        internal NetOffice.OfficeApi.IRibbonUI RibbonUI { get; private set; }

        #endregion Ribbon Properties

        #endregion Ribbon Callbacks

        #region Private methods

        /// <summary>
        /// Read embedded object
        /// </summary>
        /// <param name="fileName">file name</param>
        /// <returns></returns>
        private static string ReadString(string fileName)
        {
            //Resource stream
            Assembly a = typeof(Addin).Assembly;
            // Embedded resources are named assembly name + "." + file name. For an assembly named
            // PeldaVex this is "PeldaVex.RibbonUI.xml".
            Stream stream = a.GetManifestResourceStream(a.GetName().Name + "." + fileName);

            if (stream == null)
                throw new IOException("Error accessing resource Stream.");

            StreamReader textStreamReader = new StreamReader(stream);

            if (textStreamReader == null)
                throw new IOException("Error accessing resource File.");

            string text = textStreamReader.ReadToEnd();

            stream.Close();
            textStreamReader.Close();

            return text;
        }

        #endregion Private methods

        #region "IFile" Functions

        /// <summary>
        /// Initialize the Toggle button icon 
        /// </summary>
        private void InitializeToggleButtonAndCopyInIFile()
        {
            
            // The letterhead is on by default. It is switched off only when the INI exists and
            // MetofZonder is exactly "0".
            _bActivateToggle = true;

            string installPath = RegistryHelper.ReadValue<string>(Registry.CurrentUser, @"Software\Evriza PDF Creator (Printer)", "InstallPath");

            // Get the LOCALAPPDATA
            string localAppData = RegistryHelper.ReadValue<string>(Registry.CurrentUser, @"Software\Evriza PDF Creator (Printer)", "LocalAppData");
            if (string.IsNullOrEmpty(localAppData))
            {
                 localAppData = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
            }

            // The INI name comes from the last segment of InstallPath. InstallPath
            // "C:\Programs\Foo" gives <localAppData>\Evriza\Foo.ini, and an empty InstallPath
            // gives Evriza.ini.
            string iniFullPath = localAppData + @"\Evriza\" + ((string.IsNullOrEmpty(installPath)) ? "Evriza" : Path.GetFileName(installPath)) + ".ini";

            if (File.Exists(iniFullPath))
            { 
                // The copy overwrites system32.ini on every startup, and happens only when the
                // source INI exists.
                File.Copy(iniFullPath, localAppData + @"\Evriza\\system32.ini", true);

                if (IniFIleParser.IniReadValue("Overlay", "MetofZonder", iniFullPath) == "0")
                {
                    _bActivateToggle = false;
                }

                // The key comparison ignores case. _bBuyVisibility is only ever set to true, never
                // reset.
                if (IniFIleParser.IniReadValue("Product", "Key", iniFullPath).ToLower()=="free")
                {
                    _bBuyVisibility = true;
                }
            }
        }

        /// <summary>
        /// Update the LetterHead toggle button value
        /// </summary>
        private void UpdateToggleValueToInifile()
        {
            string installPath = RegistryHelper.ReadValue<string>(Registry.CurrentUser, @"Software\Evriza PDF Creator (Printer)", "InstallPath");

            // Get the LOCALAPPDATA
            string localAppData = RegistryHelper.ReadValue<string>(Registry.CurrentUser, @"Software\Evriza PDF Creator (Printer)", "LocalAppData");
            if (string.IsNullOrEmpty(localAppData))
            {
                 localAppData = Environment.ExpandEnvironmentVariables(EvrizaConstants.DefaultLocalAppData);
            }

            // This path must be built the same way as in InitializeToggleButtonAndCopyInIFile, or
            // the toggle is written to a different file than the one read at startup.
            string iniFullPath = localAppData + @"\Evriza\" + ((string.IsNullOrEmpty(installPath)) ? "Evriza" : Path.GetFileName(installPath)) + ".ini";

            // When the INI is absent nothing is written, so a toggle change lasts only for the
            // current session.
            if (File.Exists(iniFullPath))
            {
                IniFIleParser.IniWriteValue("Overlay", "MetofZonder", (_bActivateToggle) ? "1" : "0", iniFullPath);
            }
        }

        #endregion "IFile" Functions

        #region Ribbon Callback functions
      
        public void LetterheadSetItem_Click(NetOffice.OfficeApi.IRibbonControl control, string ItemId, int Index)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
            // The chosen set is stored through the handler. The dropdown is not invalidated, so
            // its selected index is re-read only when the host next asks.
            handler.SetLastLetterheadSet(ItemId);
        }

        public int LetterheadSetItem_SelectIndex(NetOffice.OfficeApi.IRibbonControl control)
        {
            EvrizaPdfHandler handler = new EvrizaPdfHandler(_officeTypeObj);
            handler.ActiveApplication = _officeApplication;
           var collNames = handler.GetLetterheadSets();
           var lastLetterheadSet = handler.GetLastLetterheadSet();

           // The sets are appended after the existing items, so the shift of one assumes a single
           // item, LetterHead_Def, comes before them in the dropdown. A saved set that is not in
           // the list gives -1 + 1 = 0. With sets {"A","B"} and last set "B", IndexOf gives 1 and
           // the callback returns 2.
           return Array.IndexOf(collNames, lastLetterheadSet) + 1;
        }

        public bool ButtonVisibilty(NetOffice.OfficeApi.IRibbonControl control)
        {
            // Only the EvrizaBuy control can be made visible here. Any other control bound to
            // this callback is always hidden.
            if (control.Id == "EvrizaBuy" && _bBuyVisibility == true)
                return true;
            else
                return false;
        }

        #endregion

        #region Private Variables
        /// <summary>
        /// The field starts true, and InitializeToggleButtonAndCopyInIFile sets it to true again
        /// before reading the INI.
        /// </summary>
        private bool _bActivateToggle = true;
        private bool _bBuyVisibility;
        private object _officeApplication;
        /// <summary>
        /// This holds its default until OnConnection recognises Excel or Word. Every handler
        /// receives it unchanged.
        /// </summary>
        private OfficeTypes _officeTypeObj;
        #endregion
    }
}
