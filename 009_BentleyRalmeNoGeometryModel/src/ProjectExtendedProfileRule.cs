/*
 * Builds a profile that continues a plan linear entity past its start or end by a given distance,
 * with elevations taken from a second linear entity's 3d points. A straight range line is laid
 * from the chosen end of the reference geometry, against or along its tangent, and projected onto
 * the second entity's active point collection. Each projected point receives that entity's Z at
 * the matching distance along. The vertices are then shifted into the reference's X frame,
 * negative before its start or beyond its length after its end, and ordered by increasing X. A
 * missing input or a degenerate result yields no profile.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;
using Bentley.GeometryNET;


namespace Bentley.RalmeNo.GeometryModel
    {

    public class ProjectExtendedProfileRule : BaseProfileEntityRule
        {
        protected ProjectExtendedProfileRule()
            {
            }

        /// <summary>
        /// Factory for the protected constructor; it adds no references or entries and builds no
        /// geometry.
        /// </summary>
        internal static ProjectExtendedProfileRule Create()
            {
            return new ProjectExtendedProfileRule();
            }

        public ProjectExtendedProfileRule(CivilModel civilModel, 
                                          LinearEntity2d referenceLinearEntity2d, 
                                          LinearEntity2d toProjectLinearEntity2d,
                                          DistanceEntry distanceEntry, 
                                          OptionEntry<ProfileExtendEnd> endToExtend,
                                          BaseProfileEntityFactory factory) :
            base(civilModel)
            {
            // Both references and a shallow copy of the distance go into the rule's stores. The
            // end option entry is kept as the caller's object, and CreateGeometry runs last, once
            // everything is set.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ToProjectLinearEntity2d, toProjectLinearEntity2d);
            AddEntry((uint)EntryTag.Distance, distanceEntry.ShallowCopy());

            m_endToExtend = endToExtend;

            CreateGeometry(factory, false);
            }

        public LinearEntity2dInPlan ReferenceLinearEntity2d
            {
            get { return GetReferenceEntity<LinearEntity2dInPlan> ((uint) ReferenceTag.ReferenceLinearEntity2d); }
            }

        public LinearEntity2dInPlan ToProjectLinearEntity2d
            {
            get { return GetReferenceEntity<LinearEntity2dInPlan> ((uint) ReferenceTag.ToProjectLinearEntity2d); }
            }

        public DistanceEntry Distance
            {
            get { return GetEntry((uint) EntryTag.Distance) as DistanceEntry; }
            }

        public OptionEntry<ProfileExtendEnd> ProfileEndToExtend
            {
            get { return m_endToExtend; }
            set { m_endToExtend = value; }
            }

        /// <summary>
        /// Null when the entity is missing or its active collection has fewer than two points, so
        /// callers only receive collections with at least two points.
        /// </summary>
        public LinearPointCollection ToProjectReferenceLinearEntity3dPointCollection
            {
            get
                {
                LinearPointCollection pointCollection = null;

                LinearEntity2dInPlan pElement = GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ToProjectLinearEntity2d);

                if (null != pElement)
                    pointCollection = pElement.ActiveLinearPointCollection;

                if (null == pointCollection || pointCollection.Count < 2)
                    pointCollection = null;

                return pointCollection;
                }
            }

        // Get component that will be extended or trimmed
        public LinearElement ReferenceGeometry
            {
            get
                {
                // When the reference derives from a base entity, the base's geometry is the one
                // extended; ConstructTarget reads its length and end points.
                if (null != ReferenceLinearEntity2d)
                    {
                    if (null == ReferenceLinearEntity2d.BaseLinearEntity2d)
                        {
                        return ReferenceLinearEntity2d.BaseGeometry;
                        }
                    else
                        {
                        return ReferenceLinearEntity2d.BaseLinearEntity2d.BaseGeometry;
                        }
                    }

                return null;
                }
            }

        /// <summary>
        /// The to-project entity is read through its active 3d point collection, so interest in its
        /// Active3dGeometry is reported for it; every other entity uses the base rule's choice.
        /// </summary>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
            {
            if (entity == ToProjectLinearEntity2d)
                return GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;

            return base.GetLinear2dReferenceInterest(entity);
            }

        // Constructs geometry for this profile entity
         protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
             {
             ProfileLineString profile;
            double distance = Distance.Value;

            // A zero or negative distance gives nothing to extend.
            if (distance <= 0.0)
                return null;

            LinearPointCollection toProjectPointCollection = ToProjectReferenceLinearEntity3dPointCollection;
            if (null == toProjectPointCollection)
                return null;

            double referenceLength = ReferenceGeometry.Length;

            // Construct a range line corresponding to the beyond length of the reference geometry.
            // This range will be used to compute
            Line lineRange = null;
            // Begin lays the range line from the start point pointing backwards (tangent + π). Any
            // other value, including End, lays it from the end point along the tangent. In both
            // cases its length is the distance.
            switch (ProfileEndToExtend.Value)
                {
                case ProfileExtendEnd.Begin:
                    {
                    LinearPoint point = ReferenceGeometry.StartPoint;

                    lineRange = Line.Create2(point.Coordinates, point.TangentDirection + Math.PI, distance);
                    break;
                    }
                default:
                    {
                    LinearPoint point = ReferenceGeometry.EndPoint;

                    lineRange = Line.Create2(point.Coordinates, point.TangentDirection,
                                            distance);
                    break;
                    }
                }

            // Only the two end points of the range line are taken, using the default stroking and
            // point tolerance.
            LinearPointCollection rangePointCollection = lineRange.GetLinearPointCollectionBySelection(PointSelectionOption.Ends, 0.0, 0.0,
                                                                          Helpers.DefaultCurveStroking,
                                                                          Helpers.DefaultPointToPointTolerance);

            // Backward projection is allowed. A null result means the range does not meet the
            // to-project geometry, and no profile is built.
            LinearPointProjectionResult result =
                rangePointCollection.Project(toProjectPointCollection,
                                             ProjectionBackOption.BackwardProjectionAllowed,
                                             true, ComparisonHelpers.DISTANCE_TOLERANCE);

            if (null == result)
                return null;

            // Copy DistanceAlong transmitted through projection
            int index = 0;
            // Pairs each range point with a projected point by index, counting from the end when
            // the projected list is reversed. It then sets the range point's Z to the to-project
            // collection's Z at that projected point's distance along.
            foreach (LinearPoint point in result.PointOnThis)
                {
                // if using ProjectionBackOption.ReverseProjectionAllowed, there we need to iterate from end
                LinearPoint pointOnProjected;
                if (result.PointOnProjectedReversed)
                    pointOnProjected = result.PointOnProjected[result.PointOnProjected.Count - index - 1];
                else
                    pointOnProjected = result.PointOnProjected[index];

                result.PointOnThis.SetZForPoint(index, toProjectPointCollection.GetZAtDistance(pointOnProjected.DistanceAlong));
                ++index;
                }

            // Points that coincide within the default tolerance are merged before the profile is
            // taken.
            result.PointOnThis.RemoveDuplicates(Helpers.DefaultPointToPointTolerance);

            profile = result.PointOnThis.Profile;

            if (null == profile)
                return null;

            List<DPoint3d> newVertices = new List<DPoint3d>();

            // The result will be in the distancealong coordinate of the referenceLine,
            // but then end will be the ExtendedBegin - End...use ranges to match
            for (int i = 0; i < profile.VerticesCount; i++)
                {
                DPoint3d p = profile.Vertex(i);
                // Begin negates X, so values 0..20 become 0..-20. End adds the reference length,
                // so with a length of 100 they become 100..120.
                if (ProfileEndToExtend.Value == ProfileExtendEnd.Begin)
                    {
                    p.X = -p.X;
                    }
                else
                    {
                    p.X += referenceLength;
                    }

                newVertices.Add(p);
                }

            // protect against 0 length
            if (newVertices.Count < 2)
                return null;

            // reverse if needed
            if (newVertices[0].X > newVertices[newVertices.Count - 1].X)
                newVertices.Reverse();

            // Any decreasing order has been reversed just above, so the Begin example ends as
            // -20..0. A result with no positive DeltaX is rejected below.
            profile = new ProfileLineString(newVertices.ToArray());

            if (profile.DeltaX > 0.0)
                return profile;

            // flat or overlapping profile built
            return null;
            }
        /// <summary>
        /// Only the to-project reference is checked; a missing one is logged through the report.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            if (null == ToProjectLinearEntity2d)
                report.AddLog(true, this, " : Missing ToProjectLinearEntity2d.");
            }

        /// <summary>
        /// Chooses the end to extend; ConstructTarget treats any value other than Begin as End.
        /// </summary>
        public enum ProfileExtendEnd
            {
            Begin,
            End
            }

        #region Tag enumerations

        /// <summary>
        /// Reference keys start at 3, so ToProjectLinearEntity2d is 4.
        /// </summary>
        private enum ReferenceTag : uint
            {
            ReferenceLinearEntity2d = 3,
            ToProjectLinearEntity2d,
            }

        /// <summary>
        /// Distance uses key 4 and ProfileEnd follows as 5.
        /// </summary>
        private enum EntryTag : uint
            {
            Distance = 4,
            ProfileEnd,
            }

        #endregion

        /// <summary>
        /// Held as a field rather than in the entry store; it is set by the constructor or the
        /// ProfileEndToExtend setter.
        /// </summary>
        private OptionEntry<ProfileExtendEnd> m_endToExtend;
        };
    }
