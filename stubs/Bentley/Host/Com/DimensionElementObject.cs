// Stand-in for the host's COM dimension element object: a note dimension whose points are its reference points
// (master units kept in UORs of the model, as other elements) and whose text fields are element values.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class DimensionElementObject : ElementObject, DimensionElement, global::MicroStationDGN.DimensionElement
    {
        internal DimensionElementObject(ElementData data) : base(data) { }

        public void AddReferencePoint(ModelReference Model, Point3d Point)
        {
            double uor = Model == null ? HostRuntime.ActiveModel.UorPerMaster : Model.Data.UorPerMaster;
            Data.Points.Add(new Bentley.GeometryNET.DPoint3d(Point.X * uor, Point.Y * uor, Point.Z * uor));
        }

        public DimensionTextFields PrimaryText
        {
            get { return new DimensionTextFields(Data); }
        }
    }
}
