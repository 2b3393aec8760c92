// Stand-in for the C1.C1PrintDocument library (not available here): lengths and their units.
using System;
using System.Collections;
using System.Globalization;

namespace C1.C1PrintDocument
{
    public enum UnitTypeEnum
    {
        Pixels = 1, Pixel = 1, Points = 2, Point = 2, Inch = 3, Inches = 3, Mm = 4, Percent = 7, Twips = 9, Twip = 9
    }

    public class UnitBase
    {
        public bool DefaultType { get; set; }
    }

    /// <summary>A length: a value and its unit; strings such as "1440tw", ".5in", "12pt", "20%".</summary>
    [Serializable]
    public class Unit : UnitBase
    {
        public Unit() { Type = UnitTypeEnum.Twips; }
        public Unit(double value, UnitTypeEnum type) { Value = value; Type = type; }
        public Unit(string unitValue, UnitTypeEnum defaultType) { Type = defaultType; UnitValue = unitValue; }

        public UnitTypeEnum Type { get; set; }
        public double Value { get; set; }

        static readonly string[] Suffixes = { "tw", "pt", "in", "mm", "cm", "px", "%" };

        public string UnitValue
        {
            get { return Value.ToString(CultureInfo.InvariantCulture) + Suffix(Type); }
            set
            {
                string s = (value ?? "").Trim().ToLowerInvariant();
                foreach (string suffix in Suffixes)
                {
                    if (s.EndsWith(suffix))
                    {
                        s = s.Substring(0, s.Length - suffix.Length).Trim();
                        double v = s.Length == 0 ? 0 : double.Parse(s, CultureInfo.InvariantCulture);
                        if (suffix == "cm") { Type = UnitTypeEnum.Mm; v *= 10; }
                        else Type = Parse(suffix);
                        Value = v;
                        return;
                    }
                }
                Value = s.Length == 0 ? 0 : double.Parse(s, CultureInfo.InvariantCulture);
            }
        }

        /// <summary>This length in another unit.</summary>
        public double this[UnitTypeEnum type] { get { return ConvertUnit(Value, Type, type); } }

        public double ConvertUnit(double value, UnitTypeEnum from, UnitTypeEnum to)
        {
            return value * PointsPer(from) / PointsPer(to);
        }

        public override string ToString() { return UnitValue; }

        internal static double PointsPer(UnitTypeEnum type)
        {
            switch (type)
            {
                case UnitTypeEnum.Pixels: return 72.0 / 96.0;
                case UnitTypeEnum.Inch: return 72.0;
                case UnitTypeEnum.Mm: return 72.0 / 25.4;
                case UnitTypeEnum.Twips: return 1.0 / 20.0;
                case UnitTypeEnum.Percent: return 1.0; // a share of a basis, see ToPoints
                default: return 1.0;
            }
        }

        /// <summary>Points, a percentage taken of <paramref name="basis"/> points.</summary>
        internal double ToPoints(double basis)
        {
            return Type == UnitTypeEnum.Percent ? basis * Value / 100.0 : Value * PointsPer(Type);
        }

        static string Suffix(UnitTypeEnum t)
        {
            switch (t)
            {
                case UnitTypeEnum.Pixels: return "px";
                case UnitTypeEnum.Points: return "pt";
                case UnitTypeEnum.Inch: return "in";
                case UnitTypeEnum.Mm: return "mm";
                case UnitTypeEnum.Percent: return "%";
                default: return "tw";
            }
        }

        static UnitTypeEnum Parse(string suffix)
        {
            switch (suffix)
            {
                case "px": return UnitTypeEnum.Pixels;
                case "pt": return UnitTypeEnum.Points;
                case "in": return UnitTypeEnum.Inch;
                case "mm": return UnitTypeEnum.Mm;
                case "%": return UnitTypeEnum.Percent;
                default: return UnitTypeEnum.Twips;
            }
        }
    }

    [Serializable]
    public class UnitPoint
    {
        public UnitPoint() { XUnit = new Unit(); YUnit = new Unit(); }
        public UnitPoint(double x, double y, UnitTypeEnum type) { XUnit = new Unit(x, type); YUnit = new Unit(y, type); }
        public Unit XUnit { get; set; }
        public Unit YUnit { get; set; }
        public double X { get { return XUnit.Value; } set { XUnit.Value = value; } }
        public double Y { get { return YUnit.Value; } set { YUnit.Value = value; } }
    }

    [Serializable]
    public class UnitPointCollection : CollectionBase
    {
        public int Add(UnitPoint point) { return List.Add(point); }
        public void AssignFrom(UnitPointCollection other)
        {
            Clear();
            foreach (UnitPoint p in other) List.Add(p);
        }
    }
}

namespace C1.C1PrintDocument.DocEngine.Src
{
    public static class LengthUnit
    {
        public enum Units { Inch, Pixel, Inch0_01, Twips }

        public static float Convert(float value, Units from, Units to)
        {
            return (float)(value * InchesPer(from) / InchesPer(to));
        }

        static double InchesPer(Units u)
        {
            switch (u)
            {
                case Units.Pixel: return 1 / 96.0;
                case Units.Inch0_01: return 0.01;
                case Units.Twips: return 1 / 1440.0;
                default: return 1;
            }
        }
    }
}
