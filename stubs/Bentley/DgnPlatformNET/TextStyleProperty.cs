// Stand-in for the host's text style property ids (Bentley.DgnPlatformNET.TextStyleProperty): the ones the add-ins read
// and set.
namespace Bentley.DgnPlatformNET
{
    public enum TextStyleProperty
    {
        Height,
        Width,
        IsUnderlined,
        LineSpacing,
        Slant,
        WidthScaleFactor,
        /// <summary>Colour and orientation (194).</summary>
        Color,
        Orientation,
        Justification,
    }
}
