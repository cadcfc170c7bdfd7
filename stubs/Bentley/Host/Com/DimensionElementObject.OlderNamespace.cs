// Stand-in for the host's COM dimension element under the interop's older namespace (MicroStationDGN.DimensionElement):
// reference points inserted by number and the dimension's height, an element value.
using Bentley.Interop.MicroStationDGN;
using Old = global::MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class DimensionElementObject
    {
        /// <summary>Inserts the point (master units) as reference point number Index (1 first; past the end appends).</summary>
        void Old.DimensionElement.InsertReferencePoint(ModelReference Model, int Index, Old.Point3d Point)
        {
            double uor = Model == null ? HostRuntime.ActiveModel.UorPerMaster : Model.Data.UorPerMaster;
            Data.Points.Insert(System.Math.Max(0, System.Math.Min(Index - 1, Data.Points.Count)), new Bentley.GeometryNET.DPoint3d(Point.X * uor, Point.Y * uor, Point.Z * uor));
        }

        double Old.DimensionElement.DimHeight
        {
            get { return Data.Number("dimheight"); }
            set { Set("dimheight", value); }
        }
    }
}
