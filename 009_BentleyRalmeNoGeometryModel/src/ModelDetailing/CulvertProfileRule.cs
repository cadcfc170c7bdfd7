using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
    /// <summary>
    ///  Represents the profile rule associated with a culvert.
    /// </summary>
    /// 
    public class CulvertProfileRule : BaseProfileEntityRule
    {
        /// <summary>
        /// Factory entry point used by the persistence layer; the rule it returns has no references
        /// or entries until they are loaded.
        /// </summary>
        public static CulvertProfileRule Create ()
        {
            return new CulvertProfileRule ();
        }
        // Necessary for overwrite
        private CulvertProfileRule ()
        {
        }

        // Used for construction
        //
        public CulvertProfileRule (CivilModel civilModel, RoadwayDesigner.Corridor referenceMainCorridor, LinearEntity2dInPlan culvertPlanGemoetry, SignedDistanceEntry verticalOffset, BaseProfileEntityFactory profileFactory)
            : base (civilModel)
        {
            // Set up references
            AddMandatoryReferenceEntity ((uint)ReferenceTags.MainCorridor, referenceMainCorridor);
            AddMandatoryReferenceEntity ((uint)ReferenceTags.CulvertPlanLine, culvertPlanGemoetry);

            // Set up entries
            AddEntry ((uint)EntryTags.VerticalOffset, verticalOffset.ShallowCopy ());

            // Create Geometry
            CreateGeometry (profileFactory, true);
        }

        public RoadwayDesigner.Corridor ReferenceCorridor
        {
            get { return GetReferenceEntity<RoadwayDesigner.Corridor> ((uint)ReferenceTags.MainCorridor); }
        }

        public LinearEntity2dInPlan ReferenceCulvertPlanLine
        {
            get { return GetReferenceEntity<LinearEntity2dInPlan> ((uint)ReferenceTags.CulvertPlanLine); }
        }

        public SignedDistanceEntry VerticalOffset
        {
            get { return GetEntry ((uint)EntryTags.VerticalOffset) as SignedDistanceEntry; }
        }

        /// <summary>
        /// Builds the culvert's level profile in a space relative to the extended plan line:
        /// station zero is the first boundary crossing and the end station is the extended line's
        /// length.
        /// </summary>
        protected override LinearGeometry.ProfileElement ConstructTarget (bool closedPlanGeometry, double profileSpaceRange)
        {
            if (null != ReferenceCorridor && null != ReferenceCulvertPlanLine)
            {
                // Extend the plan line to make a chord across the corridor.
                LinearEntity2dInPlan culvertPlane = ReferenceCulvertPlanLine;
                LinearGeometry.LinearElement geom = culvertPlane.Geometry;
                // Lengthening each end by 1.0 m lets the line reach the corridor boundary even
                // when its ends lie exactly on it. A 20 m plan line becomes 22 m before the
                // intersection.
                geom.ExtendOrTrimBegin (1.0);        //for safety extend 1.0m each end.
                geom.ExtendOrTrimEnd (1.0);        //for safety extend 1.0m each end.

                // Intersect the reference corridor exterior boundary with the culvert plan line.
                LinearIntersectionCollection culvertIntersections = ReferenceCorridor.ExteriorBoundary3d.PlanGeometry.Intersect (geom);
                // Without a boundary crossing there is no chord, so no profile is produced.
                if (null == culvertIntersections || culvertIntersections.Count < 2) return null;

                // Check that the intersections are on the geometry.
                LinearPoint totalEndodePoint = culvertIntersections.Item (0).PointOn1;
                if (totalEndodePoint.IsOnExtension) return null;
                LinearPoint totalStartPoint = culvertIntersections.Item (1).PointOn1;
                if (totalStartPoint.IsOnExtension) return null;

                // Construct the profile in a relative space.
                // Project the profile to the desired height by applyning the vertical offset.
                double startElevation = totalEndodePoint.Coordinates.Z + VerticalOffset.Value;
                double endElevation = totalStartPoint.Coordinates.Z + VerticalOffset.Value;

                return new ProfileLine (DPoint3d.FromXY (0.0, startElevation), DPoint3d.FromXY (geom.Length, endElevation));
            }
            return null;
        }

        protected override void CheckIntegrity (ModelIntegrityReport report)
        {
        }

        /// <summary>
        /// These tag values identify the stored references and entries, so changing them breaks
        /// rules already persisted.
        /// </summary>
        private enum ReferenceTags
        {
            MainCorridor = 1,
            CulvertPlanLine = 2,
        }

        private enum EntryTags
        {
            VerticalOffset = 3
        }
    }
}
