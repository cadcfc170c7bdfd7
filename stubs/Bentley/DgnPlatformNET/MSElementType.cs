// Stand-in for the host's element type codes (Bentley.DgnPlatformNET.MSElementType), the design-file type numbers.
namespace Bentley.DgnPlatformNET
{
    public enum MSElementType
    {
        None = 0,
        CellHeader = 2,
        Line = 3,
        LineString = 4,
        Shape = 6,
        TextNode = 7,
        ComplexString = 12,
        ComplexShape = 14,
        Ellipse = 15,
        Arc = 16,
        Text = 17,
        Curve = 11,
        BsplineCurve = 27,
        MultiLine = 36,
        Cone = 23,
    }
}
