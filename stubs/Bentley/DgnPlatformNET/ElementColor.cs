// Stand-in for the host's element colour (Bentley.DgnPlatformNET.ElementColor): an index into the stand-in's colour
// table. The host reads a design file's own table; the stand-in has one fixed table: the eight basic colours at 0-7
// (white, blue, green, red, yellow, violet, orange, grey) and a hue ramp over the other indexes.
using System;

namespace Bentley.DgnPlatformNET
{
    public class ElementColor
    {
        public ElementColor(uint colorIndex, DgnModel model)
        {
            if (colorIndex > 255) throw new ArgumentOutOfRangeException(nameof(colorIndex));
            Index = colorIndex;
            System.Drawing.Color c = TableColor(colorIndex);
            Red = c.R;
            Green = c.G;
            Blue = c.B;
        }

        public uint Index { get; }
        public byte Red { get; }
        public byte Green { get; }
        public byte Blue { get; }

        public override string ToString()
        {
            return Index.ToString();
        }

        private static System.Drawing.Color TableColor(uint index)
        {
            System.Drawing.Color[] basic =
            {
                System.Drawing.Color.FromArgb(255, 255, 255), System.Drawing.Color.FromArgb(0, 0, 255),
                System.Drawing.Color.FromArgb(0, 255, 0), System.Drawing.Color.FromArgb(255, 0, 0),
                System.Drawing.Color.FromArgb(255, 255, 0), System.Drawing.Color.FromArgb(255, 0, 255),
                System.Drawing.Color.FromArgb(255, 127, 0), System.Drawing.Color.FromArgb(192, 192, 192),
            };
            if (index < basic.Length) return basic[index];
            // The ramp: hue steps around the wheel, brightness falling every 31 indexes.
            double hue = (index - 8) % 31 / 31.0 * 6.0;
            double value = 1.0 - (index - 8) / 31 * 0.1;
            int sector = (int)hue;
            double f = hue - sector;
            byte v = (byte)(255 * value), p = 0, q = (byte)(255 * value * (1 - f)), t = (byte)(255 * value * f);
            switch (sector)
            {
                case 0: return System.Drawing.Color.FromArgb(v, t, p);
                case 1: return System.Drawing.Color.FromArgb(q, v, p);
                case 2: return System.Drawing.Color.FromArgb(p, v, t);
                case 3: return System.Drawing.Color.FromArgb(p, q, v);
                case 4: return System.Drawing.Color.FromArgb(t, p, v);
                default: return System.Drawing.Color.FromArgb(v, p, q);
            }
        }
    }
}
