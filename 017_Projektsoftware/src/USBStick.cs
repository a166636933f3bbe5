/*
 * Represents one USB stick on the PC side by wrapping a single T3Data object together with the
 * stick's ID and file path. Nearly every public method forwards to T3Data, so the device settings,
 * datasets, measurement procedures, raw data, reflector selections and byte conversions all live
 * there. Setters that change stick content also raise the NewData flag, which callers read with
 * GetNewData and clear with SetNewData. The methods that edit a dataset look it up by ID in the
 * list that GetDataSets returns.
 */
using CtlTable;
using MIT_SCAN_TX_Lib;
using System;
using System.Collections.Generic;
using System.Windows.Forms;


namespace Projektsoftware
{
    // Klasse zur Verwaltung der T3 USB Sticks auf PC-Seite
    class USBStick
    {
        // Atribute
        private string ID;
        private string Filepath;
        /// <summary>
        /// All stick content lives here, so the wrapper keeps no copy of its own beyond the ID and
        /// file path.
        /// </summary>
        private T3Data T3Content;
        // Für das Erkennen neuer Daten
        private Boolean NewData;

        // --- Konstruktoren: ---
        public USBStick(string ID)
        {
            this.ID=ID; 
            // Init runs after the ID is stored, so a new stick starts with an empty path, a fresh
            // T3Data and no pending changes.
            Init();
        }

        // --- Methoden: ---

        // Initialization of the USB stick data
        private void Init()
        {
            Filepath="";
            T3Content=new T3Data();

            // NewData acts as a change flag. Content setters set it to true, and it goes back to
            // false only through Init or SetNewData(false).
            NewData=false;
        }

        // Setter für ID
        public void SetID(string ID){}

        // Getter für ID
        public string getID()
        {
            return this.ID;
        }
        
        // Setter für Filepath
        public void SetFilepath(string Filepath)
        {
            this.Filepath = Filepath;
        }
        
        // Getter für Filepath
        public string GetFilepath()
        {
            return this.Filepath;
        }

        // Setter für Settings
        public void SetT3Settings(T3DeviceData Settings)
        {
            T3Content.setT3Settings(Settings);
            // Any replacement of the settings counts as new data, even if the values are
            // unchanged.
            NewData = true;
        }

        // Getter für Settings
        public T3DeviceData GetT3Settings()
        {
            return T3Content.getT3Settings();
        }

        // Setter für LastPCSync
        public void SetLastPCSync(DateTime SyncDate)
        {
            T3Content.setLastPCSync(SyncDate);
        }

        // Get the lastPCSync from the last dataset
        public void SetLastPCSyncByDataset()
        {
            // The fixed start value is the floor of the result. If the dataset list is empty, or
            // no measurement time is later than this value, the floor itself is stored as the last
            // PC sync.
            DateTime tempMeasTime = new DateTime(2001, 1, 1, 0, 0, 0);
            List<T3DataSet> DataSets = this.GetDataSets();
            for (int i = 0; i < DataSets.Count; i++)
            {
                // A strict greater-than comparison keeps the latest time. For example, with
                // measurement times at 10:00, 12:00 and 11:00, the value moves to 10:00 and then
                // 12:00, and stays at 12:00.
                if (DataSets[i].getMeasTime().CompareTo(tempMeasTime)>0)
                {
                    tempMeasTime = DataSets[i].getMeasTime();
                }
            }
            // Writing the sync date does not change NewData, unlike the dataset setters.
            this.SetLastPCSync(tempMeasTime);
        }

        // Setter fuer DataSets
        public void SetDataSets(List<T3DataSet> Data)
        {
            T3Content.setDataSets(Data);
            NewData = true;
        }

        /// <summary>
        /// Unlike SetDataSets, this passes the new datasets to T3Data's addDataSets instead of
        /// setDataSets.
        /// </summary>
        public void AddDataSets(List<T3DataSet> Data)
        {
            T3Content.addDataSets(Data);
            NewData = true;
        }

        public List<T3DataSet> GetDataSets()
        {
            return T3Content.getDataSets();
        }
        // Setter fuer Measurement Procedures
        public void SetMeasProcs(List<T3MeasProc> Data)
        {
            T3Content.setMeasProcs(Data);
            NewData = true;
        }

        public List<T3MeasProc> GetMeasProcs()
        {
            return T3Content.getMeasProcs();
        }
        // Setter und Getter fuer RawDatas
        public void SetRawDatas(List<T3RawData> Data)
        {
            T3Content.setRawDatas(Data);
            NewData = true;
        }
        public List<T3RawData> GetRawDatas()
        {
            return T3Content.getRawDatas();
        }
        // Setter fuer Newdata
        public void SetNewData(Boolean InNewData)
        {
            NewData = InNewData;
        }

        public bool GetNewData()
        {
            return NewData;
        }
        public DateTime GetLastService()
        {
            return T3Content.getLastService();
        }
        public void SetTakeFriendlyName(byte InTakeFriendlyName)
        {
            T3Content.setTakeFriendlyName(InTakeFriendlyName);
        }
        public byte GetTakeFriendlyName()
        {
            return T3Content.getTakeFriendlyName();
        }

        public void setLocation(int id, string building, short main, short sub)
        {
            List<T3DataSet> DataSets = this.GetDataSets();
            for (int datasetcounter = 0; datasetcounter < DataSets.Count; datasetcounter++)
            {
                // No loop breaks early, so every dataset with this ID is updated. The building
                // string is stored through setHighway.
                if (DataSets[datasetcounter].getID()== id)
                {
                    DataSets[datasetcounter].setHighway(building);
                    DataSets[datasetcounter].setPosMain(main);
                    DataSets[datasetcounter].setPosSub(sub);
                }
            }
            // The flag is raised even when no dataset matched the ID. The same holds for
            // setOffset, SetLayer, SetAxis and DeleteDataSet.
            NewData = true;
        }
        public void setOffset(int id, ushort offset)
        {
            List<T3DataSet> DataSets = this.GetDataSets();
            for (int datasetcounter = 0; datasetcounter < DataSets.Count; datasetcounter++)
            {
                if (DataSets[datasetcounter].getID()== id)
                {
                    DataSets[datasetcounter].setOffset(offset);
                }
            }
            NewData = true;
        }
        public void SetLayer(int ID, String LayerType)
        {
            List<T3DataSet> DataSets = this.GetDataSets();
            for (int datasetcounter = 0; datasetcounter < DataSets.Count; datasetcounter++)
            {
                if (DataSets[datasetcounter].getID() == ID)
                {
                    DataSets[datasetcounter].setLayer(LayerType);
                }
            }
            NewData = true;
        }
        public void SetAxis(int ID, String Axis)
        {
            List<T3DataSet> DataSets = this.GetDataSets();
            for (int datasetcounter = 0; datasetcounter < DataSets.Count; datasetcounter++)
            {
                if (DataSets[datasetcounter].getID() == ID)
                {
                    DataSets[datasetcounter].setAxis(Axis);
                }
            }
            NewData = true;
        }
        /// <summary>
        /// Removes every entry with the given ID from the list that GetDataSets returns.
        /// </summary>
        public void DeleteDataSet(int ID)
        {
            List<T3DataSet> DataSets = this.GetDataSets();
            for (int datasetcounter = 0; datasetcounter < DataSets.Count; datasetcounter++)
            {
                if (DataSets[datasetcounter].getID() == ID)
                {
                    DataSets.RemoveAt(datasetcounter);
                    // After RemoveAt, the next element moves into the current index, so the
                    // counter steps back so that this slot is checked again. With IDs [5, 5, 7]
                    // and ID 5, the first pass removes index 0 and leaves [5, 7]. The counter
                    // returns to 0, that 5 is removed too, and [7] remains. Without the step back,
                    // the second 5 would be skipped.
                    datasetcounter--;
                }
            }
            NewData = true;
        }

        public DateTime GetLastPCSync()
        {
            return T3Content.getLastPCSync();
        }

        public string GetLastPCSync(string Pattern)
        {
            return T3Content.getLastPCSync(Pattern);
        }

        public void SetUpdatePage1MeasProc(Boolean UpdateMP)
        {
            T3Content.setUpdatePage1MeasProc(UpdateMP);
            NewData = true;
        }

        public void SetFriendlyName(String InName)
        {
            T3Content.setFriendlyName(InName);
            NewData = true;
        }

        public String GetFriendlyName()
        {
            return T3Content.getFriendlyName();
        }

        public String GetRepresentativeName()
        {
            // The friendly name is used only when it differs from the device number and is not
            // blank after trimming. A name of "   " or one equal to the device number falls back
            // to the device number.
            if (T3Content.getFriendlyName() != T3Content.getDeviceNumber() && T3Content.getFriendlyName().Trim() != "")
            {
                return T3Content.getFriendlyName();
            }
            return T3Content.getDeviceNumber();
        }

        public byte[] GetReflectorSelectMITInBytes()
        {
            return T3Content.getReflectorSelectMITInBytes();
        }

        public Boolean[] GetReflectorSelectMIT()
        {
            return T3Content.getReflectorSelectMIT();
        }

        public void SetReflectorSelectCustomer(byte[] ReflectorSelectCustomer)
        {
            T3Content.setReflectorSelectCustomer(ReflectorSelectCustomer);
            NewData = true;
        }

        public byte[] GetReflectorSelectCustomerInBytes()
        {
            return T3Content.getReflectorSelectCustomerInBytes();
        }

        public Boolean[] GetReflectorSelectCustomer()
        {
            return T3Content.getReflectorSelectCustomer();
        }

        public void SetUpdatePage0(Boolean UpdatePage0)
        {
            T3Content.setUpdatePage0(UpdatePage0);
            NewData = true;
        }

        public byte GetUpdatePage0AsByte()
        {
            return T3Content.getUpdatePage0AsByte();
        }

        public bool GetUpdatePage0()
        {
            return T3Content.getUpdatePage0();
        }

        public T3DeviceData ByteArrayToT3DeviceData(byte[] InBytes)
        {
            return T3Content.byteArrayToT3DeviceData(InBytes);
        }

        /// <summary>
        /// The two output arrays are passed by ref, so T3Data can replace them as well as fill
        /// them. The two PreWrite arrays are passed by value.
        /// </summary>
        public void T3DeviceDataToByteArray(ref byte[] Intern, ref byte[] Extern, byte[] PreWriteIntern, byte[] PreWriteExtern)
        {
            T3Content.t3DeviceDataToByteArray(ref Intern, ref Extern, PreWriteIntern, PreWriteExtern);
        }

        public void SetT3LoadInfoBuffer(byte[] T3LoadInfoBuffer)
        {
            // Assigns T3Data's buffer field directly without raising NewData.
            // ByteArrayToT3LoadingInfo takes no arguments and works on T3Data's own state.
            T3Content.t3LoadInfoBuffer = T3LoadInfoBuffer;
        }

        public byte[] GetT3LoadInfoBuffer()
        {
            return T3Content.t3LoadInfoBuffer;
        }

        public List<T3LoadingInfo> ByteArrayToT3LoadingInfo()
        {
            return T3Content.byteArrayToT3LoadingInfo();
        }

    }
}
