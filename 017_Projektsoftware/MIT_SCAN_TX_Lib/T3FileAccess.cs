// The device library of the layer-thickness measuring device (T3): reading and writing the 1 MiB T3 file.
using System;
using System.Collections.Generic;
using System.IO;
using Projektsoftware;

namespace MIT_SCAN_TX_Lib
{
    /// <summary>
    /// The T3 file, as DataHandler.CreateNewMPT3File lays it out: settings (0 to 767), 304 measuring procedures
    /// of 32 bytes from 768, 5000 data sets of 32 bytes from 10496, 90 raw data blocks of 9728 bytes from 170496
    /// (the data set, six attribute bytes at 32, the 200 x 24 recorder values from 100, high byte first),
    /// and the battery log up to 1048576. Every method returns 0, or the error bits of ErrorHandler (1 open, 2 read, 8 write).
    /// </summary>
    internal class T3FileAccess
    {
        public const int MeasProcPos = 768, MeasProcCount = 304, DataSetPos = 10496, DataSetCount = 5000,
            RawDataPos = 170496, RawDataCount = 90, RawDataSize = 9728, LoadInfoPos = RawDataPos + RawDataCount * RawDataSize, FileSize = 1048576,
            LoadInfoSize = FileSize - LoadInfoPos, RecordSize = 32, HighwayLength = 5;
        private const uint ErrOpen = 1, ErrRead = 2, ErrWrite = 8;

        private FileStream Reader, Writer;

        public uint OpenFileReader(string Filepath)
        {
            try
            {
                Reader = new FileStream(Filepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                return 0;
            }
            catch (Exception)
            {
                return ErrOpen;
            }
        }

        public uint CloseFileReader()
        {
            if (Reader != null) Reader.Close();
            Reader = null;
            return 0;
        }

        public uint OpenFileWriter(string Filepath)
        {
            try
            {
                Writer = new FileStream(Filepath, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                return 0;
            }
            catch (Exception)
            {
                return ErrOpen;
            }
        }

        public uint CloseFileWriter()
        {
            if (Writer != null) Writer.Close();
            Writer = null;
            return 0;
        }

        private uint Read(int Pos, byte[] Buffer)
        {
            if (Reader == null) return ErrRead;
            Reader.Position = Pos;
            int n = 0, r;
            while (n < Buffer.Length && (r = Reader.Read(Buffer, n, Buffer.Length - n)) > 0) n += r;
            return n == Buffer.Length ? 0 : ErrRead;
        }

        private uint Write(int Pos, byte[] Buffer)
        {
            if (Writer == null) return ErrWrite;
            Writer.Position = Pos;
            Writer.Write(Buffer, 0, Buffer.Length);
            return 0;
        }

        public uint ReadDeviceNumber(ref string DeviceNumber)
        {
            byte[] b = new byte[T3DeviceData.DeviceNoLength];
            uint r = Read(T3DeviceData.IntDeviceNo, b);
            DeviceNumber = T3DeviceData.GetString(b, 0, b.Length);
            return r;
        }

        public uint ReadFriendlyName(ref string FriendlyName)
        {
            byte[] b = new byte[T3DeviceData.FriendlyNameLength];
            uint r = Read(256 + T3DeviceData.ExtFriendlyName, b);
            FriendlyName = T3DeviceData.GetString(b, 0, b.Length);
            return r;
        }

        public uint ReadSettings(ref USBStick USB)
        {
            byte[] b = new byte[MeasProcPos];
            uint r = Read(0, b);
            USB.SetT3Settings(USB.ByteArrayToT3DeviceData(b));
            return r;
        }

        public uint WriteSettings(USBStick USB)
        {
            byte[] Intern = null, Extern = null;
            USB.T3DeviceDataToByteArray(ref Intern, ref Extern, null, null);
            return Write(0, Intern) | Write(Intern.Length, Extern);
        }

        public uint ReadMeasProcs(ref USBStick USB)
        {
            byte[] b = new byte[MeasProcCount * RecordSize];
            uint r = Read(MeasProcPos, b);
            List<T3MeasProc> l = new List<T3MeasProc>();
            for (int i = 0; i < MeasProcCount && b[i * RecordSize] != 0xFF; i++)
                l.Add(ByteArrayToMeasProc(b, i * RecordSize));
            USB.SetMeasProcs(l);
            return r;
        }

        public uint WriteMeasProcs(USBStick USB)
        {
            List<T3MeasProc> l = USB.GetMeasProcs();
            byte[] b = T3DeviceData.Empty(MeasProcCount * RecordSize);
            for (int i = 0; i < l.Count && i < MeasProcCount; i++)
                Array.Copy(MeasProcToByteArray(l[i]), 0, b, i * RecordSize, RecordSize);
            return Write(MeasProcPos, b);
        }

        public uint ReadDatasets(ref USBStick USB)
        {
            byte[] b = new byte[DataSetCount * RecordSize];
            uint r = Read(DataSetPos, b);
            List<T3DataSet> l = new List<T3DataSet>();
            for (int i = 0; i < DataSetCount; i++)
                if (b[i * RecordSize] != 0xFF) l.Add(ByteArrayToDataSet(b, i * RecordSize));
            USB.SetDataSets(l);
            return r;
        }

        public uint WriteDatasets(USBStick USB)
        {
            List<T3DataSet> l = USB.GetDataSets();
            byte[] b = T3DeviceData.Empty(DataSetCount * RecordSize);
            for (int i = 0; i < l.Count && i < DataSetCount; i++)
                Array.Copy(DataSetToByteArray(l[i]), 0, b, i * RecordSize, RecordSize);
            return Write(DataSetPos, b);
        }

        /// <summary>Reads the raw data and the battery log; the stick then holds what its file holds.</summary>
        public uint ReadRawData(ref USBStick USB)
        {
            byte[] b = new byte[RawDataCount * RawDataSize];
            uint r = Read(RawDataPos, b);
            List<T3RawData> l = new List<T3RawData>();
            for (int i = 0; i < RawDataCount; i++)
            {
                int p = i * RawDataSize;
                if (b[p] == 0xFF) continue;
                UInt16[,] data = new UInt16[200, 24];
                int max = 0;
                for (int rec = 0; rec < 200; rec++)
                    for (int ch = 0; ch < 24; ch++)
                    {
                        data[rec, ch] = T3DeviceData.GetUInt16(b, p + 100 + (rec * 24 + ch) * 2);
                        max = Math.Max(max, data[rec, ch]);
                    }
                l.Add(new T3RawData(ByteArrayToDataSet(b, p), b[p + 32], b[p + 33], b[p + 34], b[p + 35], b[p + 36], b[p + 37], data, max));
            }
            USB.SetRawDatas(l);
            byte[] info = new byte[LoadInfoSize];
            r |= Read(LoadInfoPos, info);
            USB.SetT3LoadInfoBuffer(info);
            USB.SetNewData(false);
            return r;
        }

        public uint WriteRawData(USBStick USB)
        {
            List<T3RawData> l = USB.GetRawDatas();
            byte[] b = T3DeviceData.Empty(RawDataCount * RawDataSize);
            for (int i = 0; i < l.Count && i < RawDataCount; i++)
            {
                int p = i * RawDataSize;
                T3RawData raw = l[i];
                Array.Copy(DataSetToByteArray(raw.getDataSet()), 0, b, p, RecordSize);
                byte[] attr = { raw.getU1Point(), raw.getU2Point(), raw.getCounterTooFast(), raw.getDetectedRefl(), raw.getDetectedLayer(), raw.getDistance() };
                Array.Copy(attr, 0, b, p + 32, attr.Length);
                UInt16[,] data = raw.getData();
                for (int rec = 0; rec < 200; rec++)
                    for (int ch = 0; ch < 24; ch++)
                        T3DeviceData.SetUInt16(b, p + 100 + (rec * 24 + ch) * 2, data[rec, ch]);
            }
            return Write(RawDataPos, b);
        }

        public uint WriteLoadingAkkuInfo(USBStick USB)
        {
            byte[] info = USB.GetT3LoadInfoBuffer() ?? T3DeviceData.Empty(LoadInfoSize);
            byte[] b = T3DeviceData.Empty(LoadInfoSize);
            Array.Copy(info, b, Math.Min(info.Length, b.Length));
            return Write(LoadInfoPos, b);
        }

        /// <summary>Unit (bit 7: automatic), main and sub position, reflector, layer (low nibble) and axis, GPS, place name.</summary>
        public byte[] MeasProcToByteArray(T3MeasProc MP)
        {
            byte[] b = T3DeviceData.Empty(RecordSize);
            b[0] = (byte)(MP.getUnit() | (MP.isAutomatic() ? 0x80 : 0));
            T3DeviceData.SetUInt16(b, 1, (UInt16)MP.getPosMain());
            T3DeviceData.SetUInt16(b, 3, (UInt16)MP.getPosSub());
            b[5] = (byte)MP.getReflID();
            b[6] = (byte)(MP.getLayerByte() | (MP.getAxisByte() << 4));
            Array.Copy(BitConverter.GetBytes(MP.getGPS()[0]), 0, b, 7, 4);
            Array.Copy(BitConverter.GetBytes(MP.getGPS()[1]), 0, b, 11, 4);
            T3DeviceData.SetString(b, 15, HighwayLength, MP.getHighway());
            return b;
        }

        private static T3MeasProc ByteArrayToMeasProc(byte[] b, int p)
        {
            T3MeasProc mp = TypeDef.getDummyMP();
            mp.setPosMain((Int16)T3DeviceData.GetUInt16(b, p + 1));
            mp.setPosSub((Int16)T3DeviceData.GetUInt16(b, p + 3));
            mp.setReflID(b[p + 5]);
            mp.setLayer(b[p + 6] & 0x0F);
            mp.setAxis(b[p + 6] >> 4);
            mp.setHighway(T3DeviceData.GetString(b, p + 15, HighwayLength).TrimEnd());
            return new T3MeasProc((byte)(b[p] & 0x7F), mp.getPosMain(), mp.getPosSub(), mp.getHighway(), mp.getReflector(), TypeDef.layerEN[mp.getLayerByte()],
                TypeDef.axisEN[mp.getAxisByte()], new float[] { BitConverter.ToSingle(b, p + 7), BitConverter.ToSingle(b, p + 11) }, (b[p] & 0x80) != 0);
        }

        /// <summary>Time (6 bytes), depth in 0.1 mm, error bits, offset, then the measuring procedure's 20 bytes, then the number in a series.</summary>
        private static byte[] DataSetToByteArray(T3DataSet DS)
        {
            byte[] b = T3DeviceData.Empty(RecordSize);
            T3DeviceData.SetDate(b, 0, DS.getMeasTime());
            T3DeviceData.SetUInt16(b, 6, DS.getRawDepth());
            b[8] = DS.getErrorCode();
            T3DeviceData.SetUInt16(b, 9, DS.getOffset());
            Array.Copy(new T3FileAccess().MeasProcToByteArray(DS), 0, b, 11, 20);
            b[31] = DS.getMultMeas();
            return b;
        }

        private static T3DataSet ByteArrayToDataSet(byte[] b, int p)
        {
            T3MeasProc mp = ByteArrayToMeasProc(b, p + 11);
            T3DataSet ds = new T3DataSet(mp, T3DeviceData.GetDate(b, p), T3DeviceData.GetUInt16(b, p + 6), b[p + 8], T3DeviceData.GetUInt16(b, p + 9), mp.isAutomatic());
            ds.setMultMeas(b[p + 31]);
            return ds;
        }
    }
}
