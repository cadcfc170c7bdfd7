using System;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Level information to support Level Symbology Overrides on elements
    /// </summary>
    public interface ILevelSymbology
        {
        /// <summary>
        /// Level's name
        /// </summary>
        string Level { get; set; }

        /// <summary>
        /// Level based display params
        /// </summary>
        ISymbology Symbology { get; }
        }

    /// <summary>
    /// Level Information representation
    /// This struct is used in methods calls to GraphicsStream
    /// and to manipulate the ElementDisplayParams on Level Symbology 
    /// Overrides on elements
    /// </summary>
    public struct LevelSymbology : ILevelSymbology
        {
        private string m_level;
        private Symbology m_symbology;

        /// <summary>
        /// Encode LineStyle name to the used by ECSchema
        /// The following algorithm is used:
        /// - Just add the prefix to the style name 
        /// </summary>
        /// <param name="lineStyle">LineStyle name - not null</param>
        /// <param name="isNumeric">True - if the style name is calculate as the numerical display style id</param>
        /// <returns>Encoded string</returns>
        public static string EncodeLineStyle ( string lineStyle, bool isNumeric )
            {
            // The BNU prefix marks a numeric style id and BNA a named style; DecodeLineStyle
            // reverses this.
            return ( isNumeric ? "BNU:" : "BNA:" ) + lineStyle;
            }

        /// <summary>
        /// Decode LineStyle
        /// This is reverse opearation for EncodeLineStyle
        /// </summary>
        /// <param name="lineStyle">encoded LineStyle name</param>
        /// <param name="isNumeric">Is the LineStyle name should be treated as a numerical value</param>
        /// <returns>Decoded LineStyle name</returns>
        public static string DecodeLineStyle ( string lineStyle, out bool isNumeric )
            {
            isNumeric = false;

            // The default is the input unchanged, returned when no known prefix is found.
            string style = string.Copy ( lineStyle );

            int delimeterPos = lineStyle.IndexOf ( ":" );
            if ( -1 != delimeterPos )
                {
                string prefix = lineStyle.Substring ( 0, delimeterPos );

                delimeterPos++;
                // A prefix with nothing after the colon counts as unknown and the whole input is
                // returned.
                if ( delimeterPos < lineStyle.Length )
                    {
                    style = lineStyle.Substring ( delimeterPos, lineStyle.Length - delimeterPos );

                    if ( string.Compare ( prefix, "BNU" ) == 0 )
                        {
                        isNumeric = true;
                        return style;
                        }
                    else if ( string.Compare ( prefix, "BNA" ) == 0 )
                        {
                        return style;
                        }
                    }
                }
            // Unknown or missing prefixes only fail in debug builds; release builds return the
            // input as it is, with isNumeric false.
            System.Diagnostics.Debug.Fail ( "Unknown lineStyle encode standard: " + lineStyle );
            return lineStyle;
            }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="level">level name</param>
        /// <param name="color">color</param>
        /// <param name="lineWeight">line weight</param>
        /// <param name="lineStyle">line style</param>
        public LevelSymbology ( string level, uint color, uint lineWeight, int lineStyle )
            {
            this.m_level = level;
            this.m_symbology = new Symbology ( color, lineWeight, lineStyle );
            }

        /// <summary>
        /// level's name
        /// </summary>
        public string Level
            {
            set { this.m_level = value; }
            get { return this.m_level; }
            }
        /// <summary>
        /// level based display params
        /// </summary>
        public ISymbology Symbology
            {
            // Fields are copied one by one into the stored struct, so later changes to the source
            // do not reach this value.
            set
                {
                this.m_symbology.Color = value.Color;
                this.m_symbology.LineStyle = value.LineStyle;
                this.m_symbology.LineWeight = value.LineWeight;
                }
            // Symbology is a struct, so the getter returns a boxed copy; setting properties on it
            // does not change this instance.
            get { return this.m_symbology; }
            }
        }
    }
