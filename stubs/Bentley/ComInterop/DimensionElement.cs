// Stand-in for the host's COM dimension element under the interop's older namespace (MicroStationDGN.DimensionElement): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.DimensionElement, whose members it carries (internal, as that one is), and
// the members 222_SuperSection dimensions with.
namespace MicroStationDGN
{
    internal interface DimensionElement : Bentley.Interop.MicroStationDGN.DimensionElement
    {
        void InsertReferencePoint(Bentley.Interop.MicroStationDGN.ModelReference Model, int Index, Point3d Point);
        double DimHeight { get; set; }
    }
}
