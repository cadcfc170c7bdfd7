using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Color type converter
    /// </summary>
    public class TransparentColorConverter : TypeConverter
        {
        /// <summary>
        /// Determine if it's possible to convert the input value type to TransparentColor
        /// </summary>
        /// <param name="context">Additional context info</param>
        /// <param name="sourceType">Input value type</param>
        /// <returns>True - if conversion from the supplied sourceType to TransparentColor is possible</returns>
        public override bool CanConvertFrom ( ITypeDescriptorContext context, System.Type sourceType )
            {
            if ( sourceType == typeof ( System.Drawing.Color ) )
                {
                return true;
                }
            else if ( sourceType == typeof ( System.String ) )
                {
                return true;
                }
            else if ( sourceType == typeof ( uint ) )
                {
                return true;
                }
            else
                {
                return base.CanConvertFrom ( context, sourceType );
                }
            }

        /// <summary>
        /// Determines if it's possible to convert TransparentColor to destination type
        /// </summary>
        /// <param name="context">Input context info</param>
        /// <param name="destinationType">Input destination type</param>
        /// <returns>True - if conversion from TransparentColor possible</returns>
        public override bool CanConvertTo ( ITypeDescriptorContext context, System.Type destinationType )
            {
            if ( destinationType == typeof ( System.Drawing.Color ) )
                {
                return true;
                }
            
            if ( destinationType == typeof ( string ) )
                {
                return true;
                }

            if ( destinationType == typeof ( uint ) )
                {
                return true;
                }

            return base.CanConvertTo ( context, destinationType );
            }

        /// <summary>
        /// Convert the input value (sourceType) to the current type
        /// </summary>
        /// <param name="context">Additional context info</param>
        /// <param name="culture">Culture info</param>
        /// <param name="value">Input value</param>
        /// <returns>Converted TransparentColor</returns>
        public override object ConvertFrom ( ITypeDescriptorContext context, CultureInfo culture, object value )
            {
            // A null value fails here before the base converter could handle it.
            Type sourceType = value.GetType ();
            if ( sourceType == typeof ( System.Drawing.Color ) )
                {
                return TransparentColor.FromArgb ( ( Color ) value );
                }
            else if ( sourceType == typeof ( uint ) )
                {
                return TransparentColor.FromTrgb ( ( uint ) value );
                }
            if( sourceType == typeof(System.String))
                {
                string temp = (string) value;
                // Expects the form written by ConvertTo, such as "[10,20,30]": the first and last
                // characters are dropped as brackets. Fewer than three parts throws; a part that
                // does not parse becomes 0.
                string[] comps = temp.Substring ( 1, temp.Length - 2 ).Split ( new char[] { ',' } );
                byte R; if( !byte.TryParse(comps[0], out R))
                    {
                    R = 0;
                    }
                byte G; if( !byte.TryParse(comps[1], out G))
                    {
                    G = 0;
                    }
                byte B; if( !byte.TryParse(comps[2], out B))
                    {
                    B = 0;
                    }
                // The text form has no transparency, so a parsed colour is always opaque.
                return TransparentColor.FromRgb ( R, G, B);
                }
            else
                {
                return base.ConvertFrom ( context, culture, value );
                }
            }

        /// <summary>
        /// Convert the input value to the destination type
        /// </summary>
        /// <param name="context">Context info</param>
        /// <param name="culture">Culture info</param>
        /// <param name="value">Input value</param>
        /// <param name="destinationType">Input destination type</param>
        /// <returns>Converted value</returns>
        public override object ConvertTo ( ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType )
            {
            // The value must be a TransparentColor; other types throw on the cast before the base
            // converter is tried.
            TransparentColor color = (TransparentColor) value;
            if ( destinationType == typeof ( System.Drawing.Color ) )
                {
                return color.AsArgb;
                }
            if ( destinationType == typeof ( System.String ) )
                {
                // Writes only R, G and B, so a round trip through text loses transparency.
                return string.Format ( "[{0},{1},{2}]", color.R, color.G, color.B );
                }
            if ( destinationType == typeof ( uint ) )
                {
                return color.ToTrgb ();
                }
            return base.ConvertTo ( context, culture, value, destinationType );
            }
        }
    }
