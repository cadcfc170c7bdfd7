/*
 * Base for circle rules built from two reference elements. The constructor attaches two
 * constrained point targets, one on each element. Derived rules read the elements back through
 * those points when they build the circle. The circle side is kept as an option entry, and
 * CheckIntegrity reports any missing point or element.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class CircleBy2ElementsRule : CircleRule
    {

        #region Constructors
        internal CircleBy2ElementsRule()
            : base()
        {
        }
        public CircleBy2ElementsRule(CivilModel civilModel, LinearEntity2d refElement1, LinearEntity2d refElement2, OptionEntry<CircleSide> side, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
        : base (civilModel)
        {
            // Tags 10 and 11 identify the two constrained points, and StartPoint and EndPoint look
            // them up by the same tags, so the values must stay in step.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(((int)TargetTag.ConstrainedPoint1), this, refElement1, new DPoint3d(), true);
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(((int)TargetTag.ConstrainedPoint2), this, refElement2, new DPoint3d(), true);
            m_side = side;
        }
        #endregion
        #region Public properties

        public LinearEntity2d ReferencedElement1
        {
            // Reads the element through the constrained point, so a null StartPoint makes this
            // getter throw; CheckIntegrity tests StartPoint before reading it.
            get { return StartPoint.BaseElement; }
        }

        public LinearEntity2d ReferencedElement2
        {
            get { return EndPoint.BaseElement; }
        }

        #endregion
        #region Internal properties
        internal ConstrainedPointEntity2d EndPoint
        {
            get { return GetContrainedPoint(((int)TargetTag.ConstrainedPoint2)); }
        }

        internal ConstrainedPointEntity2d StartPoint
        {
            get { return GetContrainedPoint(((int)TargetTag.ConstrainedPoint1)); }
        }
        #endregion

        #region Properties

        /// <summary>
        /// Left until the public constructor replaces it with the caller's option entry.
        /// </summary>
        private OptionEntry<CircleSide> m_side = new OptionEntry<CircleSide>(CircleSide.Left);
        public OptionEntry<CircleSide> Side
        {
            get { return m_side; }
            set { m_side = value; }
        }
        #endregion


        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // The && short-circuit keeps ReferencedElement1 from being read when StartPoint is
            // null; a null StartPoint then gets only the Missing StartPoint log below.
            if (StartPoint != null && ReferencedElement1 == null)
                report.AddLog(true, this, " : Missing ReferencedElement1.");
            if (EndPoint != null && ReferencedElement2 == null)
                report.AddLog(true, this, " : Missing ReferencedElement2.");
            if (StartPoint == null)
                report.AddLog(true, this, " : Missing StartPoint.");
            if (EndPoint == null)
                report.AddLog(true, this, " : Missing EndPoint.");
        }

        private enum TargetTag
        {
            ConstrainedPoint1 = 10,
            /// <summary>
            /// Implicitly 11, one above ConstrainedPoint1.
            /// </summary>
            ConstrainedPoint2
        }
    }
}
