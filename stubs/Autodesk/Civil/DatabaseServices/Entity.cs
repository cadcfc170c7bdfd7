// Stand-in for Autodesk.Civil.DatabaseServices.Entity: the base of the civil drawing objects (alignments,
// surfaces, survey figures); an AEC entity and a curve, measured along its plan curve (BaseCurve). Objects that
// have no plan curve throw eNotApplicable when measured.
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.Civil.DatabaseServices
{
    public abstract class Entity : Autodesk.Aec.DatabaseServices.Entity
    {
        /// <summary>The object's plan curve (a new, unfiled curve); null for objects that have none.</summary>
        [AutodeskHost.HostTransient] public override Autodesk.AutoCAD.DatabaseServices.Curve BaseCurve => null;

        private string entityName = "";
        /// <summary>The object's name (alignments and surfaces keep their own).</summary>
        public string Name { get => entityName; set { RecordChange(); entityName = value ?? ""; } }

        private Autodesk.AutoCAD.DatabaseServices.Curve Path => BaseCurve ?? throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.NotApplicable, "eNotApplicable");

        [AutodeskHost.HostTransient] public override double StartParam => Path.StartParam;
        [AutodeskHost.HostTransient] public override double EndParam => Path.EndParam;
        public override Point3d GetPointAtParameter(double value) => Path.GetPointAtParameter(value);
        protected override double NearestParameter(Point3d point, bool extend)
        {
            var path = Path;
            return path.GetParameterAtPoint(path.GetClosestPointTo(point, extend));
        }
        public override Vector3d GetFirstDerivative(double value) => Path.GetFirstDerivative(value);
        public override double GetDistanceAtParameter(double value) => Path.GetDistanceAtParameter(value);
        public override double GetParameterAtDistance(double dist) => Path.GetParameterAtDistance(dist);
    }
}
