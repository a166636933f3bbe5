using System;
using System.Collections.Generic;
using System.IO;
using MIT_FUNCTIONS;
using MIT_SCAN_TX_Lib;
using Projektsoftware;
using Xunit;

namespace Projektsoftware.Tests
{
    public class DeviceLibraryTests
    {
        internal static T3MeasProc MP(short main, short sub, string layer, string axis)
        {
            return new T3MeasProc(0, main, sub, "A7", TypeDef.reflectorT3[1], layer, axis, new float[] { 51.05f, 13.74f }, false);
        }

        internal static T3DataSet DS(short main, short sub, string layer, string axis, ushort depth, DateTime time)
        {
            return new T3DataSet(MP(main, sub, layer, axis), time, depth, 0, 0, false);
        }

        /// <summary>Makes a T3 file of the device as the program does and fills it with data sets and raw data.</summary>
        internal static string MakeT3File(string dir, string devNo, int dataSets)
        {
            string path = Path.Combine(dir, "MIT-SCAN-T3_" + devNo + ".T3");
            new DataHandler().CreateNewMPT3File(path, devNo, new List<T3MeasProc> { MP(1, 200, TypeDef.layerEN[1], TypeDef.axisEN[1]) });
            uint err = 0;
            USBStick usb = new DataHandler().ReadAndReturn(path, ref err);
            List<T3DataSet> ds = new List<T3DataSet>();
            for (int i = 0; i < dataSets; i++)
                ds.Add(DS(1, (short)(200 + 100 * (i / 2)), TypeDef.layerEN[1 + i % 2 * 4], TypeDef.axisEN[2], (ushort)(400 + 10 * i), new DateTime(2025, 5, 1 + i, 10, 0, 0)));
            usb.SetDataSets(ds);
            usb.SetFriendlyName("Stick " + devNo);
            new DataHandler().WriteT3File(usb, null, usb.GetT3Settings());
            return path;
        }

        [Fact]
        public void T3FileReadsBackEachBlockItWrote()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
            string path = Path.Combine(dir, "t.T3");
            new DataHandler().CreateNewMPT3File(path, "4711", new List<T3MeasProc> { MP(3, 250, TypeDef.layerEN[2], TypeDef.axisEN[3]) });
            Assert.Equal(T3FileAccess.FileSize, new FileInfo(path).Length);

            uint err = 0;
            USBStick usb = new DataHandler().ReadAndReturn(path, ref err);
            Assert.Equal(0u, err);
            Assert.Equal("4711", usb.GetT3Settings().getDeviceNumber().Trim());
            Assert.Equal("", usb.GetFriendlyName());
            Assert.Single(usb.GetMeasProcs());

            UInt16[,] rec = new UInt16[200, 24];
            rec[0, 0] = 1;
            rec[199, 23] = 65000;
            T3DataSet ds = DS(12, 345, TypeDef.layerDE[7], TypeDef.axisDE[1], 1234, new DateTime(2025, 3, 4, 5, 6, 7));
            ds.setOffset(6);
            ds.setMultMeas(2);
            usb.SetDataSets(new List<T3DataSet> { ds });
            usb.SetRawDatas(new List<T3RawData> { new T3RawData(ds, 1, 2, 3, 4, 5, 6, rec, 65000) });
            usb.SetFriendlyName("Baustelle");
            usb.SetLastPCSync(new DateTime(2025, 6, 7, 8, 9, 10));
            byte[] info = T3DeviceData.Empty(T3FileAccess.LoadInfoSize);
            info[0] = 25; info[1] = 1; info[2] = 2; info[3] = 3; info[4] = 4; info[5] = 5; info[6] = 0x0F; info[7] = 0xA0; info[8] = 80;
            usb.SetT3LoadInfoBuffer(info);
            Assert.Equal(0u, new DataHandler().WriteT3File(usb, null, usb.GetT3Settings()));

            T3FileAccess f = new T3FileAccess();
            f.OpenFileReader(path);
            string name = "", no = "";
            f.ReadDeviceNumber(ref no);
            f.ReadFriendlyName(ref name);
            f.CloseFileReader();
            Assert.Equal("4711", no.Trim());
            Assert.Equal("Baustelle", name.Trim());

            USBStick back = new DataHandler().ReadAndReturn(path, ref err);
            Assert.Equal(0u, err);
            Assert.Equal(new DateTime(2025, 6, 7, 8, 9, 10), back.GetLastPCSync());
            T3MeasProc mp = back.GetMeasProcs()[0];
            Assert.Equal(new object[] { "A7", (short)3, (short)250, 2, (byte)3, 1, 51.05f }, new object[] { mp.getHighway(), mp.getPosMain(), mp.getPosSub(), (int)mp.getLayerByte(), mp.getAxisByte(), mp.getReflID(), mp.getGPS()[0] });
            T3DataSet d = back.GetDataSets()[0];
            Assert.Equal(new object[] { new DateTime(2025, 3, 4, 5, 6, 7), 124.0, (ushort)6, (byte)2, (byte)7, (byte)1, "A7, 12,345" },
                new object[] { d.getMeasTime(), d.getDepth(), d.getOffset(), d.getMultMeas(), d.getLayerByte(), d.getAxisByte(), d.getLocation() });
            T3RawData raw = back.GetRawDatas()[0];
            Assert.Equal(new object[] { (byte)1, (byte)2, (byte)3, (byte)4, (byte)5, (byte)6, (ushort)1, (ushort)65000, 65000 },
                new object[] { raw.getU1Point(), raw.getU2Point(), raw.getCounterTooFast(), raw.getDetectedRefl(), raw.getDetectedLayer(), raw.getDistance(), raw.getData()[0, 0], raw.getData()[199, 23], raw.getMax() });
            List<T3LoadingInfo> load = back.ByteArrayToT3LoadingInfo();
            Assert.Single(load);
            Assert.Equal(new DateTime(2025, 1, 2, 3, 4, 5), load[0].Time);
            Assert.Equal(4000, load[0].Voltage);
            Assert.Equal(80, load[0].Charge);
        }

        [Fact]
        public void StationGivesTheLayerDepthsOfRepeatedMeasurements()
        {
            T3DataSet a = DS(1, 100, TypeDef.layerEN[1], TypeDef.axisEN[1], 1000, DateTime.Now);
            Station st = new Station(a);
            st.addDataSet(DS(1, 100, TypeDef.layerEN[1], TypeDef.axisEN[1], 1100, DateTime.Now));
            T3DataSet b = DS(1, 100, TypeDef.layerEN[6], TypeDef.axisEN[1], 2000, DateTime.Now);
            st.addDataSet(b);
            Assert.Equal(a.getLocationID(), st.locationID());
            Assert.NotEqual(a.getLocationID(), DS(1, 100, TypeDef.layerEN[1], TypeDef.axisEN[2], 1000, DateTime.Now).getLocationID());

            bool deviation = false;
            Assert.Equal(105.0, st.getMultMeas(1).getDepth(true, true, ref deviation), 3);
            Assert.True(deviation);
            deviation = false;
            Assert.Equal(110.0, st.getMultMeas(1).getDepth(false, false, ref deviation), 3);
            Assert.False(deviation);
            Assert.Equal(200.0, st.getMultMeas(6).getDepth(true, true, ref deviation), 3);
            Assert.False(deviation);
            Assert.Null(st.getMultMeas(2));
            Assert.True(st.containsDTLayer());
            Assert.False(st.containsDBorBorBTorDBTLayer());
            Assert.Equal(3, st.getAllDataSets().Count);
            Assert.Same(b, st.getMultMeas(6).getLastDataSet());
        }

        [Fact]
        public void UnitSystemsAndConversions()
        {
            string unit = "", format = "";
            float factor = 0;
            int decimals = 0;
            string[] units = { "mm", "cm", "in", "in" };
            double[] shown = { 123.4, 12.34, 4.858, 4.858 };
            for (int i = 0; i < 4; i++)
            {
                UnitSystem u = new UnitSystem((UnitSys)i);
                u.getUnitParams(UnitDim.Length, ref unit, ref factor, ref format, ref decimals);
                Assert.Equal(units[i], unit);
                Assert.Equal(shown[i], 123.4 * factor / 10, 3);
            }
            Assert.Equal(UnitSys.meter, UnitSys.Metric);
            Assert.Equal(UnitSys.mile, UnitSys.MilesTenth);
            Assert.Equal(new[] { 1000, 1000, 100, 10 }, Array.ConvertAll(new[] { 0, 1, 2, 3 }, i => new UnitSystem((UnitSys)i).getSubToMainFactor()));

            Assert.Equal(1.5, General.convertToDouble("1,5"));
            Assert.Equal(short.MaxValue, General.convertToInt16("x"));
            Assert.Equal(12, General.convertToInt32("12"));
            Assert.Equal(new DateTime(2025, 12, 24), General.convertToDateTime("24.12.2025"));
            Assert.Equal(1.5, TypeDef.percentageToDouble("150%"));
        }

        [Fact]
        public void UnknownDeviceIsRefused()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
            string path = Path.Combine(dir, "u.T3");
            new DataHandler().CreateNewMPT3File(path, "99999", new List<T3MeasProc>());
            DataHandler h = new DataHandler();
            Assert.Equal(0x1000u, h.ReadT3File(path) & 0x1000u);
            Assert.Empty(h.GetDataSets("99999") ?? new List<T3DataSet>());
        }
    }
}
