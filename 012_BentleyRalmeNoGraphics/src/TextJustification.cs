namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Text justification values.
    /// </summary>
    public enum TextJustification
        {
        /// <summary>
        /// The values are not in name order; the descender values (16, 20, 24) sit outside the
        /// range 0 to 14.
        /// </summary>
        LeftTop = 0,
        LeftCenter = 1,
        LeftBottom = 2,
        LeftDescender = 16,
        LeftMarginTop = 3,
        LeftMarginCenter = 4,
        LeftMarginBottom = 5,
        CenterTop = 6,
        CenterCenter = 7,
        CenterBottom = 8,
        CenterDescender = 20,
        RightTop = 12,
        RightCenter = 13,
        RightBottom = 14,
        RightDescender = 24,
        RightMarginTop = 9,
        RightMarginCenter = 10,
        RightMarginBottom = 11,
        /// <summary>
        /// 127 is kept outside the range of the other justification values.
        /// </summary>
        NoJustfication = 127,
        /// <summary>The centre of the text's baseline (the presentation library's stacked property texts).</summary>
        CenterBaseline = 21
        }
    }
