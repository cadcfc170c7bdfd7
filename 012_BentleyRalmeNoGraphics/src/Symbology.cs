namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Symbology interface
    /// </summary>
    public interface ISymbology
        {
        /// <summary>
        /// Representation of the color
        /// </summary>
        uint Color { get; set; }

        /// <summary>
        /// Weight of the line
        /// 0 = Hairline (no line weight)
        /// </summary>
        uint LineWeight { get; set; }

        /// <summary>
        /// 0-1 - indices to predefined line styles
        /// 2-7 - indices to hardware dependent line styles
        /// </summary>
        int LineStyle { get; set; }
        }

    /// <summary>
    /// class which wraps DisplayParams 
    /// </summary>
    public struct Symbology : ISymbology
        {
        uint m_color;
        uint m_lineWeight;
        int m_lineStyle;

        /// <summary>
        /// Constructors
        /// </summary>
        /// <param name="color">Color</param>
        /// <param name="lineWeight">Line Weight</param>
        /// <param name="lineStyle">Line Style</param>
        public Symbology ( uint color, uint lineWeight, int lineStyle )
            {
            this.m_color = color;
            this.m_lineStyle = lineStyle;
            this.m_lineWeight = lineWeight;
            }

        /// <summary>
        /// Color
        /// </summary>
        public uint Color
            {
            set { this.m_color = value; }
            get { return this.m_color; }
            }

        /// <summary>
        /// Line Weight
        /// </summary>
        public uint LineWeight
            {
            set { this.m_lineWeight = value; }
            get { return this.m_lineWeight; }
            }

        /// <summary>
        /// Line Style
        /// </summary>
        public int LineStyle
            {
            set { this.m_lineStyle = value; }
            get { return this.m_lineStyle; }
            }
        }
    }
