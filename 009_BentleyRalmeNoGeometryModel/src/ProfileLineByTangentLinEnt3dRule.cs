/*
 * Builds a straight profile line for a plan transition element that continues tangent to the
 * profile of a preceding "back" element. The back element is either a 3D linear entity or a plan
 * entity that has an active 3D entity. ConstructTarget projects the transition's plan start and
 * end onto the back element's plan geometry, picks the nearer end, and samples the back profile's
 * elevation and slope there. The properties below resolve the back plan and profile from whichever
 * reference was registered. The resulting line is also exposed through a single geometry tag.
 */
using System.Collections.Generic;
using System;
using Bentley.RalmeNo.Model;
using static Bentley.RalmeNo.GeometryModel.ProfileLineByTangentLinEnt3dRule;

namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileLineByTangentLinEnt3dRule : BaseProfileEntityRule, IGeometryTagProvider
    {
        #region private members

        private const string TAG_Line = "ProfileTransitionLine";

        /// <summary>
        /// Numeric values match the keys passed to AddMandatoryReferenceEntity and
        /// GetReferenceEntity below.
        /// </summary>
        private enum TargetTag
        {
            BackConstrainedPoint = 1
        }

        private enum ReferenceTag
        {
            BackReference3d = 2,
            BackReference2d = 3,
            TransitionElement = 4
        };

        #endregion private members

        #region constructors

        protected ProfileLineByTangentLinEnt3dRule() : base() { }

        internal static ProfileLineByTangentLinEnt3dRule Create()
        {
            return new ProfileLineByTangentLinEnt3dRule();
        }

        /// <summary>
        /// Registers the 3D back element under key 2 and the transition under key 4, then builds
        /// the geometry at once. Key 3 stays unset, so the back plan is derived from the 3D entity.
        /// </summary>
        public ProfileLineByTangentLinEnt3dRule(CivilModel civilModel, LinearEntity3d backElementReference, LinearEntity2dInPlan referenceElement, BaseProfileEntityFactory factory) : base(civilModel)
        {
            AddMandatoryReferenceEntity(2, backElementReference);
            AddMandatoryReferenceEntity(4, referenceElement);

            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Plan-only variant: the back plan entity goes under key 3, so BackReferenceElement3d
        /// resolves to null and the plan-based branches of the properties apply.
        /// </summary>
        public ProfileLineByTangentLinEnt3dRule(CivilModel civilModel, LinearEntity2dInPlan backElementReference, LinearEntity2dInPlan referenceElement, BaseProfileEntityFactory factory) : base(civilModel)
        {
            AddMandatoryReferenceEntity(3, backElementReference);
            AddMandatoryReferenceEntity(4, referenceElement);

            this.CreateGeometry(factory, false);
        }

        #endregion constructors

        #region public properties

        public LinearEntity2dInPlan ReferenceElement => GetReferenceEntity<LinearEntity2dInPlan>(4);

        public LinearEntity3d BackReferenceElement3d => GetReferenceEntity<LinearEntity3d>(2);

        /// <summary>
        /// Prefers the 3D back reference. Its plan comes from its LinEnt3dByPlanProfileRule if it
        /// has one, otherwise from its active parent plan entity. Only when no 3D reference exists
        /// is the key-3 plan entity returned.
        /// </summary>
        public LinearEntity2dInPlan BackReferenceLinearEntity2dInPlan
        {
            get
            {
                if (BackReferenceElement3d != null)
                {
                    if (BackReferenceElement3d.GeometricRule is LinEnt3dByPlanProfileRule rule)
                    {
                        return rule.ReferenceLinearEntity2dInPlan;
                    }

                    return BackReferenceElement3d.ParentActiveLinearEntity2dInPlan;
                }

                return GetReferenceEntity<LinearEntity2dInPlan>(3);
            }
        }

        /// <summary>
        /// Returns null when neither path yields a plan entity with active profile data;
        /// ConstructTarget then produces no geometry.
        /// </summary>
        public LinearGeometry.ProfileElement BackReferenceProfileEntityGeometry
        {
            get
            {
                if (BackReferenceElement3d != null && BackReferenceElement3d.ParentActiveLinearEntity2dInPlan != null)
                {
                    return BackReferenceElement3d.ParentActiveLinearEntity2dInPlan.ActiveProfileGeometry;
                }
                else if (BackReferenceLinearEntity2dInPlan != null && BackReferenceLinearEntity2dInPlan.ActiveLinearEntity3d != null)
                {
                    return BackReferenceLinearEntity2dInPlan.ActiveProfileGeometry;
                }

                return null;
            }
        }

        #endregion public properties

        #region public methods

        /// <summary>
        /// Horizontal extent of the built line, e.g. start X 0 and end X 50 give 50. It is 0 when
        /// no target or geometry exists yet.
        /// </summary>
        public double GetLength()
        {
            if (TargetProfileEntity is null) { return 0; }

            LinearGeometry.LinearElement lineGeom = TargetProfileEntity.BaseGeometry;

            if (lineGeom is null) { return 0; }

            return Math.Abs(lineGeom.EndPoint.Coordinates.X - lineGeom.StartPoint.Coordinates.X);
        }

        /// <summary>
        /// Exposes the target only when it is a ProfileLine; complexes and other element types give
        /// null.
        /// </summary>
        public LinearGeometry.ProfileElement GetLine()
        {
            if (TargetProfileEntity is null) { return null; }

            LinearGeometry.LinearElement lineGeom = TargetProfileEntity.BaseGeometry;

            if (lineGeom is null) { return null; }

            if (lineGeom is LinearGeometry.ProfileComplex) { return null; }
            else if (lineGeom is LinearGeometry.ProfileLine) { return lineGeom as LinearGeometry.ProfileElement; }
            else { return null; }
        }

        #endregion public methods

        /// <summary>
        /// The back plan entity is flagged for its active 3D geometry because ConstructTarget reads
        /// that entity's active profile; any other entity gets the base class answer.
        /// </summary>
        protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            if (BackReferenceLinearEntity2dInPlan == entity)
            {
                return Linear2dReferenceInterest.Active3dGeometry;
            }

            return base.GetLinear2dReferenceInterest(entity);
        }

        protected override LinearGeometry.ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            if (BackReferenceProfileEntityGeometry is null) { return null; }

            // Offset is the perpendicular distance from the back plan geometry, and DistanceAlong
            // is the station used to sample the back profile.
            LinearGeometry.LinearPoint fromProfile = BackReferenceLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular(ReferenceElement.BaseGeometry.StartPoint.Coordinates);
            LinearGeometry.LinearPoint toProfile = BackReferenceLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular(ReferenceElement.BaseGeometry.EndPoint.Coordinates);
            bool enteringPointIsEnd = false;

            // The end closer to the back element becomes the entering point. For example, offsets
            // of 3 at the start and -1 at the end select the end, because 1 < 3. Equal offsets
            // keep the start.
            if (Math.Abs(toProfile.Offset) < Math.Abs(fromProfile.Offset))
            {
                enteringPointIsEnd = true;
            }

            GeometryNET.DPoint3d lineStart;
            double slope;
            if (enteringPointIsEnd)
            {
                lineStart = new GeometryNET.DPoint3d(0.0, BackReferenceProfileEntityGeometry.GetYAtX(toProfile.DistanceAlong), 0.0);
                slope = BackReferenceProfileEntityGeometry.GetSlopeAtX(toProfile.DistanceAlong);
            }
            else
            {
                lineStart = new GeometryNET.DPoint3d(0.0, BackReferenceProfileEntityGeometry.GetYAtX(fromProfile.DistanceAlong), 0.0);
                slope = BackReferenceProfileEntityGeometry.GetSlopeAtX(fromProfile.DistanceAlong);
            }

            // The new line starts at profile X 0 with the sampled elevation and runs in direction
            // (1, slope), so it matches the back profile's grade. Its parameter range runs from 0
            // to the transition element's plan length.
            return new LinearGeometry.ProfileLine(lineStart, new GeometryNET.DVector3d(1.0, slope, 0.0), 0.0, ReferenceElement.BaseGeometry.Length);
        }

        #region alignment geometry tags

        public static class Tags
        {
            private static GeometryTag s_Line;

            /// <summary>
            /// The static tag is created once through InitializeTag and reused on later reads.
            /// </summary>
            public static GeometryTag Line { get { return GeometryTag.InitializeTag(ref s_Line, TAG_Line); } }
        }

        /// <summary>
        /// Yields at most one bucket, numbered 1, and only while GetLine finds a ProfileLine;
        /// otherwise the list is empty.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            List<GeometryTagBucket> tagBucket = new List<GeometryTagBucket>(3);
            int index = 0;
            if (GetLine() != null) { tagBucket.Add(new GeometryTagBucket(++index, Tags.Line)); }

            return tagBucket;
        }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        LinearGeometry.LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // Shortcut for the line tag; other tags go to the generic lookup, which receives null
            // when the target is not a LinearComplex.
            if (Tags.Line.Equals(tag) && GetLine() != null) { return TargetProfileEntity.BaseGeometry; }

            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), TargetProfileEntity.BaseGeometry as LinearGeometry.LinearComplex);
        }

        protected override void CheckIntegrity(Objects.ModelIntegrityReport report)
        {

        }
        #endregion
    }
}
