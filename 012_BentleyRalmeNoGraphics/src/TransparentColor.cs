using System.Drawing;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Color structure wit transparency
    /// </summary>
    public struct TransparentColor
        {
        private byte m_red;
        private byte m_green;
        private byte m_blue;
        private byte m_transparency;

        /// <summary>
        /// Returns color from the current parameters: r,g,b
        /// </summary>
        /// <param name="red">int red</param>
        /// <param name="green">int green</param>
        /// <param name="blue">int blue</param>
        /// <returns>Color</returns>
        static public TransparentColor FromRgb(int red, int green, int blue)
            {
            // Out-of-range parts are clamped, not wrapped: -5 becomes 0 and 300 becomes 255.
            return new TransparentColor { m_blue = limitTo255 (blue), m_green = limitTo255 (green), m_red = limitTo255 (red), m_transparency = 0 };
            }

        /// <summary>
        /// Returns color from the current parameters: r,g,b,t
        /// </summary>
        /// <param name="red">int red</param>
        /// <param name="green">int green</param>
        /// <param name="blue">int blue</param>
        /// <param name="transparency">int transparency</param>
        /// <returns>Color</returns>
        static public TransparentColor FromTrgb(int red, int green, int blue, int transparency)
            {
            return new TransparentColor { m_blue = limitTo255 (blue), m_green = limitTo255 (green), m_red = limitTo255 (red), m_transparency = limitTo255 (transparency) };
            }

        /// <summary>
        /// Returns color from the current parameters: color + transparency
        /// </summary>
        /// <param name="color">TransparentColor color</param>
        /// <param name="transparency">int transparency</param>
        /// <returns></returns>
        static public TransparentColor FromTrgb(TransparentColor color, int transparency)
            {
            return new TransparentColor { m_blue = color.m_blue, m_green = color.m_green, m_red = color.m_red, m_transparency = limitTo255 (transparency) };
            }

        /// <summary>
        /// Returns color from the current parameters: argb + t
        /// </summary>
        /// <param name="color">Color color</param>
        /// <param name="transparency">int transparency</param>
        /// <returns></returns>
        static public TransparentColor FromArgb(Color color, int transparency)
            {
            // The alpha of the System.Drawing colour is ignored; transparency comes only from the
            // argument.
            return new TransparentColor { m_blue = color.B, m_green = color.G, m_red = color.R, m_transparency = limitTo255 (transparency) };
            }

        /// <summary>
        /// Returns color from the current parameters: argb
        /// </summary>
        /// <param name="color">Color color</param>
        /// <returns>TransparentColor</returns>
        static public TransparentColor FromArgb(Color color)
            {
            return new TransparentColor { m_blue = color.B, m_green = color.G, m_red = color.R, m_transparency = 0};
            }

        /// <summary>
        /// Retruns transparent color
        /// </summary>
        /// <param name="color">Color - int value</param>
        /// <returns>TransparentColor</returns>
        static public TransparentColor FromTrgb(uint color)
            {
            TransparentColor rgb = new TransparentColor ();
            // Packed order from low byte up is red, green, blue, transparency. 0x80FF0000 gives
            // blue 255 and transparency 128.
            rgb.m_red = (byte)(color & 0x000000FF);
            rgb.m_green = (byte) ((color & 0x0000FF00) >> 8);
            rgb.m_blue = (byte) ((color & 0x00FF0000) >> 16);
            rgb.m_transparency = (byte) ((color & 0xFF000000) >> 24);
            return rgb;
            }

        /// <summary>
        /// Inverse of FromTrgb(uint): the same layout, so a round trip keeps all four bytes.
        /// </summary>
        public uint ToTrgb ()
            {
            return MakeColorTransparency ((uint) m_blue << 16 | (uint) m_green << 8 | m_red, m_transparency);
            }

        /// <summary>
        /// Transparency component
        /// </summary>
        public byte T { get { return m_transparency; } }

        /// <summary>
        /// Red component
        /// </summary>
        public byte R { get { return m_red; } }

        /// <summary>
        /// Green component
        /// </summary>
        public byte G { get { return m_green; } }

        /// <summary>
        /// Blue component
        /// </summary>
        public byte B { get { return m_blue; } }

        /// <summary>
        /// Returns the System.Drawing.Color
        /// </summary>
        public Color AsArgb
            {
            get
                {
                // The result is always fully opaque; transparency is dropped.
                return Color.FromArgb (R, G, B);
                }
            }

        /// <summary>
        /// Returns the Blue Color
        /// </summary>
        public static TransparentColor Blue
            {
            // Each named colour is built on every read, with transparency 0.
            get { return FromArgb (Color.Blue); }
            }

        /// <summary>
        /// Returns the Cyan Color
        /// </summary>
        public static TransparentColor Cyan
            {
            get { return FromArgb (Color.Cyan); }
            }

        /// <summary>
        /// Returns the Yellow Color
        /// </summary>
        public static TransparentColor Yellow
            {
            get { return FromArgb (Color.Yellow); }
            }

        /// <summary>
        /// Returns the White Color
        /// </summary>
        public static TransparentColor White
            {
            get { return FromArgb (Color.White); }
            }

        /// <summary>
        /// Returns the Green Color
        /// </summary>
        public static TransparentColor Green
            {
            get { return FromArgb (Color.Green); }
            }

        /// <summary>
        /// Returns the Black Color
        /// </summary>
        public static TransparentColor Black
            {
            get { return FromArgb (Color.Black); }
            }

        /// <summary>
        /// Returns the Magenta Color
        /// </summary>
        public static TransparentColor Magenta
            {
            get { return FromArgb (Color.Magenta); }
            }

        /// <summary>
        /// Returns the Orange Color
        /// </summary>
        public static TransparentColor Orange
            {
            get { return FromArgb (Color.Orange); }
            }

        /// <summary>
        /// Returns the Red Color
        /// </summary>
        public static TransparentColor Red
            {
            get { return FromArgb (Color.Red); }
            }

        /// <summary>
        /// Returns the Violet Color
        /// </summary>
        public static TransparentColor Violet
            {
            get { return FromArgb (Color.Violet); }
            }

        /// <summary>
        /// Returns the LightGray Color
        /// </summary>
        public static TransparentColor LightGray
            {
            get { return FromArgb (Color.LightGray); }
            }

        private static uint MakeColorTransparency ( uint color, byte transparency )
            {
            // Only the low 24 bits of the colour are kept, so any transparency already in it is
            // replaced.
            return ( (uint) transparency << 24 ) | ( color & 0x00FFFFFF );
            }

        private static byte limitTo255 (int val)
            {
            if (val < 0)
                {
                return 0;
                }
            else if (val > 255)
                {
                return 255;
                }
            return (byte) val;
            }
        }
    }
