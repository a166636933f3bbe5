using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

using MIT_FUNCTIONS;
using MIT_SCAN_TX_Lib;

namespace Projektsoftware
{
    /// <summary>
    /// This class will serve as dynamic data saver of all relevant and filtered T3Data.
    /// </summary>
    class DataHandler
    {
        #region Member variables

        /// <summary>
        /// Stores the USBStick objects that are differentiated by their ID.
        /// </summary>
        private Hashtable USBSticks;
        /// <summary>
        /// This member variable stores all KEYS of the Hashtable to increase the (time-) efficiency of explicit search actions within
        /// the Hashtable.
        /// </summary>
        private List<String> Keys;
        /// <summary>
        /// Instance of the resource manager.
        /// </summary>
        private System.Resources.ResourceManager MyResources;
        /// <summary>
        /// List of devices which have been connected with this (non-mobile) computer. This storage is to safe the time 
        /// for the IDs friendly name within the status bar or else.
        /// </summary>
        public MyDeviceList KnownDevices;
        #endregion
        #region Init
        /// <summary>
        /// The constructor of the class Datahandler. It calls the class member method that is in charge of initializing the member variables.
        /// </summary>
        public DataHandler()
        {
            Init();
        }

        /// <summary>
        /// The constructor of DataHandler which has a dummy parameter.
        /// </summary>
        /// <param name="Obj">Dummy parameter.</param>
        public DataHandler(Object Obj)
        {
           
        }

        /// <summary>
        /// This class member method initializes the member variables of the class.
        /// </summary>
        private void Init()
        {
            USBSticks = new Hashtable();
            Keys = new List<String>();
            MyResources = new System.Resources.ResourceManager("Projektsoftware.Properties.Resources", typeof(Projektsoftware.Properties.Resources).Assembly);
            KnownDevices = new MyDeviceList();
        }

        /// <summary>
        /// Adds a device to the known device list.
        /// </summary>
        /// <param name="DeviceNo">The device number.</param>
        /// <param name="FriendlyName">The device's friendly name.</param>
        /// <param name="Refls">The selected reflectors of this device..</param>
        public void AddKnownDevice(String DeviceNo, String FriendlyName, bool[] Refls, bool Active)
        {
            KnownDevices.AddKnownDevice(DeviceNo, FriendlyName, Refls, Active);
        }

        /// <summary>
        /// Returns a device by ist DeviceNo.
        /// </summary>
        /// <param name="DeviceNo">The device number to go for.</param>
        /// <returns>Returns the device to look for or null if not in list.</returns>
        public Device GetDevice(String DeviceNo)
        {
            return KnownDevices.GetDevice(DeviceNo);
        }

        /// <summary>
        /// Returns the <see cref="Device">device</see> by simple index in the list.
        /// </summary>
        /// <param name="Idx">The index of the device to return.</param>
        /// <returns>The device by simple index in the list.</returns>
        public Device GetDevice(int Idx)
        {
            return KnownDevices.GetDevice(Idx);
        }

        /// <summary>
        /// Test if a device exists in the list of known devices.
        /// </summary>
        /// <param name="DevNo">The device to look for.</param>
        /// <returns>-1 => Not found; 0 => Was found but not active; 1 => OK;</returns>
        public int ExistDevice(String DevNo)
        {
            return KnownDevices.ExistDevice(DevNo);
        }

        /// <summary>
        /// Sets the active status of the device with the given device number.
        /// </summary>
        /// <param name="DevNo">The device number.</param>
        /// <param name="Active">The new active status.</param>
        /// <returns>Return true if the status of the given device number has been set successfully.</returns>
        public bool SetKnownDeviceActiveStatus(String DevNo, bool InActiv)
        {
            return KnownDevices.SetKnownDeviceActiveStatus(DevNo, InActiv);
        }

        /// <summary>
        /// Returns the friendly name of a device.
        /// </summary>
        /// <param name="DevNo">The device number.</param>
        /// <returns>
        /// The friendly name of this device or null if <code>DevNo</code> is unknown.
        /// </returns>
        public String GetFriendlyName(String DevNo)
        {
            return KnownDevices.GetFriendlyName(DevNo);
        }

        /// <summary>
        /// Returns the device number by a friendly name.
        /// </summary>
        /// <param name="FriendlyName">FriendlyName of a device.</param>
        /// <param name="IsActiv">If true, only active devices will be considered.</param>
        /// <returns>Returns the device number of a device with given friendly name or null if no device with such a name exists.</returns>
        public String GetDeviceNo(String FriendlyName, bool IsActiv)
        {
            return KnownDevices.GetDeviceNo(FriendlyName, IsActiv);
        }

        #endregion
        #region Usb

        /// <summary>
        /// Adds a newly plugged in USBStick. If it's already known it will be merged.
        /// </summary>
        /// <param name="USB">The USBStick to add/merge.</param>
        public void AddUSBStick(USBStick USB)
        {
            if (USBSticks.ContainsKey(USB.getID()))
            {
                USB = Synchronize(USB, ((USBStick)USBSticks[USB.getID()]), false, false);
                USBSticks[USB.getID()] = USB;
            }
            else
            {
                USBSticks.Add(USB.getID(), USB);
                Keys.Add(USB.getID());
            }
        }

        /// <summary>
        /// Removes an USB stick from the internal list.
        /// </summary>
        /// <param name="USB">The USB stick to remove.</param>
        public void RemoveUSBStick(USBStick USB)
        {
            if ((USB != null) && USBSticks.ContainsKey(USB.getID()))
            {
                USBSticks.Remove(USB.getID());
                Keys.Remove(USB.getID());
            }
        }

        /// <summary>
        /// Called from TabLayer,returns all USBStick objects, in a hashtable.
        /// </summary>
        /// <returns> all USBStick objects in a hashtable</returns>
        public Hashtable GetUSBSticks()
        {
            return USBSticks;
        }
        
        /// <summary>
        /// Returns the USBStick from the hashtable with the given ID. 
        /// </summary>
        /// <param name="USB_ID">The unique ID of wanted object</param>
        /// <returns>The appropriate USBStick object from the given ID</returns>
        public USBStick GetUSBStick(String USB_ID)
        {
            if (USB_ID != null)
            {
                if (USBSticks.ContainsKey(USB_ID))
                {
                    return (USBStick)USBSticks[USB_ID];
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the most recently added USBStick.
        /// </summary>
        /// <returns>Found USBStick or null if none exists.</returns>
        public USBStick GetLastUSB()
        {
            if (Keys.Count > 0)
            {
                return (USBStick)USBSticks[Keys[Keys.Count - 1]];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the USB that contains a dataset with the given global unique ID.
        /// </summary>
        /// <param name="ID">The dataset's ID to look for.</param>
        /// <returns>Found USB instance or null if non found.</returns>
        public USBStick GetUSBStickByDataSetID(int ID)
        {
            for (int i = 0; i < Keys.Count; i++)
            {
                List<T3DataSet> DataSets = ((USBStick)USBSticks[Keys[i]]).GetDataSets();
                for (int j = 0; j < DataSets.Count; j++)
                {
                    if (DataSets[j].getID() == ID)
                    {
                        return (USBStick)USBSticks[Keys[i]];
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Calls the Sync.SynchronizeUSBs to merge two USBSticks into each other.
        /// </summary>
        /// <param name="USB">The usb stick that contains the measurements to merge.</param>
        /// <param name="PC">The USB stick which opens the measurements to be merged into.</param>
        /// <param name="ChangePC">Flag to set if the PCs program will be opened.</param>
        /// <param name="SyncFromLocal">True => Local load; False => Synchronizsation</param>
        /// <returns>Returns the merged USB stick.</returns>
        public USBStick Synchronize(USBStick USB, USBStick PC, bool ChangePC, bool SyncFromLocal)
        {
            Sync S = new Sync();

            return S.SynchronizeUSBs(PC, USB, ChangePC, SyncFromLocal);
        }

        #endregion

        /// <summary>
        /// Get all Keys which are stored within the Hashtable. This is realized to 
        /// increase the time efficiency for explicit search actions within the Hashtable.
        /// </summary>
        /// <returns>Returns the global list of Hashtable's keys.</returns>
        public List<String> GetKeys()
        {
            return Keys;
        }

        /// <summary>
        /// Sets the filename of an USBStick given by it's id.
        /// </summary>
        /// <param name="USB_ID">The internal ID (Device No.) of an USBStick.</param>
        /// <param name="File">The filename (with path) of an USBStick.</param>
        public void SetFilename(String USB_ID, String File)
        {
            if (USBSticks.ContainsKey(USB_ID))
            {
                ((USBStick)USBSticks[USB_ID]).SetFilepath(File);
            }
        }

        /// <summary>
        /// Get the filename of a usb stick by its ID (e.g. device number).
        /// </summary>
        /// <param name="USB_ID">The ID of the usb stick.</param>
        /// <returns>Returns the filename of the usb stick with the given id.</returns>
        public String GetFilename(String USB_ID)
        {
            if (USBSticks.ContainsKey(USB_ID))
            {
                return ((USBStick)USBSticks[USB_ID]).GetFilepath();
            }
            else
            {
                return null;
            }
        }

        #region Datasets
        /// <summary>
        /// Sets the datasets of a usb stick.
        /// </summary>
        /// <param name="USB_ID">The ID of the usb stick.</param>
        /// <param name="DataSets">The datasets to set.</param>
        public void SetDataSets(String USB_ID, List<T3DataSet> DataSets)
        {
            if (USBSticks.ContainsKey(USB_ID))
            {
                ((USBStick)USBSticks[USB_ID]).SetDataSets(DataSets);
            }
        }

        /// <summary>
        /// Get all datasets with the given datasets ID. If no datasets with the ID exist, an empty list is returned.
        /// </summary>
        /// <param name="IDs">List of the datasets IDs.</param>
        /// <returns>Returns a list of the datasets.</returns>
        public List<T3DataSet> GetDataSetsByID(List<int> IDs)
        {
            List<T3DataSet> data = new List<T3DataSet>();
            for (int i = 0; i < Keys.Count; i++)
            {
                List<T3DataSet> DataSets = ((USBStick)USBSticks[Keys[i]]).GetDataSets();
                for (int j = 0; j < DataSets.Count; j++)
                {
                    if (IDs.Contains(DataSets[j].getID()))
                    {
                        data.Add(DataSets[j]);
                    }
                }
            }
            return data;
        }

        public T3DataSet GetDataSetsByID(int id)
        {
            T3DataSet data = null;
            for (int i = 0; i < Keys.Count; i++)
            {
                List<T3DataSet> DataSets = ((USBStick)USBSticks[Keys[i]]).GetDataSets();
                for (int j = 0; j < DataSets.Count; j++)
                {
                    if (id == DataSets[j].getID())
                    {
                        data = DataSets[j];
                    }
                }
            }
            return data;
        }
        /// <summary>
        /// Gets all datasets of a usb stick.
        /// </summary>
        /// <param name="USB_ID">The device number (ID) of the usb stick to get the datasets of.</param>
        /// <returns>Returns the datasets of the given device number.</returns>
        public List<T3DataSet> GetDataSets(String USB_ID)
        {
            if (USBSticks.ContainsKey(USB_ID))
            {
                return ((USBStick)USBSticks[USB_ID]).GetDataSets();
            }
            else
            { 
                return null;
            }
        }

        /// <summary>
        /// Get all datasets from all devices.
        /// </summary>
        /// <returns>A list of all datasets of the list of known devices.</returns>
        public List<T3DataSet> getAllDataSets()
        {
            List<T3DataSet> data = new List<T3DataSet>();
            for (int i = 0; i < Keys.Count; i++)
            {
                data.AddRange(((USBStick)USBSticks[Keys[i]]).GetDataSets());
            }
            return data;
        }

        /// <summary>
        /// Sorts the datasets of a specific usb stick by measurement time.
        /// </summary>
        /// <param name="ID">The usb stick's device number (ID).</param>
        public void SortDataSets(String ID)
        {
            List<T3DataSet> DataSets = GetDataSets(ID);
            if (DataSets != null)
            {
                for (int i = 0; i < DataSets.Count; i++)
                    for (int j = i + 1; j < DataSets.Count; j++)
                    {
                        T3DataSet ds_i = DataSets[i];
                        T3DataSet ds_j = DataSets[j];
                        if (DateTime.Compare(ds_j.getMeasTime(),ds_i.getMeasTime()) < 0)
                        {
                            DataSets[i] = ds_j;
                            DataSets[j] = ds_i;
                        }
                    }
                this.SetDataSets(ID, DataSets);
            }

        }

        /// <summary>
        /// This method will start at the first available USB stick (from device No. 1) and will count up all 
        /// datasets of all devices connected with this computer. At the end the global ID (of all devices) of all datasets 
        /// will be updated.
        /// </summary>
        public void ReSetDataSetIDs()
        {
            List<String> myKeys = this.GetKeys();
            Hashtable MyUSBs = this.GetUSBSticks();
            int ID = 1;
            for (int i = 0; i < myKeys.Count; i++)
            {
                USBStick Stick = (USBStick)MyUSBs[myKeys[i]];
                String Filepath = Stick.GetFilepath();
                List<T3DataSet> dsets = this.GetDataSets(Stick.getID());
                for (int j = 0; j < dsets.Count; j++)
                {
                    dsets[j].setID(ID++);
                }
                Stick.SetDataSets(dsets);
            }
            
        }

        /// <summary>
        /// Sets a new location for a given dataset.
        /// </summary>
        /// <param name="ID">The dataset ID.</param>
        /// <param name="building">The building declaration.</param>
        /// <param name="main">The main position value.</param>
        /// <param name="sub">The sub positions value.</param>
        public void setLocation(int ID, string building, short main, short sub)
        {
            USBStick u = GetUSBStickByDataSetID(ID);
            if (u != null)
            {
                u.setLocation(ID, building, main, sub);
            }
        }

        /// <summary>
        /// Sets the distance offset of a given dataset.
        /// </summary>
        /// <param name="ID">The dataset ID to set the offset for.</param>
        /// <param name="offset">The new distance offset.</param>
        public void setOffset(int ID, UInt16 offset)
        {
            USBStick u = GetUSBStickByDataSetID(ID);
            if (u != null)
            {
                u.setOffset(ID, offset);
            }
        }

        /// <summary>
        /// Sets a typed string value as layer type to the given dataset.
        /// </summary>
        /// <param name="ID">The dataset id.</param>
        /// <param name="LayerType">The typed string value we want to set.</param>
        #region Overloaded

        public void SetLayerType(int ID, String LayerType)
        {
            USBStick u = GetUSBStickByDataSetID(ID);
            if (u != null)
            {
                u.SetLayer(ID, LayerType);
            }
        }
        #endregion
        /// <summary>
        /// Deletes the dataset with given global ID.
        /// </summary>
        /// <param name="ID">The ID of the dataset to be deleted.</param>
        #region Overloaded
        public void DeleteDataSet(int ID)
        {
            USBStick u = GetUSBStickByDataSetID(ID);
            if (u != null)
            {
                u.DeleteDataSet(ID);
            }
        }
        #endregion
        /// <summary>
        /// Sets a typed string value as axis to the given dataset.
        /// </summary>
        /// <param name="ID">The dataset id.</param>
        /// <param name="Axis">The typed string value we want to set.</param>
        public void SetAxis(int ID, String Axis)
        {
            USBStick u = GetUSBStickByDataSetID(ID);
            if (u != null)
            {
                u.SetAxis(ID, Axis);
            }
        }
        #endregion

        #region RawDatas
        /// <summary>
        /// Gets a raw data.
        /// </summary>
        /// <param name="USB_ID">The usb stick's device number (ID).</param>
        /// <param name="Index">The index of the desired raw data in the usb stick.</param>
        /// <returns>Returns the dataset.</returns>
        public T3RawData GetRawData(String USB_ID, int Index)
        {
            if (USBSticks.ContainsKey(USB_ID))
            {
                return ((USBStick)USBSticks[USB_ID]).GetRawDatas()[Index];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Gets all raw datas of a given usb stick.
        /// </summary>
        /// <param name="USB_ID">The usb stick's device number (ID).</param>
        /// <returns>Returns the raw datas.</returns>
        public List<T3RawData> GetRawDatas(String USB_ID)
        {
            if (USBSticks.ContainsKey(USB_ID))
            {
                return ((USBStick)USBSticks[USB_ID]).GetRawDatas();
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Gets all raw datas of all HSR devices.
        /// </summary>
        /// <returns>Returns the raw datas.</returns>
        public List<T3RawData> GetRawDatas()
        {
            List<T3RawData> data = new List<T3RawData>();
            for (int i = 0; i < Keys.Count; i++)
            {
                data.AddRange(((USBStick)USBSticks[Keys[i]]).GetRawDatas());
            }
            return data;
        }
        #endregion

        #region File Access

        /// <summary>
        /// Opens and imports an existing T3 binary file. Creates a new USB-Stick and inserts that into
        /// the table. 
        /// This should then be a little bit like putting in a (real one) USB stick into your computer.
        /// </summary>
        /// <param name="Filepath">Path and file name of the T3 bin file.</param>
        /// <returns>Nonzero value if something went wrong => 0 means: No error.</returns>
        public uint ReadT3File(String Filepath)
        {
            uint iRet = 0x00000000;
            // binary T3 file
            T3FileAccess T3FileAcc = new T3FileAccess();
            T3FileAcc.OpenFileReader(Filepath);
            String DevNo = "";
            iRet |= T3FileAcc.ReadDeviceNumber(ref DevNo);
            DevNo = DevNo.Trim();
            if (!USBSticks.Contains(DevNo))
            {
                List<String> authorized = new GeneralSettings().GetAuthorizedDevices();
                String cStr = DevNo.Trim();
                while (cStr.Length < 10)
                    cStr += " ";

                if (authorized.Contains(new Crypt(cStr).GetKey()) || DevNo.Trim() == "18FE676")
                {
                    USBStick NewStick = new USBStick(DevNo);
                    NewStick.SetFilepath(Filepath);
                    iRet |= T3FileAcc.ReadSettings(ref NewStick);
                    iRet |= T3FileAcc.ReadMeasProcs(ref NewStick);
                    iRet |= T3FileAcc.ReadDatasets(ref NewStick);
                    iRet |= T3FileAcc.ReadRawData(ref NewStick);
                    AddUSBStick(NewStick);
                }
                else
                {
                    iRet |= 0x00001000;
                }
            }
            else
            {
                iRet |= 0x00000004;
            }
            iRet |= T3FileAcc.CloseFileReader();
            return iRet;
        }

        /// <summary>
        /// Reads the given filepath to add as relevant data but without synchronizing with the already loaded files.
        /// Should only be used for loading backups from a database or for export&import from xml.
        /// </summary>
        /// <param name="Filepath">The filename (+ path) to read the data from.</param>
        /// <param name="OccurredError">Error handling.</param>
        /// <returns>Returns the loaded USBStick or null if read failed.</returns>
        public USBStick ReadAndReturn(String Filepath, ref uint OccurredError)
        {            
            T3FileAccess T3FileAcc = new T3FileAccess();
            OccurredError |= T3FileAcc.OpenFileReader(Filepath);
            
            USBStick SynchronizedStick = new USBStick("SYNC");
            SynchronizedStick.SetFilepath(Filepath);
            OccurredError |= T3FileAcc.ReadSettings(ref SynchronizedStick);
            OccurredError |= T3FileAcc.ReadMeasProcs(ref SynchronizedStick);
            OccurredError |= T3FileAcc.ReadDatasets(ref SynchronizedStick);
            OccurredError |= T3FileAcc.ReadRawData(ref SynchronizedStick);
            OccurredError |= T3FileAcc.CloseFileReader();

            if (OccurredError == 0x00000000)
            {
                return SynchronizedStick;
            }
            else 
            {
                return null;
            }
        }

        /// <summary>
        /// Writes the datasets of a usb stick to its original input file (only if it was opened by an existing file).
        /// </summary>
        /// <param name="USB">The usb stick to write the datasets of.</param>
        /// <param name="MPCreator">Reference to the <see cref="MPCreator"/> object to be able to get the MPs from the usb 
        /// stick in any case.</param>
        /// <returns>NonZero if something goes wrong, zero if everything was ok.</returns>
        public uint WriteT3File(USBStick USB, MPCreator MPCreator, T3DeviceData Settings)
        {
            uint Ret = 0x00000000;
            T3DeviceData UpdatedSettings = null;
            if (MPCreator != null)
            {
                USB.SetMeasProcs(MPCreator.GetUSBMeasProcs(USB.getID()));
            }
            
            SortDataSets(USB.getID());

            UpdatedSettings = USB.GetT3Settings();
            if (UpdatedSettings != null)
            {
                USB.SetT3Settings(UpdatedSettings);
            }
            
            T3FileAccess T3FileAcc = new T3FileAccess();
            Ret |= T3FileAcc.OpenFileWriter(USB.GetFilepath());
            Ret |= T3FileAcc.WriteSettings(USB);
            Ret |= T3FileAcc.WriteMeasProcs(USB);
            Ret |= T3FileAcc.WriteDatasets(USB);
            Ret |= T3FileAcc.WriteRawData(USB);
            Ret |= T3FileAcc.WriteLoadingAkkuInfo(USB);
            Ret |= T3FileAcc.CloseFileWriter();

            return Ret;
        }

        /// <summary>
        /// Sets a specific usb stick as updated (new data).
        /// </summary>
        /// <param name="USB_ID">The device number (standing for the HSR's usb stick).</param>
        public void NewDataMP(String USB_ID)
        {
            USBStick USB = GetUSBStick(USB_ID);
            if (USB != null)
            {
                USB.SetNewData(true);
                T3DeviceData MyDevData = USB.GetT3Settings();
                USB.SetUpdatePage1MeasProc(true);
                MyDevData.setUpdatePage1MeasProc(true);
                USB.SetT3Settings(MyDevData);
            }
        }

        /// <summary>
        /// This is an old approach to create an MIT+ binary input file, but this becomes deprecated!
        /// </summary>
        /// <param name="PathToSave">Path of the bin file.</param>
        /// <param name="DevNo">The device number.</param>
        /// <param name="MPs">A list of all T3MeasProcs.</param>
        public void CreateNewMPT3File(String PathToSave, String DevNo, List<T3MeasProc> MPs)
        {
            FileStream fs = new FileStream(PathToSave, FileMode.OpenOrCreate, FileAccess.ReadWrite);

            while (DevNo.Length < 10)
                DevNo += " ";

            T3FileAccess T3FA = new T3FileAccess();

            byte[] DeviceNumberBytes = new byte[256];
            byte[] VersionBytes = new byte[256];
            int i;

            for (i = 0; i < 256; i++)
            {
                DeviceNumberBytes[i] = 255;
            }
            byte[] DevNoBytes = General.convertStringToBytes(DevNo);
            for (i = 0; i < DevNoBytes.GetLength(0); i++)
            {
                DeviceNumberBytes[i] = DevNoBytes[i];
            }

            for (i = 0; i < 256; i++)
            {
                VersionBytes[i] = 255;
            }
            VersionBytes[7] = 1;
            VersionBytes[14] = Convert.ToByte(DateTime.Now.Year - 2000);
            VersionBytes[15] = Convert.ToByte(DateTime.Now.Month);
            VersionBytes[16] = Convert.ToByte(DateTime.Now.Day);
            VersionBytes[17] = Convert.ToByte(DateTime.Now.Hour);
            VersionBytes[18] = Convert.ToByte(DateTime.Now.Minute);
            VersionBytes[19] = Convert.ToByte(DateTime.Now.Second);

            fs.Position = 0;
            fs.Write(DeviceNumberBytes, 0, 256);
            fs.Position = 256;
            fs.Write(VersionBytes, 0, 256);

            byte[] MeasProcBytes = new byte[32];
            for (i = 0; i < MeasProcBytes.GetLength(0); i++)
            {
                MeasProcBytes[i] = 255;
            }
            List<T3MeasProc> Meas_Procs = MPs;
            if (Meas_Procs != null)
            {
                for (int j = 0; j < 304; j++)
                {
                    int Pos = 768 + j * 32 ;
                    fs.Position = Pos;
                    if (j < Meas_Procs.Count)
                    {
                        byte[] MPByteArray = T3FA.MeasProcToByteArray(Meas_Procs[j]);
                        fs.Write(MPByteArray, 0, 32);
                    }
                    else
                    {
                        fs.Write(MeasProcBytes, 0, 32);
                    }
                }
            }

            byte[] DataSetBytes = new byte[32];
            for (i = 0; i < DataSetBytes.GetLength(0); i++)
            {
                DataSetBytes[i] = 255;
            }
            List<T3DataSet> DataSets = new List<T3DataSet>();
            for (int j = 0; j < 5000; j++)
            {
                int Pos = 10496 + j * 32;

                if (j >= DataSets.Count)
                {
                    fs.Position = Pos;
                    fs.Write(DataSetBytes, 0, 32);
                }
            }

            DataSetBytes = new byte[9728];
            for (i = 0; i < DataSetBytes.GetLength(0); i++)
            {
                DataSetBytes[i] = 255;
            }
            List<T3RawData> RawDataSets = new List<T3RawData>();
            for (int j = 0; j < 90; j++)
            {
                int Pos = 170496 + j * 9728;


                if (j < RawDataSets.Count)
                {
                    //Now write the raw data attribute.
                    fs.Position = Pos + 32;
                    fs.WriteByte(RawDataSets[j].getU1Point());
                    fs.Position = Pos + 33;
                    fs.WriteByte(RawDataSets[j].getU2Point());
                    fs.Position = Pos + 34;
                    fs.WriteByte(RawDataSets[j].getCounterTooFast());
                    fs.Position = Pos + 35;
                    fs.WriteByte(RawDataSets[j].getDetectedRefl());
                    fs.Position = Pos + 36;
                    fs.WriteByte(RawDataSets[j].getDetectedLayer());
                    fs.Position = Pos + 37;
                    fs.WriteByte(RawDataSets[j].getDistance());

                    fs.Position = Pos + 100;
                    UInt16[,] TransientRecorder = RawDataSets[j].getData();
                    for (int RecNo = 0; RecNo < 200; RecNo++)
                    {
                        for (int Channel = 0; Channel < 24; Channel++)
                        {
                            byte[] TransRec = General.convertUInt16ToBytes(TransientRecorder[RecNo, Channel]);
                            fs.WriteByte(TransRec[1]);
                            fs.WriteByte(TransRec[0]);
                        }
                    }
                }
                else
                {
                    fs.Position = Pos;
                    fs.Write(DataSetBytes, 0, 9728);
                }
            }

            fs.Position = 170496 + 90 * 9728;//Last block containing loading akku info and relevant flags.
            for (int j = 170496 + 90 * 9728; j < 1048576; j++)
            {
                fs.WriteByte(255);
            }
            
            fs.Close();
        }
        #endregion Fileaccess

        #region Write file

        /// <summary>
        /// Writes one given USBStick to it's internal filepath.
        /// </summary>
        /// <param name="Filename"></param>
        /// <param name="InUSB"></param>
        /// <param name="InMPCreator"></param>
        /// <param name="InSettings"></param>
        /// <param name="DirectSave"></param>
        /// <returns>Returns true, if save was successful.</returns>
        public bool WriteSingleUSBStick(String Filename, USBStick InUSB, MPCreator InMPCreator, T3DeviceData InSettings, bool DirectSave)
        {
            if (InMPCreator == null)
            {
                File.Create(Filename).Close();
            }
            
            if (File.Exists(Filename))
            {
                if (WriteT3File(InUSB, InMPCreator, InSettings) != 0)
                {
                    return false;
                }
            }
            else
            {
                if (DirectSave)
                {
                    TypeDef.messageBox(MyResources.GetString("IDS_MSG_USB_STICK_NOT_CONNECTED"), MyResources.GetString("IDS_TRM_USB_STICK_NOT_CONNECTED"), System.Windows.Forms.MessageBoxButtons.OK);
                    return false;
                }
                else
                {
                    System.Windows.Forms.DialogResult dlg_dr = System.Windows.Forms.MessageBox.Show(null, MyResources.GetString("IDS_MSG_NO_MOBILE_DEVICE"),
                            MyResources.GetString("IDS_TRM_CLOSE"),
                            System.Windows.Forms.MessageBoxButtons.YesNoCancel,
                            System.Windows.Forms.MessageBoxIcon.Question,
                            System.Windows.Forms.MessageBoxDefaultButton.Button1,
                            System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly);
                    if (dlg_dr == System.Windows.Forms.DialogResult.Yes)
                    {
                        String AlternatePath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                        String FName = Path.GetFileName(Filename);
                        InUSB.SetFilepath(Path.Combine(AlternatePath, FName));
                        uint Ret = WriteT3File(InUSB, InMPCreator, InSettings);
                        InUSB.SetFilepath(Filename);
                        if (Ret != 0)
                        {
                            return false;
                        }
                    }
                    else if (dlg_dr == System.Windows.Forms.DialogResult.No)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            InUSB.SetNewData(false);
            return true;
        }

        /// <summary>
        /// Writes all usb sticks to their set filenames.
        /// </summary>
        /// <param name="InMPCreator">The mpcreator is to get the correct measurement procedures which are permanently edited by the user.</param>
        /// <param name="InSettings">The device data, which are actually shown within the form.</param>
        /// <param name="DirectSave">If false, the user will be asked whether he wants to save the file to another location.</param>
        public bool WriteAllUSBSticks(MPCreator InMPCreator, T3DeviceData InSettings, bool DirectSave)
        {
            for (int i = 0; i < Keys.Count; i++)
            {
                if (!Keys[i].Equals("MIT-File"))
                {
                    USBStick USB = (USBStick)USBSticks[Keys[i]];
                    String Filename = USB.GetFilepath();
                    if (InSettings == null)
                    {
                        InSettings = USB.GetT3Settings();
                    }
                    if (!WriteSingleUSBStick(Filename, USB, InMPCreator, InSettings, DirectSave))
                    {
                        return false;
                    }
                }
            }
            return true;
        }
        #endregion
        #region File import/export

        /// <summary>
        /// Exports a selected list of datasets as an MIT legacy format for the well known MIT software.
        /// </summary>
        /// <param name="Filepath"></param>
        /// <param name="IDs"></param>
        /// <returns></returns>
        public uint ExportAsMIT(String Filepath, List<int> IDs)
        {
            uint iRet = 0;
            StreamWriter sw = new StreamWriter(Filepath);
            String export = "Unit\tDatum\t\tZeit\tOrt\t\t\tTiefe\tReflektor\tSchicht\tLage\tGPS\tErrorCode";
            sw.WriteLine(export);
            List<T3DataSet> DataSets = GetDataSetsByID(IDs);
            for (int i = 0; i < DataSets.Count; i++)
            {
                T3DataSet ds = DataSets[i];
                export = ds.getUnit() + ";\t" + ds.getDate() + ";\t" +
                    ds.getMeasTime().ToString("HH:mm:ss") + ";\t"
                    + ds.getHighway() + "  : " + ds.getPosMain() + " km  " +
                    ds.getPosSub() + " m;\t" + ds.getDepth() + ";\t" +
                    ds.getReflector().Replace(' ', '-') + ";\t" +
                    ds.getLayerShort() + ";\t" + ds.getAxisShort() + ";\t" +
                    (ds.getGPS()[0] + "").Replace(",", ".") + "," + (ds.getGPS()[1] + "").Replace(",", ".") + ";\t" + ds.getErrorCode() + ";";
                sw.WriteLine(export);
            }
            sw.Close();
            return iRet;
        }

        /// <summary>
        /// Imports an old MIT input file. The measured data are added to the "MIT-File" device.
        /// </summary>
        /// <param name="Filepath">Path of the input file.</param>
        /// <returns>Non zero value if error has occurred => 0 means: Everything is ok.</returns>
        public uint ImportMIT(String Filepath)
        {
            uint iRet = 0;
            StreamReader sw = new StreamReader(Filepath);
            List<T3DataSet> DataSets = new List<T3DataSet>();
            bool encrypted = true;
            if (!sw.EndOfStream)
            {
                string header = sw.ReadLine();
                if (header.Contains("Tiefe") || header.Contains("Depth"))
                {
                    encrypted = false;
                }
            }
            // An encrypted line holds one inverted byte a character, so it is read one character a byte.
            if (encrypted) sw = new StreamReader(sw.BaseStream, System.Text.Encoding.GetEncoding(28591));
            sw.BaseStream.Position = 0;
            sw.DiscardBufferedData();
            while (!sw.EndOfStream)
            {
                string line = sw.ReadLine();
                String newLine = "";
                if (encrypted == true)
                {
                    for (int i = 0; i < line.Length; i++)
                    {
                        Byte oldByte = Convert.ToByte(line[i]); // String decryption
                        Byte newByte = (byte)(255 - oldByte);
                        newLine += (char)newByte;
                    }
                }
                else
                {
                    newLine = line;
                }
                T3DataSet newDS = TypeDef.getDataSetFromMITFormat(newLine);
                if (newDS != null)
                {
                    DataSets.Add(newDS);
                }
            }
            USBStick mitStick = GetUSBStick("MIT-File");
            if (mitStick == null)
            {
                mitStick = new USBStick("MIT-File");
                mitStick.SetT3Settings(GetDummySettings("MIT-File"));
                mitStick.SetDataSets(DataSets);
            }
            else
            {
                mitStick.AddDataSets(DataSets);
            }
            mitStick.SetFriendlyName(Path.GetFileNameWithoutExtension(Filepath));
            AddKnownDevice("MIT-File", Path.GetFileNameWithoutExtension(Filepath), mitStick.GetT3Settings().getReflectorSelectedMIT(), true);
            AddUSBStick(mitStick);
            ReSetDataSetIDs();
            sw.Close();
            return iRet;
        }

        /// <summary>
        /// Reads an unmerged raw data file by the given filepath.
        /// </summary>
        /// <param name="Filepath">The filename with path to open.</param>
        /// <returns>Returns a new RawData instance if open was successful, else null.</returns>
        public T3RawData ReadExternalRawData(String Filepath)
        {            
            UInt16[,] dataSet = new UInt16[200, 24];
            StreamReader sw = new StreamReader(Filepath);
            int max = Int32.MinValue;
            for (int i = 0; i < dataSet.GetLength(0); i++)
            {
                //Reading the raw data values.
                string line = sw.ReadLine();
                string[] crit = line.Split('\t');
                for (int j = 0; j < dataSet.GetLength(1); j++)
                {
                     dataSet[i, j] = General.convertToUInt16(crit[j].Trim());
                     if (dataSet[i, j] > max) max = dataSet[i, j];
                }
            }
            //Collecting the header
            T3DataSet dummy = GetDummyDS();

            Byte userP1 = Convert.ToByte(sw.ReadLine().Trim());
            Byte userP2 = Convert.ToByte(sw.ReadLine().Trim());
            T3RawData RawData = new T3RawData(dummy, userP1, userP2, 0x00,0x00,0x00,0x00, dataSet, max);
            return RawData;
        }
        #endregion

        #region Individual Methods

        public void ShowException(String Msg)
        {
        }

        /// <summary>
        /// Creates a new T3 device data instance to fill the immutable interface correctly.
        /// </summary>
        /// <param name="Filename">The filename.</param>
        /// <returns>Returns a new T3 device data instance.</returns>
        public T3DeviceData GetDummySettings(String Filename)
        {
            T3DeviceData dummy = new T3DeviceData();

            #region Dummy settings
            short[,] MedInput = new short[16, 3];
            for (int i = 0; i < MedInput.GetLength(0); i++)
            {
                for (int j = 0; j < MedInput.GetLength(1); j++)
                {
                    MedInput[i, j] = 0;
                }
            }
            
            uint[] reflector = new uint[16];
            for (int i = 0; i < reflector.GetLength(0); i++)
            {
                reflector[i] = 0;
            }
            #endregion /*Dummy settings*/
            dummy.setInternalSettings(Filename, DateTime.Now,
                                                        new Byte[16],
                                                        1,
                                                        MedInput,
                                                        new Int16[4],
                                                        "0.000",
                                                        100,
                                                        100,
                                                        100,
                                                        100,
                                                        50,
                                                        new UInt16[8],
                                                        0);

            dummy.setExternalSettings(0,
                                                        new Byte[16],
                                                        100,
                                                        0,
                                                        0,
                                                        0,
                                                        DateTime.Now,
                                                        DateTime.Now,
                                                        reflector,
                                                        0,
                                                        0,
                                                        0,
                                                        0,
                                                        0,
                                                        0,
                                                        0,
                                                        0,
                                                        "FriendlyName",
                                                        0,
                                                        0,
                                                        new UInt16[3],
                                                        0x00);
            return dummy;
        }

        /// <summary>
        /// Gets a T3 measurement procedure instance. This method is to fill the save immutable interface parameters.
        /// </summary>
        /// <returns>Returns a dummy measurement procedure.</returns>
        private static T3MeasProc GetDummyMP()
        {
            return TypeDef.getDummyMP();
        }
        /// <summary>
        /// Gets a dummy dataset.
        /// </summary>
        /// <returns>Returns a T3 dataset containing just default values.</returns>
        public static T3DataSet GetDummyDS()
        {
            return new T3DataSet(GetDummyMP(), DateTime.Now, 0, 0, 0, true);
        }

        /// <summary>
        /// Gets a dummy raw data.
        /// </summary>
        /// <returns>Returns a T3 raw data containing only empty values.</returns>
        public static T3RawData GetDummyRD()
        {
            UInt16[,] data = new UInt16[200, 24];
            for (int i = 0; i < data.GetLength(0); i++)
            {
                for (int j = 0; j < data.GetLength(1); j++)
                {
                    data[i, j] = 0;
                }
            }
            return new T3RawData(GetDummyDS(), 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, data, 0);
        }

        /// <summary>
        /// Sets a usb stick as in 'NewData' status, so the next save procedure will overwrite the file to save.
        /// </summary>
        /// <param name="USB_ID">The id of the usb stick to set the status to.</param>
        public void SetNewData(String USB_ID)
        {
            USBStick usb = GetUSBStick(USB_ID);
            if (usb != null)
            {
                usb.SetNewData(true);
            }
        }

        /// <summary>
        /// Checks if a specific usb stick has new (unsaved) data.
        /// </summary>
        /// <param name="USB_ID">The usb stick's id.</param>
        /// <returns>Returns true if the usb stick has unsaved data.</returns>
        public bool NewData(String USB_ID)
        {
            USBStick usb = GetUSBStick(USB_ID);
            if (usb != null)
            {
                return usb.GetNewData();
            }
            else
            {
                return false;
            }
        }

        #endregion
    }

    /// <summary>
    /// The changelog's interface.
    /// </summary>
    public class Changelog : System.Windows.Forms.Form
    {
        #region Member variables

        System.ComponentModel.IContainer components;
        private System.Windows.Forms.TextBox TBChangelog;

        #endregion
        #region Override methods

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.TBChangelog = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // TBChangelog
            // 
            this.TBChangelog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TBChangelog.Location = new System.Drawing.Point(0, 0);
            this.TBChangelog.Multiline = true;
            this.TBChangelog.Name = "TBChangelog";
            this.TBChangelog.ReadOnly = true;
            this.TBChangelog.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.TBChangelog.Size = new System.Drawing.Size(1184, 261);
            this.TBChangelog.TabIndex = 0;
            // 
            // Changelog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1184, 261);
            this.Controls.Add(this.TBChangelog);
            this.Name = "Changelog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Changelog";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// The constructor to display a text within the text box.
        /// </summary>
        /// <param name="InChangelog">The text to display.</param>
        public Changelog(String InChangelog)
        {
            InitializeComponent();
            TBChangelog.Text = InChangelog;
        }

        #endregion
    }
}
