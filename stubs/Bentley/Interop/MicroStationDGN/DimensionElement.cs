// Stand-in for the host's COM dimension element (Bentley.Interop.MicroStationDGN.DimensionElement): a note dimension
// with its reference points and its text fields (PrimaryText(segment, field), as the COM indexed property).
namespace Bentley.Interop.MicroStationDGN
{
    internal interface DimensionElement : Element
    {
        void AddReferencePoint(ModelReference Model, Point3d Point);
        Bentley.Host.Com.DimensionTextFields PrimaryText { get; }
    }
}
