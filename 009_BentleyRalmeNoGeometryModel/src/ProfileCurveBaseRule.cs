using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base of the profile curve rules: a derived rule constructs the curve (an arc of circle or a
    /// parabola, as CurveGeometry selects), and this rule keeps its origin point (the curve's high
    /// or low point) and its signed radius as targets, which a ProfileCurveRule reads to limit the
    /// curve. A positive radius is a sag (the circle's centre, or the parabola's opening, above the
    /// origin), a negative one a crest; a parabola's radius is 1 / (2 · coefficient).
    /// </summary>
    public abstract class ProfileCurveBaseRule : BaseGeometricRule
    {
        private enum TargetTag
        {
            TargetGeometry = 1,
            TargetRadius = 2,
        }

        private OptionEntry<ProfileCurveGeometry> m_curveGeometry = new OptionEntry<ProfileCurveGeometry>(ProfileCurveGeometry.Parabola);

        protected internal ProfileCurveBaseRule()
            : base()
        {
        }

        public ProfileCurveBaseRule(CivilModel civilModel, OptionEntry<ProfileCurveGeometry> curveGeometry)
            : base(civilModel)
        {
            if (curveGeometry != null)
                m_curveGeometry = curveGeometry;
            AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetRadius, new DistanceParameter(0));
        }

        /// <summary>Whether the curve is an arc of circle or a parabola.</summary>
        public OptionEntry<ProfileCurveGeometry> CurveGeometry
        {
            get { return m_curveGeometry; }
            set { m_curveGeometry = value; }
        }

        #region Targets

        internal PointEntity2d TargetOriginPoint { get { return TargetEntity as PointEntity2d; } }
        internal DistanceParameter TargetRadius { get { return GetTargetEntity<DistanceParameter>((uint)TargetTag.TargetRadius); } }

        #endregion

        /// <summary>True when the derived rule can construct its curve.</summary>
        public bool IsValid
        {
            get { return ConstructCurve() != null; }
        }

        /// <summary>Constructs the curve from the rule's entries; null when there is no solution.</summary>
        protected abstract ProfileElement ConstructCurve();

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (TargetOriginPoint == null)
            { report.AddLog(true, this, " : Missing TargetOriginPoint."); }

            if (TargetRadius == null)
            { report.AddLog(true, this, " : Missing TargetRadius."); }
        }

        /// <summary>Creates the origin point (once) and evaluates the targets.</summary>
        protected void ConstructTargets(IPointEntity2dFactory factory)
        {
            if (TargetOriginPoint == null)
            {
                PointEntity2d origin = factory.CreatePointEntity2d(DPoint3d.Zero);
                SetOwnedTargetEntity(origin);
            }
            EvaluateTarget(null);
        }

        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            ProfileElement curve = ConstructCurve();
            DPoint3d origin = new DPoint3d(0, 0);
            double radius = 0;
            ProfileCircularArc arc = curve as ProfileCircularArc;
            ProfileParabola parabola = curve as ProfileParabola;
            if (arc != null)
            {
                DPoint3d center = arc.CenterPoint;
                double r = System.Math.Abs(arc.Radius);
                // The arc lies below its centre for a sag, above it for a crest.
                double midY = (arc.StartPoint.Coordinates.Y + arc.EndPoint.Coordinates.Y) / 2.0;
                radius = midY < center.Y ? r : -r;
                origin = new DPoint3d(center.X, center.Y - radius);
            }
            else if (parabola != null)
            {
                origin = parabola.SummitPoint.Coordinates;
                if (parabola.Coefficient != 0)
                    radius = 1.0 / (2.0 * parabola.Coefficient);
            }

            if (TargetOriginPoint != null)
                TargetOriginPoint.Coordinates = origin;
            if (TargetRadius == null)
                AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetRadius, new DistanceParameter(radius));
            else if (curve != null)
                TargetRadius.Distance = radius;

            if (objectSpace != null)
                objectSpace.PersistChanges(this);
        }

        /// <summary>
        /// Reverse the rule. This is typically used during alignment reversal; derived rules mirror
        /// their points about the plan element's length first.
        /// </summary>
        /// <param name="element">The element being reversed</param>
        public virtual void ReverseRule(object element)
        {
            // Do nothing by default
        }

        /// <summary>The length of the plan element the profile lies along (0 without one).</summary>
        protected double GetPlanElementLength(ProfileEntity profile)
        {
            if (profile == null || profile.HorizontalReference == null || profile.HorizontalReference.Geometry == null)
                return 0.0;
            return profile.HorizontalReference.Geometry.Length;
        }

        public override GeometricEntity TargetGeometricEntity
        {
            get { return null; }
        }

        protected override uint TargetEntityTag
        {
            get { return (uint)TargetTag.TargetGeometry; }
        }
    }
}
