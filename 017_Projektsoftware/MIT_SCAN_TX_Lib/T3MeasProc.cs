// The device library of the layer-thickness measuring device (T3): measuring procedures, data sets, raw data, stations.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace MIT_SCAN_TX_Lib
{
    /// <summary>A planned measuring point: place, reflector, layer and axis.</summary>
    public class T3MeasProc
    {
        /// <summary>0 English, 1 German, 2 Lithuanian, 3 Dutch.</summary>
        public static int currLanguage = 0;

        protected byte Unit;
        protected Int16 PosMain, PosSub;
        protected string Highway;
        protected byte ReflID, Layer, Axis;
        protected float[] GPS;
        protected bool Automatic;

        public T3MeasProc(byte InUnit, Int16 InPosMain, Int16 InPosSub, string InHighway, string InReflector, string InLayer, string InAxis, float[] InGPS, bool InAutomatic)
        {
            Unit = InUnit;
            PosMain = InPosMain;
            PosSub = InPosSub;
            Highway = InHighway;
            SetReflector(InReflector);
            setLayer(InLayer);
            setAxis(InAxis);
            GPS = InGPS ?? new float[2];
            Automatic = InAutomatic;
        }

        protected T3MeasProc(T3MeasProc MP)
            : this(MP.Unit, MP.PosMain, MP.PosSub, MP.Highway, MP.getReflector(), layerEN()[MP.Layer], axisEN()[MP.Axis], (float[])MP.GPS.Clone(), MP.Automatic) { }

        private static string[] layerEN() { return TypeDef.layerEN; }
        private static string[] axisEN() { return TypeDef.axisEN; }
        private static string[] Names(string[] EN, string[] DE, string[] LT, string[] NL)
        {
            return currLanguage == 1 ? DE : currLanguage == 2 ? LT : currLanguage == 3 ? NL : EN;
        }
        private static byte Index(string Name, params string[][] Tables)
        {
            foreach (string[] t in Tables)
            {
                int i = Array.IndexOf(t, Name == null ? "" : Name.Trim());
                if (i >= 0) return (byte)i;
            }
            return 0;
        }

        public byte getUnit() { return Unit; }
        public string getHighway() { return Highway; }
        public void setHighway(string InHighway) { Highway = InHighway; }
        public Int16 getPosMain() { return PosMain; }
        public Int16 getPosSub() { return PosSub; }
        public void setPosMain(Int16 InPosMain) { PosMain = InPosMain; }
        public void setPosSub(Int16 InPosSub) { PosSub = InPosSub; }
        public Int16[] getPos() { return new Int16[] { PosMain, PosSub }; }
        public int getReflID() { return ReflID; }
        public void setReflID(int InReflID) { ReflID = (byte)InReflID; }
        public string getReflector() { return TypeDef.reflectorT3[ReflID]; }
        public void SetReflector(string InReflector) { ReflID = Index(InReflector, TypeDef.reflectorT3); }
        public byte getLayerByte() { return Layer; }
        public short getLayerShort() { return Layer; }
        public string getLayer() { return Names(TypeDef.layerEN, TypeDef.layerDE, TypeDef.layerLT, TypeDef.layerNL)[Layer]; }
        public void setLayer(int InLayer) { Layer = (byte)InLayer; }
        public void setLayer(string InLayer) { Layer = Index(InLayer, TypeDef.layerEN, TypeDef.layerDE, TypeDef.layerLT, TypeDef.layerNL); }
        public byte getAxisByte() { return Axis; }
        public short getAxisShort() { return Axis; }
        public string getAxis() { return Names(TypeDef.axisEN, TypeDef.axisDE, TypeDef.axisLT, TypeDef.axisNL)[Axis]; }
        public void setAxis(int InAxis) { Axis = (byte)InAxis; }
        public void setAxis(string InAxis) { Axis = Index(InAxis, TypeDef.axisEN, TypeDef.axisDE, TypeDef.axisLT, TypeDef.axisNL, TypeDef.axisShortEN, TypeDef.axisShortLT); }
        public float[] getGPS() { return GPS; }
        public string getGPSAsString() { return GPS[0] == 0f && GPS[1] == 0f ? "" : string.Format(CultureInfo.InvariantCulture, "{0:f6}, {1:f6}", GPS[0], GPS[1]); }
        public bool isAutomatic() { return Automatic; }
        public void disableAutomatic() { Automatic = false; }
        public string getLocation() { return Highway + ", " + PosMain + "," + PosSub.ToString("000"); }
        /// <summary>The place as one number for sorting: main * 100000 + sub.</summary>
        public long getLocationToCompare() { return PosMain * 100000L + PosSub; }
        public string getLocationID() { return Highway.Trim() + "|" + PosMain + "|" + PosSub + "|" + Axis; }
    }

    /// <summary>One measurement of the device: a measuring procedure with its time, depth and errors.</summary>
    public class T3DataSet : T3MeasProc
    {
        private int ID;
        private DateTime MeasTime;
        private UInt16 Depth; // 0.1 mm
        private byte ErrorCode;
        private UInt16 Offset;
        private byte MultMeasNo;

        public T3DataSet(T3MeasProc MP, DateTime InMeasTime, UInt16 InDepth, byte InErrorCode, UInt16 InOffset, bool InAutomatic)
            : base(MP)
        {
            MeasTime = InMeasTime;
            Depth = InDepth;
            ErrorCode = InErrorCode;
            Offset = InOffset;
            Automatic = InAutomatic;
        }

        public int getID() { return ID; }
        public void setID(int InID) { ID = InID; }
        public DateTime getMeasTime() { return MeasTime; }
        public string getDate() { return MeasTime.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture); }
        public string getClockTime() { return MeasTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture); }
        /// <summary>Depth in mm, the offset added.</summary>
        public double getDepth() { return (Depth + Offset) / 10.0; }
        public double getDepthInMM() { return getDepth(); }
        public UInt16 getRawDepth() { return Depth; }
        public string getDepthAsString() { return (getDepth() / 10).ToString("f1", CultureInfo.InvariantCulture); }
        public byte getErrorCode() { return ErrorCode; }
        public UInt16 getOffset() { return Offset; }
        public void setOffset(UInt16 InOffset) { Offset = InOffset; }
        /// <summary>Number of the measurement in a series at one place (0 for a single one).</summary>
        public byte getMultMeas() { return MultMeasNo; }
        public void setMultMeas(byte InMultMeasNo) { MultMeasNo = InMultMeasNo; }
        public string getToolTip(int Language)
        {
            int old = currLanguage;
            currLanguage = Language;
            string tip = getLocation() + "\n" + getDate() + " " + getClockTime() + "\n" + getLayer() + ": " + getDepthAsString() + " cm";
            currLanguage = old;
            return tip;
        }
    }

    /// <summary>The transient recorder of one measurement: 200 records of 24 channels.</summary>
    public class T3RawData
    {
        private T3DataSet DataSet;
        private byte U1Point, U2Point, CounterTooFast, DetectedRefl, DetectedLayer, Distance;
        private UInt16[,] Data;
        private int Max;

        public T3RawData(T3DataSet InDataSet, byte InU1Point, byte InU2Point, byte InCounterTooFast, byte InDetectedRefl, byte InDetectedLayer, byte InDistance, UInt16[,] InData, int InMax)
        {
            DataSet = InDataSet;
            U1Point = InU1Point;
            U2Point = InU2Point;
            CounterTooFast = InCounterTooFast;
            DetectedRefl = InDetectedRefl;
            DetectedLayer = InDetectedLayer;
            Distance = InDistance;
            Data = InData;
            Max = InMax;
        }

        public T3DataSet getDataSet() { return DataSet; }
        public DateTime getMeasTime() { return DataSet.getMeasTime(); }
        public byte getU1Point() { return U1Point; }
        public byte getU2Point() { return U2Point; }
        public byte getCounterTooFast() { return CounterTooFast; }
        public byte getDetectedRefl() { return DetectedRefl; }
        public byte getDetectedLayer() { return DetectedLayer; }
        public byte getDistance() { return Distance; }
        public UInt16[,] getData() { return Data; }
        public int getMax() { return Max; }
    }

    /// <summary>The repeated measurements of one layer at one station.</summary>
    public class MultMeas
    {
        /// <summary>Repeated depths further apart than this (mm) count as a deviation.</summary>
        public const double MaxDeviation = 5.0;
        private List<T3DataSet> DataSets = new List<T3DataSet>();

        public MultMeas(T3DataSet First)
        {
            DataSets.Add(First);
        }

        public void addDataSet(T3DataSet DS) { DataSets.Add(DS); }
        public List<T3DataSet> getAllDataSets() { return DataSets; }
        public T3DataSet getLastDataSet() { return DataSets[DataSets.Count - 1]; }

        /// <summary>Depth in mm: the average of all measurements (Average) or the last one. With Check, a spread over MaxDeviation sets Deviation.</summary>
        public double getDepth(bool Average, bool Check, ref bool Deviation)
        {
            double min = double.MaxValue, max = double.MinValue, sum = 0;
            foreach (T3DataSet ds in DataSets)
            {
                min = Math.Min(min, ds.getDepth());
                max = Math.Max(max, ds.getDepth());
                sum += ds.getDepth();
            }
            if (Check && max - min > MaxDeviation) Deviation = true;
            return Average ? sum / DataSets.Count : getLastDataSet().getDepth();
        }
    }

    /// <summary>All data sets measured at one place and axis, by layer (1 to 7).</summary>
    public class Station
    {
        private string LocationID;
        private T3DataSet First;
        private MultMeas[] Layers = new MultMeas[8];

        public Station(T3DataSet DS)
        {
            LocationID = DS.getLocationID();
            First = DS;
            addDataSet(DS);
        }

        public string locationID() { return LocationID; }
        public string getStationID() { return First.getPosMain() + "," + First.getPosSub().ToString("000"); }
        public string getHighway() { return First.getHighway(); }
        public Int16 getPosMain() { return First.getPosMain(); }
        public Int16 getPosSub() { return First.getPosSub(); }
        public string getAxis() { return First.getAxis(); }

        public void addDataSet(T3DataSet DS)
        {
            int l = DS.getLayerByte();
            if (Layers[l] == null) Layers[l] = new MultMeas(DS);
            else Layers[l].addDataSet(DS);
        }

        public MultMeas getMultMeas(int Layer) { return Layer > 0 && Layer < Layers.Length ? Layers[Layer] : null; }

        public List<T3DataSet> getAllDataSets()
        {
            List<T3DataSet> all = new List<T3DataSet>();
            foreach (MultMeas mm in Layers)
                if (mm != null) all.AddRange(mm.getAllDataSets());
            return all;
        }

        public bool containsDTLayer() { return Layers[6] != null; }
        public bool containsDBorBorBTorDBTLayer() { return Layers[2] != null || Layers[3] != null || Layers[4] != null || Layers[7] != null; }
    }
}
