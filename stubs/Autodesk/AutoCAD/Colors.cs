// Stand-in for the AutoCAD / Civil 3D API (Autodesk.AutoCAD.Colors): written from what the project calls.
using System;
using System.Globalization;

namespace Autodesk.AutoCAD.Colors
{
    public enum ColorMethod : byte
    {
        ByBlock = 192,
        ByLayer = 193,
        ByColor = 194,
        ByAci = 195,
        ByPen = 196,
        Foreground = 197,
        None = 200,
    }

    /// <summary>A colour: by layer, by block, an index of the 255-colour palette, or true colour.</summary>
    public sealed partial class Color
    {
        private static readonly System.Drawing.Color[] Basic =
        {
            System.Drawing.Color.Black, System.Drawing.Color.FromArgb(255, 0, 0), System.Drawing.Color.FromArgb(255, 255, 0),
            System.Drawing.Color.FromArgb(0, 255, 0), System.Drawing.Color.FromArgb(0, 255, 255), System.Drawing.Color.FromArgb(0, 0, 255),
            System.Drawing.Color.FromArgb(255, 0, 255), System.Drawing.Color.FromArgb(255, 255, 255), System.Drawing.Color.FromArgb(128, 128, 128),
            System.Drawing.Color.FromArgb(192, 192, 192),
        };

        private Color(ColorMethod method, short index, byte r, byte g, byte b)
        {
            ColorMethod = method; ColorIndex = index; Red = r; Green = g; Blue = b;
        }

        public ColorMethod ColorMethod { get; }
        public short ColorIndex { get; }
        public byte Red { get; }
        public byte Green { get; }
        public byte Blue { get; }
        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        public bool IsByBlock => ColorMethod == ColorMethod.ByBlock;
        public bool IsByAci => ColorMethod == ColorMethod.ByAci;

        /// <summary>The colour as RGB: palette indexes 1-9 as their basic colours, other indexes as a grey ramp.</summary>
        public System.Drawing.Color ColorValue
        {
            get
            {
                if (ColorMethod == ColorMethod.ByColor) return System.Drawing.Color.FromArgb(Red, Green, Blue);
                if (ColorMethod == ColorMethod.ByAci && ColorIndex > 0 && ColorIndex < Basic.Length) return Basic[ColorIndex];
                // Indexes 10 to 255 give a grey of that value here, whereas AutoCAD maps every
                // palette index to its own colour.
                if (ColorMethod == ColorMethod.ByAci) return System.Drawing.Color.FromArgb(ColorIndex, ColorIndex, ColorIndex);
                return System.Drawing.Color.FromArgb(255, 255, 255);
            }
        }

        /// <summary>ByLayer and ByBlock take their fixed indexes 256 and 0; ByAci keeps the index given.</summary>
        public static Color FromColorIndex(ColorMethod colorMethod, short colorIndex)
        {
            if (colorMethod == ColorMethod.ByLayer) colorIndex = 256;
            else if (colorMethod == ColorMethod.ByBlock) colorIndex = 0;
            return new Color(colorMethod, colorIndex, 0, 0, 0);
        }

        public static Color FromRgb(byte red, byte green, byte blue) => new Color(ColorMethod.ByColor, -1, red, green, blue);

        public static Color FromColor(System.Drawing.Color c) => FromRgb(c.R, c.G, c.B);

        public override string ToString()
        {
            switch (ColorMethod)
            {
                case ColorMethod.ByLayer: return "BYLAYER";
                case ColorMethod.ByBlock: return "BYBLOCK";
                case ColorMethod.ByColor: return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", Red, Green, Blue);
                default: return ColorIndex.ToString(CultureInfo.InvariantCulture);
            }
        }

        /// <summary>Reads the form that ToString writes (the drawing file keeps colours so).</summary>
        public static Color Parse(string text)
        {
            text = (text ?? "").Trim();
            if (text.Equals("BYLAYER", StringComparison.OrdinalIgnoreCase) || text.Length == 0) return FromColorIndex(ColorMethod.ByLayer, 256);
            if (text.Equals("BYBLOCK", StringComparison.OrdinalIgnoreCase)) return FromColorIndex(ColorMethod.ByBlock, 0);
            var parts = text.Split(',');
            if (parts.Length == 3)
                return FromRgb(byte.Parse(parts[0], CultureInfo.InvariantCulture), byte.Parse(parts[1], CultureInfo.InvariantCulture), byte.Parse(parts[2], CultureInfo.InvariantCulture));
            return FromColorIndex(ColorMethod.ByAci, short.Parse(text, CultureInfo.InvariantCulture));
        }

        public override bool Equals(object obj) => obj is Color c && c.ToString() == ToString();
        public override int GetHashCode() => ToString().GetHashCode();
    }
}
