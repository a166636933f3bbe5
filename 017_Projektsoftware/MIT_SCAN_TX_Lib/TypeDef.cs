// The device library of the layer-thickness measuring device (T3): the constants, unit systems and name tables.
using System;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace MIT_SCAN_TX_Lib
{
    /// <summary>Unit systems; each value has the names the settings, the form sheet and the MP creator use.</summary>
    public enum UnitSys
    {
        meter = 0, SIC = 0, Metric = 0,
        kilometer = 1, SII = 1, Decimal_Metric = 1,
        foot = 2, USC = 2, Decimal_USC = 2,
        mile = 3, USI = 3, MilesTenth = 3
    }

    /// <summary>Dimensions a unit system converts.</summary>
    public enum UnitDim { Length, HwMain, HwSub, Amp, Amp1, Amp2 }

    /// <summary>Error bits of a data set.</summary>
    public enum UnitError : byte
    {
        ExterneInterferenz = 0x01, KeinReflektor = 0x02, MaxFalschePos = 0x04, Geschwindigkeit1 = 0x08,
        Geschwindigkeit2 = 0x10, ReferenzTemp = 0x20, FalscherLaufReflektor = 0x40, MaterialQualitaet = 0x80
    }

    /// <summary>Reflector ids, the index into TypeDef.reflectorT3.</summary>
    public enum UnitReflId
    {
        None = 0, Reflector, ReferenceProbe, Base, Double2, ADD3, ADD4, ADD5, ADD6, ADD7,
        Reflector_Sonda, ReferenceProbe_Sonda, Base_Sonda, ADD5_Sonda, Testing200_Sonda, Testing500_Sonda
    }

    public class TypeDef
    {
        public const string t3FileEnding = ".T3";
        public static readonly DateTime minimalDate = DateTime.MinValue;
        public static readonly DateTime maximalDate = DateTime.MaxValue;

        public static readonly string[] reflectorT3 = { "-", "Reflector", "Reference probe", "Base", "Double 2", "ADD 3", "ADD 4", "ADD 5", "ADD 6", "ADD 7",
            "Reflector Sonda", "Reference probe Sonda", "Base Sonda", "ADD 5 Sonda", "Testing 200 Sonda", "Testing 500 Sonda" };

        // Layer index: 1 surface, 2 surface+binder, 3 binder, 4 binder+base, 5 base, 6 surface+base, 7 all three
        public static readonly string[] layerEN = { "-", "Surface", "Surface+Binder", "Binder", "Binder+Base", "Base", "Surface+Base", "Surface+Binder+Base" };
        public static readonly string[] layerDE = { "-", "Deck", "Deck+Binder", "Binder", "Binder+Trag", "Trag", "Deck+Trag", "Deck+Binder+Trag" };
        public static readonly string[] layerLT = { "-", "Dilimo", "Dilimo+Rišamasis", "Rišamasis", "Rišamasis+Pagrindo", "Pagrindo", "Dilimo+Pagrindo", "Dilimo+Rišamasis+Pagrindo" };
        public static readonly string[] layerNL = { "-", "Deklaag", "Deklaag+Tussenlaag", "Tussenlaag", "Tussenlaag+Onderlaag", "Onderlaag", "Deklaag+Onderlaag", "Deklaag+Tussenlaag+Onderlaag" };

        public static readonly string[] axisEN = { "-", "left", "middle", "right" };
        public static readonly string[] axisDE = { "-", "links", "Mitte", "rechts" };
        public static readonly string[] axisLT = { "-", "kairė", "vidurys", "dešinė" };
        public static readonly string[] axisNL = { "-", "links", "midden", "rechts" };
        public static readonly string[] axisShortEN = { "-", "L", "M", "R" };
        public static readonly string[] axisShortDE = { "-", "L", "M", "R" };
        public static readonly string[] axisShortLT = { "-", "K", "V", "D" };
        public static readonly string[] axisShortNL = { "-", "L", "M", "R" };

        /// <summary>"150%" gives 1.5.</summary>
        public static double percentageToDouble(string Percentage)
        {
            return double.Parse(Percentage.Trim().TrimEnd('%'), CultureInfo.InvariantCulture) / 100;
        }

        public static DialogResult messageBox(string Text, string Caption, MessageBoxButtons Buttons)
        {
            return MessageBox.Show(Text, Caption, Buttons);
        }

        public static T3MeasProc getDummyMP()
        {
            return new T3MeasProc(0, 0, 0, "-", reflectorT3[0], layerEN[0], axisEN[0], new float[2], false);
        }

        /// <summary>Reads one line of the MIT text format that DataHandler.ExportAsMIT writes; the header and broken lines give null.</summary>
        public static T3DataSet getDataSetFromMITFormat(string Line)
        {
            string[] f = Line.Split(';');
            if (f.Length < 10) return null;
            try
            {
                string place = f[3].Trim();
                int colon = place.LastIndexOf(" : ");
                string[] pos = place.Substring(colon + 3).Replace(" km", "").Replace(" m", "").Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                string[] gps = f[8].Trim().Split(',');
                T3MeasProc mp = new T3MeasProc(byte.Parse(f[0].Trim()), short.Parse(pos[0]), short.Parse(pos[1]), place.Substring(0, colon).Trim(),
                    reflectorT3[Math.Max(0, Array.FindIndex(reflectorT3, r => r.Replace(' ', '-') == f[5].Trim()))], layerEN[short.Parse(f[6].Trim())], axisEN[short.Parse(f[7].Trim())],
                    new float[] { float.Parse(gps[0], CultureInfo.InvariantCulture), float.Parse(gps[1], CultureInfo.InvariantCulture) }, false);
                DateTime time = DateTime.ParseExact(f[1].Trim() + " " + f[2].Trim(), "dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture);
                double depth = double.Parse(f[4].Trim().Replace(',', '.'), CultureInfo.InvariantCulture);
                return new T3DataSet(mp, time, (UInt16)Math.Round(depth * 10), byte.Parse(f[9].Trim()), 0, false);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }

    /// <summary>Unit names, factors and decimals of one unit system. Lengths are kept in mm, positions in main and sub units.</summary>
    public class UnitSystem
    {
        public UnitSys indicator;

        public UnitSystem(UnitSys InIndicator)
        {
            indicator = InIndicator;
        }

        /// <summary>Factor: value in mm / 10 * Factor gives the shown unit.</summary>
        public void getUnitParams(UnitDim Dim, ref string Unit, ref float Factor, ref string Format, ref int Decimals)
        {
            string[] names;
            // the form sheet's unit row: Amp1 the thicknesses, Amp2 the stations
            if (Dim == UnitDim.Amp || Dim == UnitDim.Amp1) Dim = UnitDim.Length;
            if (Dim == UnitDim.Amp2) Dim = UnitDim.HwMain;
            switch (Dim)
            {
                case UnitDim.Length:
                    names = new string[] { "mm", "cm", "in", "in" };
                    Factor = new float[] { 10f, 1f, 1f / 2.54f, 1f / 2.54f }[(int)indicator];
                    Decimals = new int[] { 0, 1, 2, 2 }[(int)indicator];
                    break;
                case UnitDim.HwMain:
                    names = new string[] { "km", "km", "*100 ft", "mi" };
                    Factor = 1;
                    Decimals = 0;
                    break;
                default:
                    names = new string[] { "m", "m", "ft", "1/10 mi" };
                    Factor = 1;
                    Decimals = 0;
                    break;
            }
            Unit = names[(int)indicator];
            Format = "f" + Decimals;
        }

        /// <summary>Sub units in one main unit (m in km, ft in 100 ft, tenths in a mile).</summary>
        public int getSubToMainFactor()
        {
            return new int[] { 1000, 1000, 100, 10 }[(int)indicator];
        }
    }

    /// <summary>The licence key of a device number. The key material is not part of this program: every key is refused.</summary>
    public class Crypt
    {
        private static readonly byte[] Secret = Guid.NewGuid().ToByteArray();
        private string DeviceNo;

        public Crypt(string InDeviceNo)
        {
            DeviceNo = InDeviceNo;
        }

        public string GetKey()
        {
            using (HMACSHA256 h = new HMACSHA256(Secret))
            {
                return BitConverter.ToString(h.ComputeHash(Encoding.ASCII.GetBytes(DeviceNo)), 0, 8).Replace("-", "");
            }
        }
    }
}

namespace DALVITIX_SCAN_TX_Lib
{
    /// <summary>The library's older name: the same types.</summary>
    public class TypeDef : MIT_SCAN_TX_Lib.TypeDef { }

    public static class UnitDim
    {
        public const MIT_SCAN_TX_Lib.UnitDim Length = MIT_SCAN_TX_Lib.UnitDim.Length, Amp = MIT_SCAN_TX_Lib.UnitDim.Amp,
            Amp1 = MIT_SCAN_TX_Lib.UnitDim.Amp1, Amp2 = MIT_SCAN_TX_Lib.UnitDim.Amp2;
    }

    /// <summary>Where the form sheet goes.</summary>
    public enum xlout { ToFile, ToPrinter }
}
