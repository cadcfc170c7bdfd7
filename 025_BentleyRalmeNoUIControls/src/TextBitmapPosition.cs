namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// Where a raised button draws its text relative to its image.
    /// </summary>
    public enum TextBitmapPosition
    {
        TextAboveBitmap,
        TextBelowBitmap,
        TextLeftOfBitmap,
        TextRightOfBitmap,
    }
}
