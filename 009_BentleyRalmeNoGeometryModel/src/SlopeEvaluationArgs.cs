/*
 * Bundles every input of a slope projection into one value; the simple-slope rule fills it in
 * GetEvaluationParameters and passes it to ConstructSingleTargetVariableSlopeMethodBySegments.
 * Only ReferenceElement computes anything.
 */
using Bentley.RalmeNo.Common;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// As a struct, it is copied on each assignment or argument pass, so a callee's field changes
    /// never reach the caller's copy.
    /// </summary>
    internal struct SlopeEvaluationArgs
    {
        public DistanceAlongEntry StartDistance;
        public DistanceAlongEntry EndDistance;
        public LinearEntity2dInPlan ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan;
        public LinearElement ThreedGeometry;
        public PointSelectionOption PointSelectionOption;
        public SlopeCalculationMethod Method;
        public LinearEntity3d ForSlopeLinearEntity3d;
        public LinearEntity2dInPlan ForSlopeLinearEntity3dParentLinearEntity2dInPlan;
        public bool NeedsCutting;
        public DistanceDefinitionMethod StartDefintionMethod;
        public DistanceDefinitionMethod EnddefinitionMethod;
        /// <summary>
        /// The simple-slope rule sets StartSlope and EndSlope to the same Slope, and both vertical
        /// offsets to the same DeltaZ.
        /// </summary>
        public SlopeEntry StartSlope;
        public SlopeEntry EndSlope;
        public DeltaZEntry StartVerticalOffset;
        public DeltaZEntry EndVerticalOffset;
        public OptionEntry<ComplexSlopeStyle> SlopeStyle;
        public VariableSlopeDefinitionEntity VariableSlopeDefinitionEntity;
        public DeltaZEntry DeltaZ;
        public LinearEntity2d ReferenceLinearEntity2d;
        public ProfileAdjustment ProfileAdjustment;
        public LinearElement ToProjectReferenceLinearEntity3dBaseGeometry;
        public bool SlopeDefinedForTarget;

        // This is the reference used the by input parameters besides ref element - both 2d and 3d must use the same reference
        public LinearElement ReferenceElement
        {
            get
            {
                if (ReferenceLinearEntity2d != null)
                {
                    // The base entity's interval-extended geometry is used when one exists, so a
                    // derived 2d entity and its base share one reference.
                    return ReferenceLinearEntity2d.BaseLinearEntity2d != null ? ReferenceLinearEntity2d.BaseLinearEntity2d.BaseIntervalExtendedGeometry : ReferenceLinearEntity2d.BaseIntervalExtendedGeometry;
                }
                return null;
            }
        }
    }
}
