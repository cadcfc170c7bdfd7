// Stand-in for Autodesk.AutoCAD.Colors.Color: an entity or layer colour, given by layer, by block, by index
// (1-255) or as red/green/blue. The stand-in's index palette: 1-7 red, yellow, green, cyan, blue, magenta,
// white; 8 and 9 greys; 10-249 hues in steps of 15 degrees with five shades; 250-255 greys.
using System;
using System.Globalization;

namespace Autodesk.AutoCAD.Colors
{
    public sealed class Color
    {
        private Color(ColorMethod method, short index, byte r, byte g, byte b)
        {
            ColorMethod = method; ColorIndex = index; Red = r; Green = g; Blue = b;
        }

        /// <summary>A colour given by nothing yet (ColorMethod None).</summary>
        public Color() : this(ColorMethod.None, 0, 0, 0, 0) { }

        public ColorMethod ColorMethod { get; }
        public short ColorIndex { get; }
        public byte Red { get; }
        public byte Green { get; }
        public byte Blue { get; }

        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        public bool IsByBlock => ColorMethod == ColorMethod.ByBlock;
        public bool IsByAci => ColorMethod == ColorMethod.ByAci;
        public bool IsByColor => ColorMethod == ColorMethod.ByColor;

        /// <summary>The red/green/blue value; by-layer and by-block colours show as white.</summary>
        public System.Drawing.Color ColorValue => System.Drawing.Color.FromArgb(Red, Green, Blue);

        public static Color FromColorIndex(ColorMethod colorMethod, short colorIndex)
        {
            if (colorMethod == ColorMethod.ByLayer || colorIndex == 256) return new Color(ColorMethod.ByLayer, 256, 255, 255, 255);
            if (colorMethod == ColorMethod.ByBlock || colorIndex == 0) return new Color(ColorMethod.ByBlock, 0, 255, 255, 255);
            if (colorIndex < 0 || colorIndex > 256) throw new ArgumentOutOfRangeException(nameof(colorIndex));
            var c = IndexToRgb(colorIndex);
            return new Color(ColorMethod.ByAci, colorIndex, c.R, c.G, c.B);
        }

        /// <summary>A colour of a colour book: the stand-in has no colour books, so none is found.</summary>
        public static Color FromNames(string colorName, string bookName)
            => throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput, "eInvalidInput: no colour book " + bookName + " (" + colorName + ")");

        public static Color FromRgb(byte red, byte green, byte blue) => new Color(ColorMethod.ByColor, 256, red, green, blue);

        public static Color FromColor(System.Drawing.Color c) => FromRgb(c.R, c.G, c.B);

        private static System.Drawing.Color IndexToRgb(short i)
        {
            switch (i)
            {
                case 1: return System.Drawing.Color.FromArgb(255, 0, 0);
                case 2: return System.Drawing.Color.FromArgb(255, 255, 0);
                case 3: return System.Drawing.Color.FromArgb(0, 255, 0);
                case 4: return System.Drawing.Color.FromArgb(0, 255, 255);
                case 5: return System.Drawing.Color.FromArgb(0, 0, 255);
                case 6: return System.Drawing.Color.FromArgb(255, 0, 255);
                case 7: return System.Drawing.Color.FromArgb(255, 255, 255);
                case 8: return System.Drawing.Color.FromArgb(128, 128, 128);
                case 9: return System.Drawing.Color.FromArgb(192, 192, 192);
            }
            // Greys run 51 + 40 steps, so index 255 gives 251,251,251 here, whereas AutoCAD's
            // index 255 is pure white (255,255,255).
            if (i >= 250)
            {
                int v = 51 + (i - 250) * 40;
                return System.Drawing.Color.FromArgb(v, v, v);
            }
            // The hue, shade and paleness come from a formula, so the RGB values of indexes 10-249
            // can differ from AutoCAD's fixed palette. For example, index 12 gives hue 0, shade 1,
            // full saturation and value 0.825, which makes 210,0,0.
            double hue = ((i - 10) / 10) * 15.0;
            int shade = (i % 10) / 2;           // 0 brightest .. 4 darkest
            bool pale = (i % 2) == 1;           // odd indexes are paler
            double value = 1.0 - shade * 0.175;
            double sat = pale ? 0.5 : 1.0;
            return FromHsv(hue, sat, value);
        }

        private static System.Drawing.Color FromHsv(double h, double s, double v)
        {
            double c = v * s, x = c * (1 - Math.Abs((h / 60.0) % 2 - 1)), m = v - c;
            double r = 0, g = 0, b = 0;
            if (h < 60) { r = c; g = x; } else if (h < 120) { r = x; g = c; } else if (h < 180) { g = c; b = x; }
            else if (h < 240) { g = x; b = c; } else if (h < 300) { r = x; b = c; } else { r = c; b = x; }
            return System.Drawing.Color.FromArgb((int)Math.Round((r + m) * 255), (int)Math.Round((g + m) * 255), (int)Math.Round((b + m) * 255));
        }

        /// <summary>"BYLAYER", "BYBLOCK", the index, or "r,g,b": the form the stand-in writes and reads back.</summary>
        public override string ToString()
        {
            if (IsByLayer) return "BYLAYER";
            if (IsByBlock) return "BYBLOCK";
            if (IsByAci) return ColorIndex.ToString(CultureInfo.InvariantCulture);
            return Red + "," + Green + "," + Blue;
        }

        /// <summary>Reads the forms ToString writes (case-insensitive names).</summary>
        public static Color Parse(string text)
        {
            text = (text ?? "").Trim();
            if (text.Equals("BYLAYER", StringComparison.OrdinalIgnoreCase)) return FromColorIndex(ColorMethod.ByLayer, 256);
            if (text.Equals("BYBLOCK", StringComparison.OrdinalIgnoreCase)) return FromColorIndex(ColorMethod.ByBlock, 0);
            var parts = text.Split(',');
            if (parts.Length == 3)
                return FromRgb(byte.Parse(parts[0].Trim()), byte.Parse(parts[1].Trim()), byte.Parse(parts[2].Trim()));
            return FromColorIndex(ColorMethod.ByAci, short.Parse(text, CultureInfo.InvariantCulture));
        }

        public override bool Equals(object obj) =>
            obj is Color c && c.ColorMethod == ColorMethod && c.ColorIndex == ColorIndex && c.Red == Red && c.Green == Green && c.Blue == Blue;
        public override int GetHashCode() => ((int)ColorMethod << 24) ^ (ColorIndex << 16) ^ (Red << 8) ^ Green ^ (Blue << 4);
    }
}
