using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base rule defining a profile curve between 2 input element references
    /// </summary>
    public abstract class ProfileCurve2ElementsRule : ProfileCurveBaseRule
    {
        /// <summary>
        /// The two curve ends are stored as constrained-point targets under these tags. Subclasses
        /// reach the adjacent elements only through them.
        /// </summary>
        private enum TargetTag
        {
            BackConstrainedPoint = 10,
            AheadConstrainedPoint = 11
        }

        internal ProfileCurve2ElementsRule() { }
        
        /// <summary>
        /// Initializing a new instance of the ProfileCurve2ElementsRule Class.
        /// </summary>
        public ProfileCurve2ElementsRule(
            CivilModel civilModel,
            ProfileEntity backProfile,
            ProfileEntity aheadProfile,
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, curveGeometry)
        {
            // Creates the back point, then the ahead point, each with a zero origin and bound to
            // its profile. The profiles are not stored anywhere else.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(
                (int)TargetTag.BackConstrainedPoint, this, backProfile, new GeometryNET.DPoint3d(), true);

            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(
                (int)TargetTag.AheadConstrainedPoint, this, aheadProfile, new GeometryNET.DPoint3d(), true);
        }

        /// <summary>
        /// Read only property of the back profile entity.
        /// </summary>
        public ProfileEntity BackElement
        {
            // Null when the constrained point's base element is not a ProfileEntity.
            get { return this.BackPoint.BaseElement as ProfileEntity; }
        }

        /// <summary>
        /// Read only property of the ahead profile entity.
        /// </summary>
        public ProfileEntity AheadElement
        {
            get { return this.AheadPoint.BaseElement as ProfileEntity; }
        }

        /// <summary>
        /// Read only property of the back profile point entity.
        /// </summary>
        public ConstrainedPointEntity2d BackPoint
        {
            get { return GetContrainedPoint((int)TargetTag.BackConstrainedPoint); }
        }

        /// <summary>
        /// Read only property of the ahead profile point entity.
        /// </summary>
        public ConstrainedPointEntity2d AheadPoint
        {
            get { return GetContrainedPoint((int)TargetTag.AheadConstrainedPoint); }
        }

        /// <inheritdoc />
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // An element is checked only when its point exists, so at most one error is logged per
            // side.
            if (BackPoint == null)
                report.AddLog(true, this, " : Missing BackPoint.");
            else if (BackElement == null)
                report.AddLog(true, this, " : Missing BackElement.");

            if (AheadPoint == null)
                report.AddLog(true, this, " : Missing AheadPoint.");
            else if (AheadElement == null)
                report.AddLog(true, this, " : Missing AheadElement.");
        }
    }

    /// <summary>
    /// Rule defining a parabola that touches two input linear elements and passes through the given point.
    /// </summary>
    public class ProfileCurveThroughPoint2ElementsRule : ProfileCurve2ElementsRule
    {
        /// <summary> 
        /// Tags uniquely identifying entries of a ProfileCurveThroughPoint2ElementsRule geometric rule.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1717:OnlyFlagsEnumsShouldHavePluralNames")]
        public enum EntryTag
        {
            /// <see cref="ProfileCurveThroughPoint2ElementsRule.ThruPoint"/>
            ThruPoint = 1
        }

        /// <summary>
        /// Creates CurveThroughPoint rule not yet attached to a model.
        /// </summary>
        protected ProfileCurveThroughPoint2ElementsRule() { }

        internal static ProfileCurveThroughPoint2ElementsRule Create()
        {
            return new ProfileCurveThroughPoint2ElementsRule();
        }
        /// <summary>
        /// Initializing a new instance of the ProfileCurveThroughPoint2ElementsRule Class.
        /// </summary>
        public ProfileCurveThroughPoint2ElementsRule(
            CivilModel civilModel,
            ProfileEntity backProfile,
            ProfileEntity aheadProfile,
            PointEntry truPoint,
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            IPointEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointFactory)
            : base(civilModel, backProfile, aheadProfile, curveGeometry, constrainedPointFactory)
        {
            // The thru point must be added before ConstructTargets, because ConstructCurve reads
            // ThruPoint.
            AddEntry((uint)EntryTag.ThruPoint, truPoint.ShallowCopy());

            ConstructTargets(factory);
        }

        /// <summary>
        /// The ThruPoint entry
        /// </summary>
        public PointEntry ThruPoint { get { return (PointEntry)GetEntry((uint)EntryTag.ThruPoint); } }

        /// <inheritdoc />
        protected override ProfileElement ConstructCurve()
        {
            // Both branches take the first candidate that touches both elements through the point.
            // They return null when the constructor yields an empty array.
            if (CurveGeometry.Value != ProfileCurveGeometry.ArcOfCircle)
            {
                ProfileParabola[] constructions = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByPoint(BackElement.BaseGeometry as ProfileElement, AheadElement.BaseGeometry as ProfileElement, ThruPoint.Value);
                if (constructions.Length != 0)
                    return constructions[0];
            }
            else
            {
                ProfileCircularArc[] constructions = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByPoint(BackElement.BaseGeometry as ProfileElement, AheadElement.BaseGeometry as ProfileElement, ThruPoint.Value);
                if (constructions.Length != 0)
                    return constructions[0];
            }
            return null;
        }

        /// <inheritdoc />
        public override void ReverseRule(object element)
        {
            base.ReverseRule(element);
        }
    }
}
