// Stand-in for the host's COM element type enumeration (Bentley.Interop.MicroStationDGN.MsdElementType): the kinds the
// parts name, with the host's type numbers (CellHeader also under its short name).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdElementType
    {
        msdElementTypeCellHeader = 2,
        CellHeader = 2,
        /// <summary>The short names 194 uses.</summary>
        Text = 17,
        TextNode = 7,
        Cone = 23,
        /// <summary>The capitalised name 212's SheetInfo library uses.</summary>
        MsdElementTypeCellHeader = 2,
        msdElementTypeLine = 3,
        msdElementTypeLineString = 4,
        msdElementTypeShape = 6,
        msdElementTypeTextNode = 7,
        msdElementTypeCurve = 11,
        msdElementTypeComplexString = 12,
        msdElementTypeConic = 13,
        msdElementTypeComplexShape = 14,
        msdElementTypeEllipse = 15,
        msdElementTypeArc = 16,
        msdElementTypeText = 17,
        msdElementTypeSurface = 18,
        msdElementTypeSolid = 19,
        msdElementTypePointString = 22,
        msdElementTypeCone = 23,
        msdElementTypeBsplineSurface = 24,
        msdElementTypeBsplineBoundary = 25,
        msdElementTypeBsplineCurve = 27,
        msdElementTypeDimension = 33,
        msdElementTypeMultiLine = 36,
        msdElementTypeTag = 37,
        msdElementTypeTableEntry = 95,
        msdElementTypeMicroStation = 66,
        msdElementTypeMeshHeader = 105,
        /// <summary>The short and capitalised names 202's add-in uses (no Visual Basic part names these kinds).</summary>
        MsdElementTypeLine = 3,
        MsdElementTypeComplexString = 12,
        MsdElementTypeArc = 16,
        Line = 3,
        LineString = 4,
        ComplexString = 12,
        Arc = 16,
    }
}
