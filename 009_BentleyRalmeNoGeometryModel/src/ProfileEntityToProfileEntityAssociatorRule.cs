/*
 * Relates two profile entities by sampling the reference profile and projecting each sample
 * perpendicularly onto the association profile. From every projection it keeps the smallest and
 * largest absolute offset, each with the point pair that produced it. It also keeps the smallest
 * and largest ratio of elevation difference to offset. It stores, as stations, where the
 * reference's start and end points project onto the association, plus two vertical offsets from
 * the profiles' Z ranges. All twelve results live in keyed entries that the public constructor
 * creates before computing them; Evaluate recomputes them and persists the rule. A separate list
 * of intersection points is managed only through the add, get and remove members.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.GeometryNET;
    using System.Collections.Generic;

    /// <remarks>
    /// Entity association that relates two profile entities. 
    /// </remarks>
    public class ProfileEntityToProfileEntityAssociatorRule : RuleAssociatorBase
    {
        /// <summary>
        /// Kept outside the entry table. AddIntersectionPoint, GetIntersectionPoint and
        /// RemoveIntersectionPoint index into it, and CalculateValues never reads or changes it.
        /// </summary>
        List<ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint> m_intersectionPoints = new List<ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint>();

        /// <summary>
        /// Adds no entries and runs no calculation; Create builds instances through it.
        /// </summary>
        protected ProfileEntityToProfileEntityAssociatorRule()
        {
        }

        internal static ProfileEntityToProfileEntityAssociatorRule Create()
        {
            return new ProfileEntityToProfileEntityAssociatorRule();
        }

        /// <remarks>
        /// Creates an entity association between a reference profile element and an association profile element.
        /// </remarks>
        /// <param name="referenceElement">
        /// The reference roadway profile element.
        /// </param>
        /// <param name="associationElement">
        /// The association roadway profile element.
        /// </param>
        public ProfileEntityToProfileEntityAssociatorRule(ProfileEntity referenceElement, ProfileEntity associationElement) : base(referenceElement, associationElement)
        {
            // Eight scalar entries start at 0.0; CalculateValues overwrites all of them.
            AddEntry((uint)EntryTag.MinDistance, new DistanceEntry(0.0));
            AddEntry((uint)EntryTag.MaxDistance, new DistanceEntry(0.0));
            AddEntry((uint)EntryTag.StartStation, new DistanceEntry(0.0));
            AddEntry((uint)EntryTag.EndStation, new DistanceEntry(0.0));
            AddEntry((uint)EntryTag.MinSlope, new SlopeEntry(0.0));
            AddEntry((uint)EntryTag.MaxSlope, new SlopeEntry(0.0));
            AddEntry((uint)EntryTag.MinVerticalOffset, new DistanceEntry(0.0));
            AddEntry((uint)EntryTag.MaxVerticalOffset, new DistanceEntry(0.0));

            // The four point entries are created in the reference profile's geometric space, taken
            // as a TwoDSpace.
            TwoDSpace space = referenceElement.GeometricSpace as TwoDSpace;

            AddEntry((uint)EntryTag.MinDistanceRefPoint, PointEntry.CreateInTwoDSpace(space));
            AddEntry((uint)EntryTag.MaxDistanceRefPoint, PointEntry.CreateInTwoDSpace(space));
            AddEntry((uint)EntryTag.MinDistanceAssPoint, PointEntry.CreateInTwoDSpace(space));
            AddEntry((uint)EntryTag.MaxDistanceAssPoint, PointEntry.CreateInTwoDSpace(space));

            // Runs last because it writes through all twelve getters.
            CalculateValues();
        }       
        
        /// <summary>
        /// Recomputes every entry from the two profiles' current geometry, asks the tracker to
        /// persist this rule and returns an empty report.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            CalculateValues();
            objectSpace.PersistChanges(this);
            return new RuleEvaluationReport();
        }

        public DistanceEntry MinDistance
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.MinDistance);
            }
        }

        public DistanceEntry MaxDistance
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.MaxDistance);
            }
        }

        public DistanceEntry StartStation
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.StartStation);
            }
        }

        public DistanceEntry EndStation
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.EndStation);
            }
        }

        public SlopeEntry MinSlope
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.MinSlope);
            }
        }

        public SlopeEntry MaxSlope
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.MaxSlope);
            }
        }

        public DistanceEntry MinVerticalOffset
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.MinVerticalOffset);
            }
        }

        public DistanceEntry MaxVerticalOffset
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.MaxVerticalOffset);
            }
        }

        public PointEntry MinDistanceRefPoint
        {
            get
            {
                return (PointEntry)GetEntry((uint)EntryTag.MinDistanceRefPoint);
            }
        }

        public PointEntry MaxDistanceRefPoint
        {
            get
            {
                return (PointEntry)GetEntry((uint)EntryTag.MaxDistanceRefPoint);
            }
        }

        public PointEntry MinDistanceAssPoint
        {
            get
            {
                return (PointEntry)GetEntry((uint)EntryTag.MinDistanceAssPoint);
            }
        }

        public PointEntry MaxDistanceAssPoint
        {
            get
            {
                return (PointEntry)GetEntry((uint)EntryTag.MaxDistanceAssPoint);
            }
        }
        /// <summary>
        /// Remove the intersection point at the specified index.
        /// </summary>
        public void RemoveIntersectionPoint(int index)
        {
            // Items after index move down by one, so indices returned earlier by
            // AddIntersectionPoint for those items no longer match. An index outside 0 to Count -
            // 1 throws ArgumentOutOfRangeException.
            m_intersectionPoints.RemoveAt(index);
        }

        /// <summary>
        /// Retrieves the intersection point associated with this rule at the specified index. 
        /// </summary>
        public ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint GetIntersectionPoint(int index)
        {
            // Uses the same index range as RemoveIntersectionPoint and returns the stored object
            // itself, not a copy.
            return m_intersectionPoints[index];
        }

        public int AddIntersectionPoint(ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint intersectionPoint)
        {
            // The list accepts duplicates. The returned index is Count - 1 after the add, so the
            // first call returns 0 and the third returns 2.
            m_intersectionPoints.Add(intersectionPoint);
            return m_intersectionPoints.Count - 1;
        }

        /// <summary>
        /// Returns the number of intersection points associated with this roadway profile entity association.
        /// </summary>
        public int IntersectionPointCount
        {
            get
            {
                return m_intersectionPoints.Count;
            }
        }

        private void CalculateValues()
        {
            // Both entities must be ProfileEntity; otherwise the as casts give null and the loop
            // below throws.
            ProfileEntity referenceProfile = ReferenceEntity as ProfileEntity;
            ProfileEntity associationProfile = AssociatedEntity as ProfileEntity;

            // These starting values make the first candidate win both comparisons. If no
            // projection is found at all, the four results stay at double.MaxValue and
            // double.MinValue and the four points keep their default value.
            double minDistance = double.MaxValue;
            double maxDistance = double.MinValue;
            double minSlope = double.MaxValue;
            double maxSlope = double.MinValue;
            DPoint3d referencePoint = new DPoint3d();
            DPoint3d associationPoint = new DPoint3d();
            DPoint3d referencePointMaxOfst = new DPoint3d();
            DPoint3d associationPointMaxOfst = new DPoint3d();
            // Samples the reference's ProfileGeometry at a step of 0.1, while the projections use
            // the association's Geometry property.
            foreach (LinearPoint linearPoint in referenceProfile.ProfileGeometry.StrokeByStep(0.1, StrokingByStepMethod.Increment))
            {
                // Every perpendicular foot found is tested, so a single sample can contribute
                // several candidate pairs.
                foreach (LinearPoint ptWithUnSignedOffset in associationProfile.Geometry.ProjectPointOnPerpendicularAll(linearPoint.Coordinates))
                {
                    // The absolute value makes the side of the association profile irrelevant.
                    double distance = System.Math.Abs(ptWithUnSignedOffset.Offset);
                    // Strict comparison keeps the earliest pair on ties. The min and max checks
                    // are independent, so one candidate can update both.
                    if (distance < minDistance)
                    {
                        minDistance = distance;
                        referencePoint = linearPoint.Coordinates;
                        associationPoint = ptWithUnSignedOffset.Coordinates;
                    }
                    if (distance > maxDistance)
                    {
                        maxDistance = distance;
                        referencePointMaxOfst = linearPoint.Coordinates;
                        associationPointMaxOfst = ptWithUnSignedOffset.Coordinates;
                    }
                    // Example: Z values of 12 and 10 with an offset of -8 give 2 / 8 = 0.25. A
                    // zero offset gives positive infinity, which becomes the maximum slope. If the
                    // Z values also match the result is NaN, which fails every comparison and is
                    // skipped.
                    double slope = System.Math.Abs(linearPoint.Coordinates.Z - ptWithUnSignedOffset.Coordinates.Z) / distance;
                    if (slope < minSlope)
                    {
                        minSlope = slope;
                    }
                    if (slope > maxSlope)
                    {
                        maxSlope = slope;
                    }
                }
            }

            MinDistance.Value = minDistance;
            MaxDistance.Value = maxDistance;
            MinSlope.Value = minSlope;
            MaxSlope.Value = maxSlope;
            // Each station is the distance along the association profile of a perpendicular foot:
            // here the foot of the reference's start point, and on the next line the foot of its
            // end point.
            StartStation.Value = associationProfile.Geometry.ProjectPointOnPerpendicular(referenceProfile.Geometry.StartPoint.Coordinates).DistanceAlong;
            EndStation.Value = associationProfile.Geometry.ProjectPointOnPerpendicular(referenceProfile.Geometry.EndPoint.Coordinates).DistanceAlong;
            // Pairs the reference's lowest Z with the association's highest Z. Example: reference
            // 10 to 20 and association 5 to 8 give |10 - 8| = 2.
            MinVerticalOffset.Value = System.Math.Abs(referenceProfile.ProfileGeometry.Range.Low.Z  - associationProfile.ProfileGeometry.Range.High.Z);
            // Pairs the reference's highest Z with the association's lowest Z; with the same
            // numbers, |20 - 5| = 15.
            MaxVerticalOffset.Value = System.Math.Abs(referenceProfile.ProfileGeometry.Range.High.Z - associationProfile.ProfileGeometry.Range.Low.Z);
            // The point pairs are the ones captured in the loop when the minimum and maximum
            // distances were last lowered or raised.
            MinDistanceRefPoint.Value = referencePoint;
            MinDistanceAssPoint.Value = associationPoint;
            MaxDistanceRefPoint.Value = referencePointMaxOfst;
            MaxDistanceAssPoint.Value = associationPointMaxOfst;
        }
        /// <summary>
        /// Checks all twelve entries and logs one message for each one that is missing, so several
        /// can be reported in one pass.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (MinDistance == null)
            {
                report.AddLog(true, this, " : Missing MinDistance.");
            }

            if (MaxDistance == null)
            {
                report.AddLog(true, this, " : Missing MaxDistance.");
            }

            if (StartStation == null)
            {
                report.AddLog(true, this, " : Missing StartStation.");
            }

            if (EndStation == null)
            {
                report.AddLog(true, this, " : Missing EndStation.");
            }

            if (MinSlope == null)
            {
                report.AddLog(true, this, " : Missing MinSlope.");
            }

            if (MaxSlope == null)
            {
                report.AddLog(true, this, " : Missing MaxSlope.");
            }

            if (MinVerticalOffset == null)
            {
                report.AddLog(true, this, " : Missing MinVerticalOffset.");
            }

            if (MaxVerticalOffset == null)
            {
                report.AddLog(true, this, " : Missing MaxVerticalOffset.");
            }
            if (MinDistanceAssPoint == null)
            {
                report.AddLog(true, this, " : Missing MinDistanceAssPoin.");
            }

            if (MinDistanceRefPoint == null)
            {
                report.AddLog(true, this, " : Missing MinDistanceRefPoint.");
            }

            if (MaxDistanceAssPoint == null)
            {
                report.AddLog(true, this, " : Missing MaxDistanceAssPoint.");
            }

            if (MaxDistanceRefPoint == null)
            {
                report.AddLog(true, this, " : Missing MaxDistanceRefPoint.");
            }
        }
        /// <summary>
        /// Each tag is the uint key that AddEntry stores and each getter reads back; changing a
        /// value makes a getter read a different entry.
        /// </summary>
        public enum EntryTag
        {
            MinDistance           = 1,
            MaxDistance           = 2,
            StartStation          = 3,
            EndStation            = 4,
            MinSlope              = 5,
            MaxSlope              = 6,
            MinVerticalOffset     = 7,
            MaxVerticalOffset     = 8,
            MinDistanceRefPoint   = 9,
            MinDistanceAssPoint   = 10,
            MaxDistanceRefPoint   = 11,
            MaxDistanceAssPoint   = 12
        }
    }
}
