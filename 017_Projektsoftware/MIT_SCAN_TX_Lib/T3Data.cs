// The device library of the layer-thickness measuring device (T3): the device's settings pages and the content of a T3 file.
using System;
using System.Collections.Generic;
using System.Text;

namespace MIT_SCAN_TX_Lib
{
    /// <summary>
    /// The device's two settings pages as the T3 file holds them: the internal page (file bytes 0 to 255,
    /// written by the maker) and the external page (bytes 256 to 767, the user's settings). 0xFF is an unset byte.
    /// </summary>
    public class T3DeviceData
    {
        // internal page
        public const int IntDeviceNo = 0, IntProduction = 10, IntHwId = 16, IntType = 32, IntMedInput = 33, IntCalib = 129, IntFirmware = 137, IntParams = 147, IntThresholds = 167, IntFlags = 183;
        // external page
        public const int ExtLanguage = 0, ExtVolume = 1, ExtParams3 = 2, ExtVersion = 7, ExtUpdatePage0 = 8, ExtUpdatePage1 = 9, ExtTakeFriendly = 10,
            ExtLastPCSync = 14, ExtLastService = 20, ExtCustomerId = 26, ExtReflMIT = 42, ExtReflCustomer = 58, ExtParams8 = 74, ExtFriendlyName = 82, ExtCounters = 102;
        public const int FriendlyNameLength = 20, DeviceNoLength = 10, ReflCount = 16;

        public byte[] Intern = Empty(256);
        public byte[] Extern = Empty(512);

        public static byte[] Empty(int Length)
        {
            byte[] b = new byte[Length];
            for (int i = 0; i < Length; i++) b[i] = 0xFF;
            return b;
        }

        public static string GetString(byte[] Page, int Pos, int Length)
        {
            int n = 0;
            while (n < Length && Page[Pos + n] != 0xFF && Page[Pos + n] != 0) n++;
            return Encoding.GetEncoding(1252).GetString(Page, Pos, n);
        }

        public static void SetString(byte[] Page, int Pos, int Length, string Value)
        {
            byte[] b = Encoding.GetEncoding(1252).GetBytes((Value ?? "").PadRight(Length));
            Array.Copy(b, 0, Page, Pos, Length);
        }

        /// <summary>Six bytes: year - 2000, month, day, hour, minute, second; unset gives DateTime.MinValue.</summary>
        public static DateTime GetDate(byte[] Page, int Pos)
        {
            try
            {
                return new DateTime(2000 + Page[Pos], Page[Pos + 1], Page[Pos + 2], Page[Pos + 3], Page[Pos + 4], Page[Pos + 5]);
            }
            catch (ArgumentOutOfRangeException)
            {
                return DateTime.MinValue;
            }
        }

        public static void SetDate(byte[] Page, int Pos, DateTime Value)
        {
            if (Value.Year < 2000 || Value.Year > 2254)
            {
                for (int i = 0; i < 6; i++) Page[Pos + i] = 0xFF;
                return;
            }
            byte[] b = { (byte)(Value.Year - 2000), (byte)Value.Month, (byte)Value.Day, (byte)Value.Hour, (byte)Value.Minute, (byte)Value.Second };
            Array.Copy(b, 0, Page, Pos, 6);
        }

        public static void SetUInt16(byte[] Page, int Pos, UInt16 Value)
        {
            Page[Pos] = (byte)(Value >> 8);
            Page[Pos + 1] = (byte)Value;
        }

        public static UInt16 GetUInt16(byte[] Page, int Pos)
        {
            return (UInt16)((Page[Pos] << 8) | Page[Pos + 1]);
        }

        public void setInternalSettings(string DeviceNumber, DateTime Production, byte[] HwId, byte DeviceType, short[,] MedInput, Int16[] Calibration,
            string Firmware, int Param1, int Param2, int Param3, int Param4, int Param5, UInt16[] Thresholds, int Flags)
        {
            SetString(Intern, IntDeviceNo, DeviceNoLength, DeviceNumber);
            SetDate(Intern, IntProduction, Production);
            Array.Copy(HwId, 0, Intern, IntHwId, Math.Min(16, HwId.Length));
            Intern[IntType] = DeviceType;
            for (int i = 0; i < MedInput.Length && i < 48; i++) SetUInt16(Intern, IntMedInput + 2 * i, (UInt16)MedInput[i / 3, i % 3]);
            for (int i = 0; i < Calibration.Length && i < 4; i++) SetUInt16(Intern, IntCalib + 2 * i, (UInt16)Calibration[i]);
            SetString(Intern, IntFirmware, 10, Firmware);
            int[] p = { Param1, Param2, Param3, Param4, Param5 };
            for (int i = 0; i < 5; i++) Array.Copy(BitConverter.GetBytes(p[i]), 0, Intern, IntParams + 4 * i, 4);
            for (int i = 0; i < Thresholds.Length && i < 8; i++) SetUInt16(Intern, IntThresholds + 2 * i, Thresholds[i]);
            Array.Copy(BitConverter.GetBytes(Flags), 0, Intern, IntFlags, 4);
        }

        /// <summary>A reflector whose lock value is 0 is free to be selected.</summary>
        public void setExternalSettings(int Language, byte[] CustomerId, int Volume, int Param1, int Param2, int Param3, DateTime LastService, DateTime LastPCSync,
            uint[] ReflectorLock, int P1, int P2, int P3, int P4, int P5, int P6, int P7, int P8, string FriendlyName, byte TakeFriendlyName,
            byte UpdatePage1MeasProc, UInt16[] Counters, byte UpdatePage0)
        {
            Extern[ExtLanguage] = (byte)Language;
            Array.Copy(CustomerId, 0, Extern, ExtCustomerId, Math.Min(16, CustomerId.Length));
            Extern[ExtVolume] = (byte)Volume;
            Extern[ExtParams3] = (byte)Param1;
            Extern[ExtParams3 + 1] = (byte)Param2;
            Extern[ExtParams3 + 2] = (byte)Param3;
            SetDate(Extern, ExtLastService, LastService);
            SetDate(Extern, ExtLastPCSync, LastPCSync);
            for (int i = 0; i < ReflCount; i++) Extern[ExtReflMIT + i] = (byte)(i < ReflectorLock.Length && ReflectorLock[i] != 0 ? 0 : 1);
            int[] p = { P1, P2, P3, P4, P5, P6, P7, P8 };
            for (int i = 0; i < 8; i++) Extern[ExtParams8 + i] = (byte)p[i];
            SetString(Extern, ExtFriendlyName, FriendlyNameLength, FriendlyName);
            Extern[ExtTakeFriendly] = TakeFriendlyName;
            Extern[ExtUpdatePage1] = UpdatePage1MeasProc;
            for (int i = 0; i < Counters.Length && i < 3; i++) SetUInt16(Extern, ExtCounters + 2 * i, Counters[i]);
            Extern[ExtUpdatePage0] = UpdatePage0;
        }

        public string getDeviceNumber() { return GetString(Intern, IntDeviceNo, DeviceNoLength); }

        /// <summary>The reflectors the maker enabled on the device; an unset byte counts as enabled.</summary>
        public bool[] getReflectorSelectedMIT()
        {
            bool[] r = new bool[ReflCount];
            for (int i = 0; i < ReflCount; i++) r[i] = Extern[ExtReflMIT + i] != 0;
            return r;
        }

        public void setUpdatePage1MeasProc(bool Update) { Extern[ExtUpdatePage1] = (byte)(Update ? 1 : 0); }
    }

    /// <summary>One entry of the device's battery log.</summary>
    public class T3LoadingInfo
    {
        public const int Size = 10;
        public DateTime Time;
        public UInt16 Voltage; // mV
        public byte Charge;    // %
        public byte Temperature;
    }

    /// <summary>The whole content of one T3 file.</summary>
    public class T3Data
    {
        private T3DeviceData Settings = new T3DeviceData();
        private List<T3MeasProc> MeasProcs = new List<T3MeasProc>();
        private List<T3DataSet> DataSets = new List<T3DataSet>();
        private List<T3RawData> RawDatas = new List<T3RawData>();
        public byte[] t3LoadInfoBuffer = T3DeviceData.Empty(T3FileAccess.LoadInfoSize);

        public void setT3Settings(T3DeviceData InSettings) { Settings = InSettings; }
        public T3DeviceData getT3Settings() { return Settings; }
        public void setDataSets(List<T3DataSet> Data) { DataSets = Data; }
        public void addDataSets(List<T3DataSet> Data) { DataSets.AddRange(Data); }
        public List<T3DataSet> getDataSets() { return DataSets; }
        public void setMeasProcs(List<T3MeasProc> Data) { MeasProcs = Data; }
        public List<T3MeasProc> getMeasProcs() { return MeasProcs; }
        public void setRawDatas(List<T3RawData> Data) { RawDatas = Data; }
        public List<T3RawData> getRawDatas() { return RawDatas; }

        public DateTime getLastService() { return T3DeviceData.GetDate(Settings.Extern, T3DeviceData.ExtLastService); }
        public DateTime getLastPCSync() { return T3DeviceData.GetDate(Settings.Extern, T3DeviceData.ExtLastPCSync); }
        public string getLastPCSync(string Pattern) { return getLastPCSync().ToString(Pattern); }
        public void setLastPCSync(DateTime SyncDate) { T3DeviceData.SetDate(Settings.Extern, T3DeviceData.ExtLastPCSync, SyncDate); }
        public byte getTakeFriendlyName() { return Settings.Extern[T3DeviceData.ExtTakeFriendly]; }
        public void setTakeFriendlyName(byte Take) { Settings.Extern[T3DeviceData.ExtTakeFriendly] = Take; }
        public void setUpdatePage1MeasProc(bool Update) { Settings.setUpdatePage1MeasProc(Update); }
        public bool getUpdatePage0() { return Settings.Extern[T3DeviceData.ExtUpdatePage0] == 1; }
        public byte getUpdatePage0AsByte() { return Settings.Extern[T3DeviceData.ExtUpdatePage0]; }
        public void setUpdatePage0(bool Update) { Settings.Extern[T3DeviceData.ExtUpdatePage0] = (byte)(Update ? 1 : 0); }
        public string getFriendlyName() { return T3DeviceData.GetString(Settings.Extern, T3DeviceData.ExtFriendlyName, T3DeviceData.FriendlyNameLength); }
        public void setFriendlyName(string Name) { T3DeviceData.SetString(Settings.Extern, T3DeviceData.ExtFriendlyName, T3DeviceData.FriendlyNameLength, Name); }
        public string getDeviceNumber() { return Settings.getDeviceNumber(); }

        public bool[] getReflectorSelectMIT() { return Settings.getReflectorSelectedMIT(); }
        public byte[] getReflectorSelectMITInBytes() { return Bytes(T3DeviceData.ExtReflMIT); }
        public bool[] getReflectorSelectCustomer() { return Array.ConvertAll(Bytes(T3DeviceData.ExtReflCustomer), b => b != 0); }
        public byte[] getReflectorSelectCustomerInBytes() { return Bytes(T3DeviceData.ExtReflCustomer); }
        public void setReflectorSelectCustomer(byte[] Refls) { Array.Copy(Refls, 0, Settings.Extern, T3DeviceData.ExtReflCustomer, Math.Min(T3DeviceData.ReflCount, Refls.Length)); }

        private byte[] Bytes(int Pos)
        {
            byte[] b = new byte[T3DeviceData.ReflCount];
            Array.Copy(Settings.Extern, Pos, b, 0, b.Length);
            return b;
        }

        /// <summary>Settings from the file's first 768 bytes.</summary>
        public T3DeviceData byteArrayToT3DeviceData(byte[] InBytes)
        {
            T3DeviceData d = new T3DeviceData();
            Array.Copy(InBytes, 0, d.Intern, 0, d.Intern.Length);
            Array.Copy(InBytes, d.Intern.Length, d.Extern, 0, d.Extern.Length);
            return d;
        }

        /// <summary>The pages to write. The settings hold every byte read from the file, so the bytes read before (PreWrite...) are kept.</summary>
        public void t3DeviceDataToByteArray(ref byte[] Intern, ref byte[] Extern, byte[] PreWriteIntern, byte[] PreWriteExtern)
        {
            Intern = (byte[])Settings.Intern.Clone();
            Extern = (byte[])Settings.Extern.Clone();
        }

        public List<T3LoadingInfo> byteArrayToT3LoadingInfo()
        {
            List<T3LoadingInfo> l = new List<T3LoadingInfo>();
            for (int p = 0; p + T3LoadingInfo.Size <= t3LoadInfoBuffer.Length; p += T3LoadingInfo.Size)
            {
                if (t3LoadInfoBuffer[p] == 0xFF) continue;
                l.Add(new T3LoadingInfo
                {
                    Time = T3DeviceData.GetDate(t3LoadInfoBuffer, p),
                    Voltage = T3DeviceData.GetUInt16(t3LoadInfoBuffer, p + 6),
                    Charge = t3LoadInfoBuffer[p + 8],
                    Temperature = t3LoadInfoBuffer[p + 9]
                });
            }
            return l;
        }
    }
}
