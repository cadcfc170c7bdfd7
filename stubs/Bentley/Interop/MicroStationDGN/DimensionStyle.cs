// Stand-in for the host's COM dimension style (Bentley.Interop.MicroStationDGN.DimensionStyle): a dimension style of
// the design file, made with the host key-in "dimstyle create"; internal, and seen by the parts that use it, as an
// embedded interop type is seen only in its part, so that parts importing both this namespace and the host's .NET
// namespace keep one DimensionStyle.
namespace Bentley.Interop.MicroStationDGN
{
    internal interface DimensionStyle
    {
        string Name { get; }
        MsdDimPlacementTextPosition TextPosition { get; set; }
    }
}
