// Stand-in for the CAD host's managed API: entity colours (by layer, by block, index or true colour).
using System;

namespace EvnoTec.ZaldeLix.Colors
{
    public enum ColorMethod
    {
        ByLayer = 192,
        ByBlock = 193,
        ByColor = 194,
        ByAci = 195,
        Foreground = 197,
        None = 200,
    }

    [Serializable]
    public sealed partial class Color
    {
        private readonly ColorMethod m_method;
        private readonly short m_index;
        private readonly byte m_r, m_g, m_b;

        private Color(ColorMethod method, short index, byte r, byte g, byte b)
        {
            m_method = method;
            m_index = index;
            m_r = r;
            m_g = g;
            m_b = b;
        }

        public static Color FromColorIndex(ColorMethod method, short index)
        {
            switch (method)
            {
                case ColorMethod.ByLayer: index = 256; break;
                case ColorMethod.ByBlock: index = 0; break;
                case ColorMethod.Foreground: index = 7; break;
                case ColorMethod.None: index = 257; break;
                case ColorMethod.ByAci:
                    if (index == 0) method = ColorMethod.ByBlock;
                    else if (index == 256) method = ColorMethod.ByLayer;
                    else if (index < 0 || index > 256) throw new ArgumentOutOfRangeException("index");
                    break;
            }
            System.Drawing.Color c = AciToRgb(index);
            return new Color(method, index, c.R, c.G, c.B);
        }

        public static Color FromRgb(byte red, byte green, byte blue)
        {
            return new Color(ColorMethod.ByColor, -1, red, green, blue);
        }

        // ACI number; for a true colour the nearest index.
        public short ColorIndex
        {
            get { return m_method == ColorMethod.ByColor ? NearestAci(m_r, m_g, m_b) : m_index; }
        }

        public System.Drawing.Color ColorValue
        {
            get { return System.Drawing.Color.FromArgb(255, m_r, m_g, m_b); }
        }

        public bool IsByAci { get { return m_method == ColorMethod.ByAci; } }
        public bool IsByLayer { get { return m_method == ColorMethod.ByLayer; } }
        public bool IsByBlock { get { return m_method == ColorMethod.ByBlock; } }

        private static readonly string[] s_names = { "", "red", "yellow", "green", "cyan", "blue", "magenta", "white" };

        public string ColorNameForDisplay
        {
            get
            {
                switch (m_method)
                {
                    case ColorMethod.ByLayer: return "ByLayer";
                    case ColorMethod.ByBlock: return "ByBlock";
                    case ColorMethod.None: return "None";
                    case ColorMethod.ByColor: return string.Format("{0},{1},{2}", m_r, m_g, m_b);
                    default: return m_index >= 1 && m_index <= 7 ? s_names[m_index] : m_index.ToString();
                }
            }
        }

        public override string ToString()
        {
            switch (m_method)
            {
                case ColorMethod.ByLayer: return "BYLAYER";
                case ColorMethod.ByBlock: return "BYBLOCK";
                case ColorMethod.ByColor: return string.Format("{0},{1},{2}", m_r, m_g, m_b);
                default: return m_index.ToString();
            }
        }

        public override bool Equals(object obj)
        {
            Color c = obj as Color;
            return c != null && c.m_method == m_method && c.m_index == m_index && c.m_r == m_r && c.m_g == m_g && c.m_b == m_b;
        }

        public override int GetHashCode()
        {
            return ((int)m_method << 24) ^ (m_index << 16) ^ (m_r << 8) ^ m_g ^ (m_b << 4);
        }

        public static bool operator ==(Color a, Color b) { return ReferenceEquals(a, null) ? ReferenceEquals(b, null) : a.Equals(b); }
        public static bool operator !=(Color a, Color b) { return !(a == b); }

        // The standard 256-entry index palette: 1-9 named colours, 10-249 by hue in 15-degree steps
        // (five shades, full and half saturation), 250-255 greys.
        internal static System.Drawing.Color AciToRgb(int index)
        {
            switch (index)
            {
                case 1: return System.Drawing.Color.FromArgb(255, 0, 0);
                case 2: return System.Drawing.Color.FromArgb(255, 255, 0);
                case 3: return System.Drawing.Color.FromArgb(0, 255, 0);
                case 4: return System.Drawing.Color.FromArgb(0, 255, 255);
                case 5: return System.Drawing.Color.FromArgb(0, 0, 255);
                case 6: return System.Drawing.Color.FromArgb(255, 0, 255);
                case 8: return System.Drawing.Color.FromArgb(128, 128, 128);
                case 9: return System.Drawing.Color.FromArgb(192, 192, 192);
            }
            if (index >= 10 && index <= 249)
            {
                double hue = (index / 10 - 1) * 15.0;
                int shade = index % 10;
                double[] values = { 255, 165, 127, 76, 38 };
                double v = values[shade / 2];
                double min = shade % 2 == 0 ? 0 : v / 2;
                double r, g, b;
                Hue(hue, v, min, out r, out g, out b);
                return System.Drawing.Color.FromArgb((int)r, (int)g, (int)b);
            }
            if (index >= 250 && index <= 255)
            {
                int[] greys = { 51, 91, 132, 173, 214, 255 };
                return System.Drawing.Color.FromArgb(greys[index - 250], greys[index - 250], greys[index - 250]);
            }
            return System.Drawing.Color.FromArgb(255, 255, 255);
        }

        private static void Hue(double h, double v, double min, out double r, out double g, out double b)
        {
            double f = (h % 60) / 60.0;
            double up = min + (v - min) * f, down = v - (v - min) * f;
            switch ((int)(h / 60))
            {
                case 0: r = v; g = up; b = min; break;
                case 1: r = down; g = v; b = min; break;
                case 2: r = min; g = v; b = up; break;
                case 3: r = min; g = down; b = v; break;
                case 4: r = up; g = min; b = v; break;
                default: r = v; g = min; b = down; break;
            }
        }

        private static short NearestAci(byte r, byte g, byte b)
        {
            short best = 7;
            int bestDist = int.MaxValue;
            for (short i = 1; i <= 255; i++)
            {
                System.Drawing.Color c = AciToRgb(i);
                int d = (c.R - r) * (c.R - r) + (c.G - g) * (c.G - g) + (c.B - b) * (c.B - b);
                if (d < bestDist)
                {
                    bestDist = d;
                    best = i;
                }
            }
            return best;
        }
    }
}
