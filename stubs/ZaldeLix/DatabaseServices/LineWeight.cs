// Stand-in for the CAD host's managed API: line weights and their display names.
using System;
using System.ComponentModel;
using System.Globalization;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum LineWeight
    {
        ByLineWeightDefault = -3,
        ByBlock = -2,
        ByLayer = -1,
        LineWeight000 = 0,
        LineWeight005 = 5,
        LineWeight009 = 9,
        LineWeight013 = 13,
        LineWeight015 = 15,
        LineWeight018 = 18,
        LineWeight020 = 20,
        LineWeight025 = 25,
        LineWeight030 = 30,
        LineWeight035 = 35,
        LineWeight040 = 40,
        LineWeight050 = 50,
        LineWeight053 = 53,
        LineWeight060 = 60,
        LineWeight070 = 70,
        LineWeight080 = 80,
        LineWeight090 = 90,
        LineWeight100 = 100,
        LineWeight106 = 106,
        LineWeight120 = 120,
        LineWeight140 = 140,
        LineWeight158 = 158,
        LineWeight200 = 200,
        LineWeight211 = 211,
    }

    // Shows a line weight as its name ("ByLayer", "Default") or its width in millimetres ("0.25 mm").
    public partial class LineWeightConverter : TypeConverter
    {
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(string) || base.CanConvertTo(context, destinationType);
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is LineWeight)
            {
                LineWeight lw = (LineWeight)value;
                switch (lw)
                {
                    case LineWeight.ByLineWeightDefault: return "Default";
                    case LineWeight.ByBlock: return "ByBlock";
                    case LineWeight.ByLayer: return "ByLayer";
                    default: return ((int)lw / 100.0).ToString("0.00", culture ?? CultureInfo.CurrentCulture) + " mm";
                }
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string s = value as string;
            if (s != null)
            {
                s = s.Trim();
                if (s.Equals("Default", StringComparison.OrdinalIgnoreCase)) return LineWeight.ByLineWeightDefault;
                if (s.Equals("ByBlock", StringComparison.OrdinalIgnoreCase)) return LineWeight.ByBlock;
                if (s.Equals("ByLayer", StringComparison.OrdinalIgnoreCase)) return LineWeight.ByLayer;
                if (s.EndsWith("mm", StringComparison.OrdinalIgnoreCase))
                    s = s.Substring(0, s.Length - 2).Trim();
                return (LineWeight)(int)Math.Round(double.Parse(s, culture ?? CultureInfo.CurrentCulture) * 100);
            }
            return base.ConvertFrom(context, culture, value);
        }
    }
}
