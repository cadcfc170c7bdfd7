// Stand-in for Autodesk.AutoCAD.DatabaseServices.Curve: an entity along a path, measured by parameter and by
// distance from its start. A point or distance off the curve throws eInvalidInput, as the host does.
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class Curve : Entity
    {
        internal const double OnCurveTolerance = 1e-6;

        [HostTransient]
        public virtual Point3d StartPoint
        {
            get => GetPointAtParameter(StartParam);
            set => throw new Runtime.Exception(ErrorStatus.NotImplementedYet);
        }

        [HostTransient]
        public virtual Point3d EndPoint
        {
            get => GetPointAtParameter(EndParam);
            set => throw new Runtime.Exception(ErrorStatus.NotImplementedYet);
        }

        public abstract double StartParam { get; }
        public abstract double EndParam { get; }
        [HostTransient] public virtual bool Closed { get => false; set => throw new Runtime.Exception(ErrorStatus.NotApplicable, "eNotApplicable"); }
        public virtual bool IsPeriodic => false;
        public virtual double Area => 0.0;

        public abstract Point3d GetPointAtParameter(double value);
        /// <summary>The parameter of the point nearest to the given one, not checked to lie on the curve.</summary>
        protected abstract double NearestParameter(Point3d point, bool extend);
        public abstract Vector3d GetFirstDerivative(double value);
        public abstract double GetDistanceAtParameter(double value);
        public abstract double GetParameterAtDistance(double dist);

        public double GetParameterAtPoint(Point3d point)
        {
            double p = NearestParameter(point, false);
            if (GetPointAtParameter(p).DistanceTo(point) > OnCurveTolerance) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput: point not on curve");
            return p;
        }

        public double GetDistAtPoint(Point3d point) => GetDistanceAtParameter(GetParameterAtPoint(point));

        public Point3d GetPointAtDist(double value)
        {
            double length = GetDistanceAtParameter(EndParam);
            if (value < -OnCurveTolerance || value > length + OnCurveTolerance) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput: distance off the curve");
            return GetPointAtParameter(GetParameterAtDistance(System.Math.Max(0, System.Math.Min(length, value))));
        }

        public Point3d GetClosestPointTo(Point3d givenPoint, bool extend) => GetPointAtParameter(NearestParameter(givenPoint, extend));

        public Vector3d GetFirstDerivative(Point3d point) => GetFirstDerivative(GetParameterAtPoint(point));

        /// <summary>Curves parallel to this one at the distance (right of its direction when positive, left when
        /// negative); eNotApplicable for curves the stand-in cannot offset.</summary>
        public virtual DBObjectCollection GetOffsetCurves(double offsetDist) =>
            throw new Runtime.Exception(ErrorStatus.NotApplicable, "eNotApplicable");
    }
}
