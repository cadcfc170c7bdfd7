using System;
using Bentley.RalmeNo.Common;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A Profile Rule that produces a profile which represents the
    /// projection of a linear entity onto a target using a constant slope.
    /// <para>Applications should construct and use Profile by Projecting 3d
    /// Linear Element or Profile by Projecting in Plan Linear Element.</para>
    /// <para>
    /// Elements on the target element whose positions are defined as
    /// parametric multiples of the base linear element are scaled such that the
    /// endpoints align. If the base element is not a CifLineString, the
    /// endpoints on it are determined by IntervalLength when set and otherwise
    /// Length. Elements on the target element whose positions are defined by
    /// multiples of horizontal distance and vertical offset are projected into
    /// the plane of the base element along the specified slope, the intercept
    /// of the resulting line with the base element determines the position. The
    /// projection of the target element is the minimum or maximum fill of those
    /// intercepts over the whole element.
    /// </para>
    /// <para>
    /// Profile by Projecting Linear Element is defined with respect to a target
    /// element and a slope. For each point on the target element the
    /// perpendicular to that point and with the same slope is determined. The
    /// points on the target element whose corresponding perpendiculars cover a
    /// maximum or minimum fill (intSel) of the base element are used to
    /// construct the projected profile. Intersection selection determines
    /// whether the maximum or minimum fill is used. If the base element is
    /// coincident with the target element then a point on the target element is
    /// selected that produces perpendiculars from end point to end point. If
    /// the base element is not coincident with the target element, the points
    /// on the target element that produce the maximum (minimum) distance
    /// (dir<0) from end point that exists on target element perpendicular are
    /// collected. That distance is used as the starting point for subsequent
    /// perpendiculars to specify the set that intersect further along target
    /// element. The maximum (minimum) distance from end point over the set
    /// determines the position of the projected element for that Y profile.
    /// This process is repeated for each critical point in X profile of the
    /// target element. The resulting Y profile points (positions of projected
    /// element) and X values (critical points) are used to construct the
    /// projected profile. Reversing the start and end of target element will
    /// produce different results. When produce max fill from end points
    /// ignoring extend method, then perpendicular through element end points
    /// will always have max (min for dir<0) length - just need to translate
    /// this distance along slope from end points of base element.
    /// </para>
    /// </summary>
    /// 
    /// <public/>
    public class ProfileByProjectingLinEnt3dSimpleSlopeRule : BaseProfileByProjectingLineEnt3dRule
    {
        /// <summary>
        /// The 3d tag is 3 and the 2d tag is 4; each constructor registers only one of them, and
        /// the other stays unset.
        /// </summary>
        private enum ReferenceTag : uint
        {
            ReferenceLinearEntity3d = 3,

            // Used to define a 2d in plan frame for the linear entity to use as the frame of reference for
            // an elevation and offset of the target.
            ReferenceLinearEntity2d,
        }

        private enum EntryTag : uint
        {
            /// <summary>
            /// Stored key of the slope entry; changing it breaks lookup of slopes already stored
            /// under 7.
            /// </summary>
            Slope = 7
        }
        protected ProfileByProjectingLinEnt3dSimpleSlopeRule() : base()
        {
        }

        //_USTN_DOC: [InternalDevDoc]
        internal static ProfileByProjectingLinEnt3dSimpleSlopeRule Create()
        {
            return new ProfileByProjectingLinEnt3dSimpleSlopeRule();
        }

        /// <summary>
        /// Constructor.  Establishes a profile by projecting linear element with 
        /// a simple slope based off of a reference 3d linear entity which 
        /// may be coincident with or above linearEntity2d
        /// </summary>
        /// <param name="civilModel">The civil model in which the profile will reside</param>
        /// <param name="referenceLinearEntity3d">The 3d linear entity to use as source of the profile</param>
        /// <param name="linearEntity2d">The 2d linear entity to use as the target of the profile</param>
        /// <param name="slopeValue">The simple slope used for projecting the reference line element onto the target</param>
        /// <param name="deltaz">The vertical offset applied to the projection</param>
        /// <param name="pointSelectionOnTarget">The point selection method to use when doing the projection</param>
        /// <param name="profileAdjustment">The profile adjustment to apply</param>
        /// <param name="distanceDefinition">The start and end distances of the projection</param>
        /// <param name="factory">The factory to use to create the actual target geometry</param>
        public ProfileByProjectingLinEnt3dSimpleSlopeRule(CivilModel civilModel, LinearEntity3d referenceLinearEntity3d, LinearEntity2d linearEntity2d, SlopeEntry slopeValue, DeltaZEntry deltaz, OptionEntry<PointSelectionOption> pointSelectionOnTarget, OptionEntry<ProfileAdjustment> profileAdjustment, DistanceDefinition distanceDefinition, BaseProfileEntityFactory factory) : 
            base(civilModel, linearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);
            AddEntry((uint)EntryTag.Slope, slopeValue);
            // Geometry is built after the slope is added, because evaluation reads Slope.
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Constructor.  Establishes a profile by projecting linear element with 
        /// a simple slope based off of a reference 2d linear entity which 
        /// may be coincident with or above linearEntity2d
        /// </summary>
        /// <param name="civilModel">The civil model in which the profile will reside</param>
        /// <param name="referenceLinearEntity2d">The 2d linear entity to use as source of the profile</param>
        /// <param name="linearEntity2d">The 2d linear entity to use as the target of the profile</param>
        /// <param name="slopeValue">The simple slope used for projecting the reference line element onto the target</param>
        /// <param name="deltaz">The vertical offset applied to the projection</param>
        /// <param name="pointSelectionOnTarget">The point selection method to use when doing the projection</param>
        /// <param name="profileAdjustment">The profile adjustment to apply</param>
        /// <param name="distanceDefinition">The start and end distances of the projection</param>
        /// <param name="factory">The factory to use to create the actual target geometry</param>
        public ProfileByProjectingLinEnt3dSimpleSlopeRule(CivilModel civilModel, LinearEntity2dInPlan referenceLinearEntity2d, LinearEntity2d linearEntity2d, SlopeEntry slopeValue, DeltaZEntry deltaz, OptionEntry<PointSelectionOption> pointSelectionOnTarget, OptionEntry<ProfileAdjustment> profileAdjustment, DistanceDefinition distanceDefinition, BaseProfileEntityFactory factory) :
            base(civilModel, linearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2d);
            AddEntry((uint)EntryTag.Slope, slopeValue);
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Short form for a projection over the whole target: intersection-end point selection, no
        /// adjustment, zero vertical offset, and distances from 0 to the full target length.
        /// </summary>
        public ProfileByProjectingLinEnt3dSimpleSlopeRule(CivilModel civilModel, LinearEntity2dInPlan referenceLinearEntity2d, LinearEntity2d linearEntity2d, SlopeEntry slopeValue, BaseProfileEntityFactory factory) :
            base(civilModel, linearEntity2d, new OptionEntry<PointSelectionOption>(PointSelectionOption.PO_IntersectionEnd), new OptionEntry<ProfileAdjustment>(ProfileAdjustment.None), new DeltaZEntry(0),
            new DistanceDefinition(
                DistanceDefinitionMethod.EntireElement,
                new DistanceAlongEntry(0,LinearReferenceType.Linear),
                DistanceDefinitionMethod.EntireElement,
                new DistanceAlongEntry(linearEntity2d.BaseGeometry.Length, LinearReferenceType.Linear)
                ))
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2d);
            AddEntry((uint)EntryTag.Slope, slopeValue);
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// The Slope
        /// </summary>
        public SlopeEntry Slope
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.Slope);
            }
        }

        /// <summary>
        /// The reference in-plan linear entity to project, when one was given directly.
        /// </summary>
        //_USTN_DOC: [InternalPublic]
        protected override LinearEntity2dInPlan ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect
        {
            get
            {
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntity2d);
            }
        }

        protected override LinearEntity3d ToProjectReferenceLinearEntity3dDirect
        {
            //_USTN_DOC: [InternalPublic]
            get
            {
                return GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferenceLinearEntity3d);
            }
        }

        internal override LinearEntity2dInPlan ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {
                // The direct 3d reference comes first; the in-plan reference is used only when no
                // 3d one was given.
                LinearEntity3d toProjectReferenceLinearEntity3d = this.ToProjectReferenceLinearEntity3dDirect;
                if (toProjectReferenceLinearEntity3d == null)
                {
                    LinearEntity2dInPlan toProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect = this.ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect;
                    if (toProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect != null)
                    {
                        // The 3d was based directly on this 2d for these two entities -> the 3d reference is the derived (from this) 3d, the 2d reference the base ... use both.
                        return toProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect;
                    }
                    // Consistent with null for toProjectReferenceLinearEntity3d if no reference 3d and no referenece 2d.
                    return null;
                }
                // With a 3d reference, its plan parent is the frame; this can still be null when
                // the 3d has no plan parent.
                return toProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan;
            }
        }

        public LinearEntity3d ToProjectReferenceLinearEntity3d
        {
            get
            {
                // Resolves to the given 3d, or else to the active 3d of the given in-plan element;
                // null when neither is set.
                LinearEntity3d toProjectReferenceLinearEntity3d = ToProjectReferenceLinearEntity3dDirect;

                if (toProjectReferenceLinearEntity3d == null)
                {
                    var toProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect = ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect;
                    if (toProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect != null)
                    {
                        // The 3d was based directly on this 2d for these two entities -> the 3d reference is the derived 3d, the 2d reference the base ... use both.
                        return toProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect.ActiveLinearEntity3d;
                    }
                }
                return toProjectReferenceLinearEntity3d;
            }
        }

        public LinearEntity2dInPlan ToProjectReferenceLinearEntity2d
        {
            get
            {
                // Falls back to the plan of a 3d built by a plan-and-profile rule; any other 3d
                // rule gives null.
                LinearEntity2dInPlan toProjectReferenceLinearEntity2d = ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect;
                
                if (toProjectReferenceLinearEntity2d == null)
                {
                    LinearEntity3d toProjectReferenceLinearEntity3dDirect = ToProjectReferenceLinearEntity3dDirect;
                    if (toProjectReferenceLinearEntity3dDirect != null)
                    {
                        LinEnt3dByPlanProfileRule planProfile = toProjectReferenceLinearEntity3dDirect.GeometricRule as LinEnt3dByPlanProfileRule;
                        // The 3d was based directly on this 2d for these two entities -> the 3d reference is the derived 3d, the 2d reference the base ... use both.
                        if (planProfile != null)
                        {
                            return planProfile.ReferenceLinearEntity2dInPlan;
                        }
                    }
                }
                return toProjectReferenceLinearEntity2d;
            }
        }

        /// <summary>
        /// Get feauturized element which is projected - 3d reference
        /// </summary>
        public override FeaturizedEntity ToProjectFeaturizedEntity
        {
            get
            {
                return ToProjectReferenceLinearEntity3d;
            }
        }

        protected override bool TargetIsRepresentationOfProjectedElement
        {
            // The target is never taken as a representation of the projected element.
            get { return false;  }
        }

        /// <summary>
        /// Indicates that the rule uses dynamic close-points on the geometry of linear geometry and so reports so, so that linear queries can be constructed.
        /// </summary>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Only the directly given in-plan reference asks for active 3d geometry; any other
            // entity falls back to the base rule.
            if (this.ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect == entity)
            {
                // Our 3dReference has an in plan baseEntity and that is the linear entity being asked about -> we are interesed in the two d close points
                return GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;
            }

            return base.GetLinear2dReferenceInterest(entity);
        }

        // Profile is projected onto target element that is curved. Use two perpendiculars position that cover the
        // entire target element to have some representative for the segments specified to project 
        private SlopeEvaluationArgs GetEvaluationParameters()
        {
            // Simple slope: one slope and one vertical offset are used at both ends, and the
            // variable-slope fields are left null.
            return new SlopeEvaluationArgs()
            {
                StartDistance = StartDistance,
                EndDistance = EndDistance,
                ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan,
                ThreedGeometry = ToProjectReferenceLinearEntity3dBaseGeometry,
                PointSelectionOption = ElementPointSelectionOption.Value,
                Method = SlopeCalculationMethod.Simple,
                ForSlopeLinearEntity3d = null,
                ForSlopeLinearEntity3dParentLinearEntity2dInPlan = null,
                NeedsCutting = IsNeedsCutting,
                StartDefintionMethod = StartDistanceMethod.Value,
                EnddefinitionMethod = EndDistanceMethod.Value,
                StartSlope = Slope,
                EndSlope = Slope,
                StartVerticalOffset = DeltaZ,
                EndVerticalOffset = DeltaZ,
                SlopeStyle = null,
                VariableSlopeDefinitionEntity = null,
                DeltaZ = DeltaZ,
                ReferenceLinearEntity2d = ReferenceLinearEntity2d,
                ProfileAdjustment = ProfileAdjustmentOption.Value
            };
        }

        /// <summary>
        /// Constructs a three-dimensional target element resulting from the projection of the 
        /// source linear geometry onto the target using a vertical slope defined in the configuration.
        /// Used when Variable Slope Definition Entity is by Segments
        /// </summary>
        /// <returns>The projected element as a profile</returns>
        private ProfileElement ConstructTargetBySegments()
        {
            return ProfileByProjectingLinEnt3dSlopeRule.ConstructSingleTargetVariableSlopeMethodBySegments(GetEvaluationParameters());
        }

        /// <summary>
        /// Constructs a three-dimensional target element resulting from the projection of the 
        /// source linear geometry onto the target using a vertical slope defined in the configuration.
        /// </summary>
        /// <param name="closedPlanGeometry">Indicates whether the source linear geometry ToProjectReferenceLinearEntity3dBaseGeometry
        /// is a closed loop 2D geometry</param>
        /// <param name="profileSpaceRange">the Y high and Y lo values for the profile of ToProjectReferenceLinearEntity3dBaseGeometry</param>
        /// <returns>The projected element as a profile</returns>
        //_USTN_DOC: [InternalPublic]
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            if (ToProjectReferenceLinearEntity3dBaseGeometry == null)
                return null;

            // Centroid selection gives a flat profile at a single elevation; every other option
            // projects by segments.
            if (ElementPointSelectionOption.Value == PointSelectionOption.Centroid)
            {
                return ConstructTargetCentroidMethod();
            }

            return ConstructTargetBySegments();
        }

        private ProfileElement ConstructTargetCentroidMethod()
        {
            // PO_Centroid option. Profile is projected onto target element that is curved. Use centroid to obtain mid point
            // particularily for projecting onto skwed bridges
            // do this for only open element - for closed look for mid point along
            // the perimeter
            
            DPoint3d midPoint = new DPoint3d(0, 0, 0);
            // Exact type checks, so subclasses of the closed types are treated as open and take
            // the half-length point.
            if (ReferenceLinearElementAdjusted.GetType() == typeof(ClosedLinearComplex) || ReferenceLinearElementAdjusted.GetType() == typeof(ClosedLineString))
                midPoint = ReferenceLinearElementAdjusted.GetCentroid(0.001);
            else
            {
                // Open element
                midPoint = ReferenceLinearElementAdjusted.GetPointAtDistanceOffset(ReferenceLinearElementAdjusted.Length / 2.0, 0).Coordinates;
            }

            // calculate all point distance along each segment
            LinearPoint midpointOnPerp;
            LinearPointCollection perpendicularLEnd2dInPlan;
            // Without a plan parent the projection is done in XY on the 3d geometry itself.
            if (ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan != null)
            {
                midpointOnPerp = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular(midPoint);
                perpendicularLEnd2dInPlan = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveLinearPointCollection;
            }
                
            else
            {
                // the plan parent will not exist for this case of reference belonging to an in plane - and so the call to ProjectPointOnPerpendicular on the 3d will do direct xy projection and ProjectPointOnPerpendicular on the LinearPointCollection will be Xy as well.
                midpointOnPerp = ToProjectReferenceLinearEntity3dBaseGeometry.ProjectPointOnPerpendicular(midPoint);
                perpendicularLEnd2dInPlan = ToProjectReferenceLinearEntity3dBaseGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
            }

            // At least two points are needed to read elevations; with fewer there is no profile.
            if (perpendicularLEnd2dInPlan == null || perpendicularLEnd2dInPlan.Count < 2)
                return null;

            DPoint3d midPointOnPerp = midpointOnPerp.Coordinates;
            // Horizontal distance from the mid point to its foot on the reference, used as the run
            // of the slope.
            double xOffset = midPoint.DistanceXY(midPointOnPerp);
            double yOffset = 0.0;

            // derive the offset y value based on variable selector
            if (ProfileAdjustmentOption.Value == ProfileAdjustment.None)
            {
                // Elevation at the foot of the perpendicular; Maximum and Minimum instead use the
                // reference profile's highest or lowest Y. Any other adjustment leaves the
                // elevation at 0.
                yOffset = perpendicularLEnd2dInPlan.GetZAtDistance(midpointOnPerp.DistanceAlong);
            }
            else if (ProfileAdjustmentOption.Value == ProfileAdjustment.Maximum)
            {
                yOffset = perpendicularLEnd2dInPlan.Profile.Range.High.Y;
            }
            else if (ProfileAdjustmentOption.Value == ProfileAdjustment.Minimum)
            {
                yOffset = perpendicularLEnd2dInPlan.Profile.Range.Low.Y;
            }

            // update with deltaz offset
            double deltaz = yOffset;
            if (DeltaZ != null)
            {
                // DeltaZ is added here and kept when the next step applies the slope
                // translation.
                deltaz = deltaz + DeltaZ.Value;
            }

            // for the y profile the profile is basically translated by the xOffset based on the slope
            if (xOffset != 0.0)
            {
                // For example, slope -0.02 with xOffset 10, yOffset 100 and no DeltaZ gives 99.8.
                deltaz = deltaz + (Slope.Value * xOffset);
            }

            //create a straight line profile
            DPoint3d profilePt1 = new DPoint3d(0, deltaz, 0);
            // Horizontal line over the full adjusted reference length at the derived elevation.
            DPoint3d profilePt2 = new DPoint3d(ReferenceLinearElementAdjusted.Length, deltaz, 0);
            ProfileElement profile = new ProfileLine(profilePt1, profilePt2);

            // Since the refence x extends beyond the base geometry, modify the project element to
            // extend along the same way. Else due to the project entire element technique the 
            // base geometry may result in projecting along itself
            double profileShiftForExtendedGeoemtry = Helpers.GetProfileShiftForExtendedGeoemtry(ReferenceLinearEntity2d.BaseGeometry, ReferenceLinearEntity2d.BaseIntervalExtendedGeometry);
            // Shifts the profile by the amount the extended reference reaches before its base,
            // keeping stations aligned.
            if (profileShiftForExtendedGeoemtry != 0.0 )
                profile = profile.GetShiftedProfileAlongX(profileShiftForExtendedGeoemtry);
                
            return profile;
        }


    }
}
