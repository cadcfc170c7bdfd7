/*
 * Builds a vertical curve tangent to a back profile element and an ahead profile element, with its
 * size set by a vertical curve parameter entry. The inherited constructor records the two elements
 * as constrained points, and this constructor adds the parameter entry and then constructs the
 * targets. ConstructCurve uses a circular arc when ArcOfCircle is selected and a parabola
 * otherwise, and returns the first solution or null.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule defining parabola curve from a vertical curve parameter an 2 input element references
    /// </summary>
    public class ProfileCurveVCParameter2ElementsRule : ProfileCurve2ElementsRule
    {
        /// <summary> 
        /// Tags uniquely identifying entries of a ProfileCurveVCParameter2ElementsRule geometric rule.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1717:OnlyFlagsEnumsShouldHavePluralNames")]
        public enum EntryTag
        {
            /// <see cref="ProfileCurveVCParameter2ElementsRule.VCParameter"/>
            VCParameter = 1
        }

        /// <summary>
        /// Creates CurveThroughPoint rule not yet attached to a model.
        /// </summary>
        protected ProfileCurveVCParameter2ElementsRule() { }

        /// <summary>
        /// Returns a rule with no entries and no constrained points, not yet attached to a model.
        /// </summary>
        internal static ProfileCurveVCParameter2ElementsRule Create()
        {
            return new ProfileCurveVCParameter2ElementsRule();
        }

        /// <summary>
        /// Initializing a new instance of the ProfileCurveVCParameter2ElementsRule Class.
        /// </summary>
        public ProfileCurveVCParameter2ElementsRule(
            CivilModel civilModel,
            ProfileEntity backProfile,
            ProfileEntity aheadProfile,
            VerticalCurveParameterEntry vcParameter,
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            IPointEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointFactory)
            : base(civilModel, backProfile, aheadProfile, curveGeometry, constrainedPointFactory)
        {
            // The entry must exist before ConstructTargets runs, because ConstructCurve reads
            // VCParameter back through GetEntry.
            AddEntry((uint)EntryTag.VCParameter, vcParameter.ShallowCopy());

            ConstructTargets(factory);
        }

        /// <summary>
        /// The VCParameter entry
        /// </summary>
        public VerticalCurveParameterEntry VCParameter { get { return (VerticalCurveParameterEntry)GetEntry((uint)EntryTag.VCParameter); } }

        /// <inheritdoc />
        protected override ProfileElement ConstructCurve()
        {
            // Every geometry option other than ArcOfCircle produces a parabola.
            if (CurveGeometry.Value != ProfileCurveGeometry.ArcOfCircle)
            {
                // When the constructor returns several tangent solutions, the first one is taken
                // and the rest are ignored.
                ProfileParabola[] constructions = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(BackElement.BaseGeometry as ProfileElement, AheadElement.BaseGeometry as ProfileElement, VCParameter.Value);
                if (constructions.Length != 0)
                    return constructions[0];
            }
            else
            {
                ProfileCircularArc[] constructions = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByRadius(BackElement.BaseGeometry as ProfileElement, AheadElement.BaseGeometry as ProfileElement, VCParameter.Value);
                if (constructions.Length != 0)
                    return constructions[0];
            }
            // Null means neither branch found a tangent solution for these elements and this
            // parameter.
            return null;
        }
        /// <inheritdoc />
        public override void ReverseRule(object element)
        {
        }

        /// <inheritdoc />
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The missing-parameter check is added to the inherited checks for the back and ahead
            // points and elements.
            base.CheckIntegrity(report);

            if (VCParameter == null)
                report.AddLog(true, this, " : Missing VCParameter.");
        }
    }
}
