/*
 * Abstract base for rules that project the geometry of a 3D linear entity, where subclasses supply
 * the source entities through three abstract properties. EvaluationMode takes the in-plan parent's
 * base geometry, trims it to the effective start and end distances from the base class, and
 * reports Dynamic only when a complex or line string strokes to more than 100 points.
 * ToProjectReferenceLinearEntity3dBaseGeometry chooses what to project: the direct 3D entity's
 * base geometry if there is one, otherwise geometry derived from the 2D parent in plan.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class BaseProfileByProjectingLineEnt3dRule : BaseProfileByPointsRangeOffsetRule
    {
        /// <summary>
        /// Used only by EvaluationMode to size the work. Because it is internal abstract, only
        /// subclasses in the same assembly can override it.
        /// </summary>
        internal abstract LinearEntity2dInPlan ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan { get; }

        /// <summary>
        /// Fallback source for ToProjectReferenceLinearEntity3dBaseGeometry, read only when the
        /// direct 3D entity is null.
        /// </summary>
        protected abstract LinearEntity2dInPlan ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect { get; }

        protected abstract LinearEntity3d ToProjectReferenceLinearEntity3dDirect { get; }

        internal BaseProfileByProjectingLineEnt3dRule()
        {
        }

        public BaseProfileByProjectingLineEnt3dRule(CivilModel civilModel, LinearEntity2d referenceLinearEntity, OptionEntry<PointSelectionOption> pointSelection, OptionEntry<ProfileAdjustment> profileAdjustment, DeltaZEntry deltaz, DistanceDefinition distanceDefinition)
            : base(civilModel, referenceLinearEntity, pointSelection, profileAdjustment, deltaz, distanceDefinition)
        {
        }

        public override EvaluationMode EvaluationMode
        {
            get
            {
                // The null-conditional means that a missing parent, or a parent with no base
                // geometry, falls through to Static.
                LinearElement linearElement = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan?.BaseGeometry;
                if (linearElement != null)
                {
                    double paramStart = linearElement.StartPoint.Parameter;
                    double paramEnd = linearElement.EndPoint.Parameter;
                    // A null distance entry, as under EntireElement, keeps the element's own end
                    // parameter. The base class swaps the entries when the start cut lies past the
                    // end cut.
                    if (EffectiveStartDistance != null)
                    {
                        paramStart = linearElement.GetPointAtDistanceOffset(EffectiveStartDistance.Value, 0.0, Helpers.DefaultPointToPointTolerance).Parameter;
                    }
                    if (EffectiveEndDistance != null)
                    {
                        paramEnd = linearElement.GetPointAtDistanceOffset(EffectiveEndDistance.Value, 0.0, Helpers.DefaultPointToPointTolerance).Parameter;
                    }
                    linearElement = linearElement.GetPartialByParameters(paramStart, paramEnd);
                    LinearComplex linearComplex = linearElement as LinearComplex;
                    LineString lineString = linearElement as LineString;
                    // Only complexes and line strings are stroked; any other element kind is
                    // reported as Static.
                    if (linearComplex != null || lineString != null)
                    {
                        LinearPointCollection linearPointCollection = linearElement.StrokeByChord(Helpers.DefaultCurveStroking);
                        if (linearPointCollection == null)
                        {
                            return EvaluationMode.Static;
                        }
                        // Stroked with the default chord tolerance, 101 points gives Dynamic,
                        // while 100 or fewer points gives Static.
                        if (linearPointCollection.Count > 100)
                        {
                            return EvaluationMode.Dynamic;
                        }
                    }
                }
                return EvaluationMode.Static;
            }
        }

        /// <summary>
        /// The profile to project -- this is either the LinearEntity3d, or if this is a profiled entity, the result of the profile evaluation
        /// </summary>
        protected LinearElement ToProjectReferenceLinearEntity3dBaseGeometry
        {
            get
            {
                // The direct 3D entity takes precedence over the 2D parent.
                LinearEntity3d linearEntity3d = ToProjectReferenceLinearEntity3dDirect;
                if (linearEntity3d == null)
                {
                    LinearEntity2dInPlan linearEntity2dInPlan = ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect;
                    if (linearEntity2dInPlan != null)
                    {
                        // A parent with no base entity but with an interval definition is built
                        // from its active point collection. Every other parent yields its valid 3D
                        // base geometry.
                        if (linearEntity2dInPlan.BaseLinearEntity2d == null && linearEntity2dInPlan.IntervalDefinition != null)
                        {
                            LinearPointCollection activeLinearPointCollection = linearEntity2dInPlan.ActiveLinearPointCollection;
                            if (activeLinearPointCollection != null)
                            {
                                // The cast requires the active compound element to be a
                                // ProfiledElement, and any other type throws. The helper breaks
                                // the point collection into line strings at the gaps in the
                                // profile.
                                List<LinearElement> linestringsWithGaps = Helpers.GetLinestringsWithGaps(((ProfiledElement)linearEntity2dInPlan.ActiveCompoundElement).ProfileDefinition, activeLinearPointCollection);
                                // A single piece is returned as it is and several pieces are
                                // wrapped in a LinearComplex. An empty list falls through to the
                                // parent's valid base geometry.
                                if (linestringsWithGaps.Count == 1)
                                {
                                    return linestringsWithGaps[0];
                                }
                                if (linestringsWithGaps.Count > 1)
                                {
                                    return new LinearComplex(linestringsWithGaps.ToArray());
                                }
                            }
                        }
                        return linearEntity2dInPlan.ActiveLinearEntity3dValidBaseGeometry;
                    }
                }
                // Null when neither a 3D entity nor a 2D parent is available.
                return linearEntity3d?.BaseGeometry;
            }
        }
    }
}
