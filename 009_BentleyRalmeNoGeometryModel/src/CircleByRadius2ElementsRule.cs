/*
 * Builds a circle of a given radius from two reference elements, using a
 * TLCLTFromAnyToAnyConstructor and taking the first arc of its solution. A near point selects
 * which transition sector the solution comes from. The public constructor fixes that point from
 * the caller. Instances made through Create take it from the current target center point on each
 * construction. The radius is an entry tagged 1, and CheckIntegrity adds a missing-radius check to
 * the base checks.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleByRadius2ElementsRule : CircleBy2ElementsRule
    {
        public enum EntryTag
        {
            Radius = 1
        }

        #region Properties
        /// <summary>
        /// True only for rules made by the public constructor; it stops ConstructCircle from
        /// overwriting m_nearestPoint.
        /// </summary>
        private bool m_nearPointForced = false;
        private DPoint3d m_nearestPoint = new DPoint3d(0, 0);
        #endregion

        #region Constructors
        protected CircleByRadius2ElementsRule()
            : base()
        {
        }
        internal static CircleByRadius2ElementsRule Create()
        {
            return new CircleByRadius2ElementsRule();
        }
        public CircleByRadius2ElementsRule(CivilModel civilModel, LinearEntity2d refElement1, LinearEntity2d refElement2, OptionEntry<CircleSide> side, DistanceEntry radius, DPoint3d nearestPoint, IPointEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
        : base (civilModel, refElement1, refElement2, side, constrainedPointEntity2dFactory)
        {
            AddEntry(((uint)EntryTag.Radius), radius.ShallowCopy());
            m_nearestPoint = nearestPoint;
            // Forcing the near point means the caller's nearestPoint is used on every later
            // construction of this rule.
            m_nearPointForced = true;
            ConstructTargets(factory);
        }
        #endregion
        #region Public properties
        public DistanceEntry Radius
        {
            get { return ((DistanceEntry)(GetEntry(((uint)EntryTag.Radius)))); }
        }
        #endregion
        #region Protected methods
        protected override CircularArc ConstructCircle()
        {
            // Ensure the Nearest Point Update works
            if (TargetCenterPoint != null && !m_nearPointForced && !Bentley.RalmeNo.Geometry.Helper.IsPointUndefined(TargetCenterPoint.Coordinates))
            {
                // A defined target center point becomes the near point, so the sector chosen
                // follows where the circle's center currently is.
                m_nearestPoint = TargetCenterPoint.Coordinates;
            }

            TLCLTFromAnyToAnyConstructor tLCLTFromAnyToAnyConstructor = new TLCLTFromAnyToAnyConstructor(ReferencedElement1.BaseGeometry, ReferencedElement2.BaseGeometry, true);
            tLCLTFromAnyToAnyConstructor.Radius = Radius.Value;
            tLCLTFromAnyToAnyConstructor.NearPoint = m_nearestPoint;
            // The sector holding the near point is passed to GetSolution, so the near point
            // decides which of the constructor's sectors is solved.
            TransitionSector sector = tLCLTFromAnyToAnyConstructor.GetNearPointSector();
            LinearElement linearElement = tLCLTFromAnyToAnyConstructor.GetSolution(false, sector);
            if (linearElement == null)
                return null;
            if (linearElement is LinearComplex)
                return (linearElement as LinearComplex).GetSubLinearElements()[0] as CircularArc;

            return linearElement as CircularArc;
        }
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (Radius == null)
                report.AddLog(true, this, " : Missing Radius.");
        }

        internal override void Reverse()
        {
            base.Reverse();
        }

        #endregion
    }
}
