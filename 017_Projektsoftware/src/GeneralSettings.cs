/*
 * Keeps the program's user settings in memory and moves them to and from one registry key under
 * HKEY_CURRENT_USER. The constructor calls ReadSettings, which loads every group at once and uses
 * culture-based or fixed defaults for missing values. The Set and Get methods then work only on
 * the in-memory fields. Language, unit system, averaging, plausibility, preview, unbound-layer and
 * proxy values reach the registry only through WriteSettings, while device entries and form-sheet
 * texts are written at once by their own methods. Device data lives in parallel lists whose
 * positions match the numeric suffix of the registry value names.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Windows;
using MIT_SCAN_TX_Lib;
using System.Globalization;

namespace Projektsoftware
{
    public class GeneralSettings
    {
        /// General Parameters
        const string RegVal_SpecLanguage = "Language";
        const string RegVal_SpecUnitSystem = "UnitSystem";
        const string RegVal_SpecAMM = "AMM";
        const string RegVal_SpecPlausible = "ShowPlausibility";
        const string RegVal_SpecPreview = "ShowPreview";
        const string RegVal_SpecUnboundLayer = "UnboundLayer";

        /// <summary>
        /// Set to 1 for German and 0 for English by SetLanguage(string); SetLanguage(int) stores
        /// any number unchanged.
        /// </summary>
        private int MyLanguage;
        private UnitSystem MyUnitSystem;
        /// <summary>
        /// MyAMM, ShowPlausibility and ShowPreview hold 1 for on and 0 for off; their getters treat
        /// any other stored number as off.
        /// </summary>
        private int MyAMM;
        private int ShowPlausibility;
        private int ShowPreview;

        /// Device-specific parameters
        const string RegVal_UserKeys = "UserKeys_";
        const string RegVal_UserDevice = "UserDevice_";
        const string RegVal_UserFriendly = "UserFriendlyname_";
        const string RegVal_UserRefl = "UserRefls_";
        /// <summary>
        /// Index that the next AddUserKey writes to; ReadSettings sets it to the number of
        /// consecutive entries found. Being static, it is shared by all instances, so the latest
        /// ReadSettings on any instance decides it.
        /// </summary>
        private static int CurDevice = 0;
        /// <summary>
        /// These four lists are parallel: position k holds the data read from the values ending in
        /// k. AddUserKey extends only the keys and devices, so the other two lists can be shorter.
        /// </summary>
        private List<string> UserKeys;
        private List<string> UserDevices;
        private List<string> UserFriendlyName;
        /// <summary>
        /// Each array has one flag per character of the stored reflection string, and at least 16
        /// flags.
        /// </summary>
        private List<bool[]> UserRefls;

        /// Concrete Info for Form-Sheets
        const string RegVal_FS_Contractor_1 = "FS_Contractor_1";
        const string RegVal_FS_Contractor_2 = "FS_Contractor_2";
        const string RegVal_FS_Contractor_3 = "FS_Contractor_3";
        const string RegVal_FS_Ordering_1 = "FS_Ordering_1";
        const string RegVal_FS_Ordering_2 = "FS_Ordering_2";
        const string RegVal_FS_Ordering_3 = "FS_Ordering_3";
        const string RegVal_FS_Nr = "FS_Nr";
        const string RegVal_FS_OZ_1 = "FS_OZ_1";
        const string RegVal_FS_OZ_2 = "FS_OZ_2";
        const string RegVal_FS_OZ_3 = "FS_OZ_3";
        const string RegVal_FS_Descr_Build = "FS_Descr_Build";
        const string RegVal_FS_OZ_ShortDescr = "FS_OZ_ShortDescr";
        const string RegVal_FS_Accomplished = "FS_OZ_Accomplished";
        const string RegVal_FS_For_Contractor = "FS_For_Contractor";
        const string RegVal_FS_For_Ordering = "FS_For_Ordering";

        /// <summary>
        /// Filled by ReadSettings and returned by GetFormSheetContents; SetFormSheetContents does
        /// not change these fields.
        /// </summary>
        private string FS_Contractor_1;
        private string FS_Contractor_2;
        private string FS_Contractor_3;
        private string FS_Ordering_1;
        private string FS_Ordering_2;
        private string FS_Ordering_3;
        private string FS_Nr;
        private string FS_OZ_1;
        private string FS_OZ_2;
        private string FS_OZ_3;
        private string FS_Descr_Build;
        private string FS_OZ_ShortDescr;
        private string FS_Accomplished;
        private string FS_For_Contractor;
        private string FS_For_Ordering;

        const string RegVal_Proxy_Server = "Proxy_Server";
        const string RegVal_Proxy_Port = "Proxy_Port";
        const string RegVal_Proxy_User = "Proxy_User";
        private string proxy_Server;
        private int proxy_Port;
        private string proxy_User;

        /// <summary>
        /// Holds 1 when unbound layers are on and 0 otherwise.
        /// </summary>
        private int Unbound_Layer;

        public GeneralSettings()
        {
            ReadSettings();
        }

        /// <summary>
        /// Rebuilds all lists and fields from the registry, so calling it again discards Set calls
        /// that WriteSettings has not yet saved.
        /// </summary>
        public void ReadSettings()
        {
            UserKeys = new List<string>();
            UserDevices = new List<string>();
            UserFriendlyName = new List<string>();
            UserRefls = new List<bool[]>();

            string Path = @"HKEY_CURRENT_USER\Software\MIT GmbH\MIT-Projektsoftware\GeneralSettings\";

            // Writing this value creates the key path if it is missing, so the GetValue calls
            // below find the key and return their given defaults for absent values instead of
            // null.
            Registry.SetValue(Path, "KeyExist", 1);
      
            //Overall System Settings
            int OtherLanguage = 0;
            CultureInfo currentCulture = CultureInfo.InstalledUICulture;
            // The default is 1 only when the installed Windows UI culture is exactly de-DE; de-AT,
            // for example, gives 0. A stored value always wins over this default.
            if (currentCulture.Name == "de-DE")
            {
                OtherLanguage = 1;
            }
            MyLanguage = (int)Registry.GetValue(Path, RegVal_SpecLanguage, OtherLanguage);

            int OtherUnitSys = 0;
            // The current culture's parent is checked, so en-US and en-GB both give 3 and other
            // cultures give 0. The stored number is cast straight to UnitSys.
            if (CultureInfo.CurrentCulture.Parent.Name.ToLower().Equals("en"))
            {
                OtherUnitSys = 3;
            }
            UnitSys tempUnits = (UnitSys)(int)Registry.GetValue(Path, RegVal_SpecUnitSystem, OtherUnitSys);
            MyUnitSystem = new UnitSystem(tempUnits);

            // Averaging, plausibility display and preview default to on (1) when nothing is
            // stored.
            MyAMM = (int)Registry.GetValue(Path, RegVal_SpecAMM, 1);
            ShowPlausibility = (int)Registry.GetValue(Path, RegVal_SpecPlausible, 1);
            ShowPreview = (int)Registry.GetValue(Path, RegVal_SpecPreview, 1);
            
            //Devices
            bool Loop = true;
            int k = 0;

            // Reads entries 0, 1, 2 and so on, and stops at the first index without a key value. A
            // gap therefore ends the list, and entries after it are not loaded.
            while (Loop)
            {
                // The text "Null" marks a missing value, so a key stored with exactly that text
                // also ends the loop.
                string MyKey = (string)Registry.GetValue(Path, RegVal_UserKeys + k, "Null");
                if (!MyKey.Equals("Null"))
                {
                    UserKeys.Add(MyKey);
                    string MyDevice = (string)Registry.GetValue(Path, RegVal_UserDevice + k, "Null");
                    UserDevices.Add(MyDevice);
                    // A device without a stored friendly name gets an empty string.
                    string MyFriendlyName = (string)Registry.GetValue(Path, RegVal_UserFriendly + k, "");
                    UserFriendlyName.Add(MyFriendlyName);
                    string OtherRefls = "";
                    for (int i = 0; i < 16; i++)
                        OtherRefls += "0";
                    string Reflections = (string)Registry.GetValue(Path, RegVal_UserRefl + k, OtherRefls);
                    // Short strings are padded with '0' to 16 characters, and longer ones keep
                    // their length. For example, "101" becomes "1010000000000000", giving true,
                    // false, true and then thirteen false.
                    for( ; Reflections.Length < 16 ; )
                        Reflections += "0";
                    bool[] MyRefls = new bool[Reflections.Length];
                    for (int i = 0; i < Reflections.Length; i++)
                    {
                        // Any character other than '1' counts as false.
                        if (Reflections[i] == '1') MyRefls[i] = true;
                        else MyRefls[i] = false;
                    }
                    UserRefls.Add(MyRefls);
                    k++;
                }
                else
                {
                    // Number of consecutive entries read, which AddUserKey uses as the next free
                    // index.
                    CurDevice = k;
                    Loop = false;
                }
            }

            //Form-Sheet
            FS_Contractor_1 = (string)Registry.GetValue(Path, RegVal_FS_Contractor_1, "");
            FS_Contractor_2 = (string)Registry.GetValue(Path, RegVal_FS_Contractor_2, "");
            FS_Contractor_3 = (string)Registry.GetValue(Path, RegVal_FS_Contractor_3, "");
            FS_Ordering_1 = (string)Registry.GetValue(Path, RegVal_FS_Ordering_1, "");
            FS_Ordering_2 = (string)Registry.GetValue(Path, RegVal_FS_Ordering_2, "");
            FS_Ordering_3 = (string)Registry.GetValue(Path, RegVal_FS_Ordering_3, "");
            FS_Nr = (string)Registry.GetValue(Path, RegVal_FS_Nr, "");
            FS_OZ_1 = (string)Registry.GetValue(Path, RegVal_FS_OZ_1, "");
            FS_OZ_2 = (string)Registry.GetValue(Path, RegVal_FS_OZ_2, "");
            FS_OZ_3 = (string)Registry.GetValue(Path, RegVal_FS_OZ_3, "");
            FS_Descr_Build = (string)Registry.GetValue(Path, RegVal_FS_Descr_Build, "");
            FS_OZ_ShortDescr = (string)Registry.GetValue(Path, RegVal_FS_OZ_ShortDescr, "");
            FS_Accomplished = (string)Registry.GetValue(Path, RegVal_FS_Accomplished, "");
            FS_For_Contractor = (string)Registry.GetValue(Path, RegVal_FS_For_Contractor, "");
            FS_For_Ordering = (string)Registry.GetValue(Path, RegVal_FS_For_Ordering, "");

            // A stored value is read back. It starts at 0 when none has been written.
            Unbound_Layer = (int)Registry.GetValue(Path, RegVal_SpecUnboundLayer, 0);

            // Proxy defaults are an empty server and user, and port 0.
            proxy_Server = (string)Registry.GetValue(Path, RegVal_Proxy_Server, "");
            proxy_Port = (int)Registry.GetValue(Path, RegVal_Proxy_Port, 0);
            proxy_User = (string)Registry.GetValue(Path, RegVal_Proxy_User, "");

        }

        /// <summary>
        /// Saves only the general, unbound-layer and proxy fields, as DWORD or string values.
        /// Device entries and form-sheet texts are not written here.
        /// </summary>
        public void WriteSettings()
        {
            string Path = @"HKEY_CURRENT_USER\Software\MIT GmbH\MIT-Projektsoftware\GeneralSettings\";

            Registry.SetValue(Path, RegVal_SpecLanguage, MyLanguage, RegistryValueKind.DWord);
            // The unit system is stored as the integer of its UnitSys indicator, which
            // ReadSettings casts back.
            Registry.SetValue(Path, RegVal_SpecUnitSystem, (int)MyUnitSystem.indicator, RegistryValueKind.DWord);
            Registry.SetValue(Path, RegVal_SpecAMM, MyAMM, RegistryValueKind.DWord);
            Registry.SetValue(Path, RegVal_SpecPlausible, ShowPlausibility, RegistryValueKind.DWord);
            Registry.SetValue(Path, RegVal_SpecPreview, ShowPreview, RegistryValueKind.DWord);
            Registry.SetValue(Path, RegVal_SpecUnboundLayer, Unbound_Layer, RegistryValueKind.DWord);
            Registry.SetValue(Path, RegVal_Proxy_Server, proxy_Server, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_Proxy_Port, proxy_Port, RegistryValueKind.DWord);
            Registry.SetValue(Path, RegVal_Proxy_User, proxy_User, RegistryValueKind.String);
        }

        public void SetLanguage(int Lang)
        {
            MyLanguage = Lang;
        }

        /// <summary>
        /// Only the exact texts "German" and "English" change the language; any other text leaves
        /// it as it was.
        /// </summary>
        public void SetLanguage(string Lang)
        {
            if (Lang.Equals("German"))
                MyLanguage = 1;
            else if (Lang.Equals("English"))
                MyLanguage = 0;
        }

        public int GetLanguage()
        {
            return MyLanguage;
        }

        /// <summary>
        /// Changes the indicator on the existing UnitSystem object instead of replacing the object.
        /// </summary>
        public void SetUnitSystem(UnitSys InUnitSystem)
        {
            MyUnitSystem.indicator = InUnitSystem;
        }

        public void GetUnitParams(UnitDim InUnitDimension, ref string UnitName, ref float Factor, ref string FormatString, ref int Decimals)
        {
            MyUnitSystem.getUnitParams(InUnitDimension, ref UnitName, ref Factor, ref FormatString, ref Decimals);
        }

        public int GetSubToMainFactor()
        {
            return MyUnitSystem.getSubToMainFactor();                
        }

        /// <summary>
        /// Only the conversion factor is returned; the unit name, format and decimals are
        /// discarded.
        /// </summary>
        public float GetUnitSys_Factor(UnitDim InUnitDim)
        {
            string Unit = "";
            string Format = "";
            float Factor = 1;
            int Decimals = 0;
            MyUnitSystem.getUnitParams(InUnitDim, ref Unit, ref Factor, ref Format, ref Decimals);
            return Factor;
        }

        /// <summary>
        /// Returns only the decimal count. The name and the format are both written into the same
        /// local, which is then ignored.
        /// </summary>
        public int GetUnitSys_Decimals(UnitDim InUnitDim)
        {
            string Unit = "";
            float Factor = 1;
            int Decimals = 0;
            MyUnitSystem.getUnitParams(InUnitDim, ref Unit, ref Factor, ref Unit, ref Decimals);
            return Decimals;
        }

        public UnitSys GetUnitIndicator()
        {
            return MyUnitSystem.indicator; 
        }

        public void SetAMM(bool DoAveraging)
        {
            if (DoAveraging) MyAMM = 1;
            else MyAMM = 0;
        }

        /// <summary>
        /// Only a stored 1 counts as on; any other number read from the registry gives false.
        /// </summary>
        public bool GetAMM()
        {
            return (MyAMM==1 ? true : false);
        }

        public void SetShowPlausibility(bool ShowPlausibility)
        {
            if (ShowPlausibility) this.ShowPlausibility = 1;
            else this.ShowPlausibility = 0;
        }

        public bool GetShowPlausibility()
        {
            return (ShowPlausibility == 1);
        }

        public void setUnboundLayers(bool UnboundLayers)
        {
            if (UnboundLayers) Unbound_Layer = 1;
            else Unbound_Layer = 0;
        }

        public bool getUnboundLayers()
        {
            return (Unbound_Layer == 1);
        }

        public void setProxyServer(string inServer)
        {
            proxy_Server = inServer;
        }

        public string getProxyServer()
        {
            return proxy_Server;            
        }

        public void setProxyPort(int inPort)
        {
            proxy_Port = inPort;
        }

        public int getProxyPort()
        {
            return proxy_Port;
        }

        public void setProxyUser(string inUser)
        {
            proxy_User = inUser;
        }

        public string getProxyUser()
        {
            return proxy_User;
        }

        public void SetShowLiveUpdate(bool ShowLiveUpdate)
        {
            if (ShowLiveUpdate)
                ShowPreview = 1;
            else ShowPreview = 0;
        }

        public bool GetShowLiveUpdate()
        {
            return (ShowPreview == 1);
        }

        /// <summary>
        /// These getters return the internal lists themselves, so changes made by a caller alter
        /// this object's state.
        /// </summary>
        public List<string> GetAllUserDevices()
        {
            return UserDevices;
        }

        public List<string> GetAllFriendlyNames()
        {
            return UserFriendlyName;
        }

        public List<bool[]> GetAllRefls()
        {
            return UserRefls;
        }

        /// <summary>
        /// Adds a key for a device at the next free index and writes both to the registry at once.
        /// A key already in the list is ignored, but the same device number can still be added with
        /// a different key. The friendly-name and reflection lists are not extended here.
        /// </summary>
        public void AddUserKey(string DevNo, string Key)
        {
            string Path = @"HKEY_CURRENT_USER\Software\MIT GmbH\MIT-Projektsoftware\GeneralSettings\";
            if (!(UserKeys.Contains(Key)))
            {
                Registry.SetValue(Path, RegVal_UserKeys + CurDevice, Key, RegistryValueKind.String);
                Registry.SetValue(Path, RegVal_UserDevice + CurDevice, DevNo, RegistryValueKind.String);
                CurDevice++;
                UserKeys.Add(Key);
                UserDevices.Add(DevNo);
            }
        }

        /// <summary>
        /// Writes the name at the index of the first entry with this device number; unknown device
        /// numbers are ignored.
        /// </summary>
        public void AddUserFriendlyName(string DevNo, string FriendlyName)
        {
            string Path = @"HKEY_CURRENT_USER\Software\MIT GmbH\MIT-Projektsoftware\GeneralSettings\";
            if (UserDevices.Contains(DevNo))
            {
                int i = UserDevices.IndexOf(DevNo);
                if (i != -1)
                {
                    Registry.SetValue(Path, RegVal_UserFriendly + i, FriendlyName, RegistryValueKind.String);
                    // The name is replaced at i. The list is padded with empty names up to i first.
                    while (UserFriendlyName.Count <= i)
                        UserFriendlyName.Add("");
                    UserFriendlyName[i] = FriendlyName;
                }
            }
        }

        /// <summary>
        /// Encodes the flags as a string of '1' and '0' and writes it at the device's first index.
        /// UserRefls is not updated, so GetAllRefls shows the new flags only after the next
        /// ReadSettings. For example, {true, false, true} is stored as "101" and read back padded
        /// to 16 flags.
        /// </summary>
        public void AddReflsToUserKey(string DevNo, bool[] Refls)
        {
            string Path = @"HKEY_CURRENT_USER\Software\MIT GmbH\MIT-Projektsoftware\GeneralSettings\";
            if (UserDevices.Contains(DevNo))
            {
                string OneLine = "";
                for (int i = 0; i < Refls.GetLength(0); i++)
                {
                    if (Refls[i]) OneLine += "1";
                    else OneLine += "0";
                }
                int Number = UserDevices.IndexOf(DevNo);
                if (Number != -1)
                {
                    Registry.SetValue(Path, RegVal_UserRefl + Number, OneLine, RegistryValueKind.String);
                }
            }
        }

        /// <summary>
        /// Writes the fifteen texts straight to the registry. The parameters have the same names as
        /// the fields, so the fields stay unchanged, and GetFormSheetContents returns the new texts
        /// only after ReadSettings.
        /// </summary>
        public void SetFormSheetContents(string FS_Contractor_1, string FS_Contractor_2, string FS_Contractor_3
                                            ,string FS_Ordering_1, string FS_Ordering_2, string FS_Ordering_3
                                            ,string FS_Nr, string FS_OZ_1, string FS_OZ_2, string FS_OZ_3
                                            ,string FS_Descr_Build, string FS_OZ_ShortDescr, string FS_Accomplished
                                            ,string FS_For_Contractor, string FS_For_Ordering)
        {
            string Path = @"HKEY_CURRENT_USER\Software\MIT GmbH\MIT-Projektsoftware\GeneralSettings\";
            Registry.SetValue(Path, RegVal_FS_Contractor_1, FS_Contractor_1, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Contractor_2, FS_Contractor_2, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Contractor_3, FS_Contractor_3, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Ordering_1, FS_Ordering_1, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Ordering_2, FS_Ordering_2, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Ordering_3, FS_Ordering_3, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Nr, FS_Nr, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_OZ_1, FS_OZ_1, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_OZ_2, FS_OZ_2, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_OZ_3, FS_OZ_3, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Descr_Build, FS_Descr_Build, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_OZ_ShortDescr, FS_OZ_ShortDescr, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_Accomplished, FS_Accomplished, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_For_Contractor, FS_For_Contractor, RegistryValueKind.String);
            Registry.SetValue(Path, RegVal_FS_For_Ordering, FS_For_Ordering, RegistryValueKind.String);
        }

        /// <summary>
        /// Returns a new list of the fifteen form-sheet texts in the same order as
        /// SetFormSheetContents' parameters; callers read them by position.
        /// </summary>
        public List<string> GetFormSheetContents()
        {
            List<string> myContents = new List<string>();

            myContents.Add(FS_Contractor_1);
            myContents.Add(FS_Contractor_2);
            myContents.Add(FS_Contractor_3);
            myContents.Add(FS_Ordering_1);
            myContents.Add(FS_Ordering_2);
            myContents.Add(FS_Ordering_3);
            myContents.Add(FS_Nr);
            myContents.Add(FS_OZ_1);
            myContents.Add(FS_OZ_2);
            myContents.Add(FS_OZ_3);
            myContents.Add(FS_Descr_Build);
            myContents.Add(FS_OZ_ShortDescr);
            myContents.Add(FS_Accomplished);
            myContents.Add(FS_For_Contractor);
            myContents.Add(FS_For_Ordering);
            return myContents;
        }

        /// <summary>
        /// Returns the internal key list, in the same index order as GetAllUserDevices.
        /// </summary>
        public List<string> GetAuthorizedDevices()
        {
            return UserKeys;
        }
    }
}
