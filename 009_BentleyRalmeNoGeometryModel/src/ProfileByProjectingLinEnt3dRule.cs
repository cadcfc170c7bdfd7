using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using LinearElement = Bentley.RalmeNo.LinearGeometry.LinearElement;
using ProfileElement = Bentley.RalmeNo.LinearGeometry.ProfileElement;
namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// <para>
    /// A profile derived by projecting a non-2d linear entity onto a 2D profile.  The associative object created by the
    /// GeometricEntityReferencingRule is a ProjectedProfileEntity.
    /// </para>
    /// </summary>
    public class ProfileByProjectingLinEnt3dRule : BaseProfileByRangeOffsetRule
    {
        /// <summary>
        /// False unless a constructor or the IsRange setter supplies another entry.
        /// </summary>
        private BoolEntry m_isRange = new BoolEntry(false);
        /// <summary>
        /// Protected Constructor.
        /// </summary>
        protected ProfileByProjectingLinEnt3dRule() : base()
        {
        }
        internal static new ProfileByProjectingLinEnt3dRule Create()
        {
            return new ProfileByProjectingLinEnt3dRule();
        }
        /// <summary>
        ///  Constructor with mandatory referencing to a LinEnt2DInPlan
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectLinearEntity2d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            LinearEntity2dInPlan toProjectLinearEntity2d,
            LinearEntity2d referenceLinearEntity2d,
            BaseProfileEntityFactory factory)
            : base(civilModel, referenceLinearEntity2d)
        {
            // Reference in Plan
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, toProjectLinearEntity2d);                                       
            // Geometry is built only after the references are registered, because CreateGeometry
            // reads them.
            CreateGeometry(factory, false);
        }
        /// <summary>
        ///  Constructor with mandatory referencing to a ProfileEntity
        ///  NOTE: We need to add a mandatory reference to the profile's horizontal element, because its
        ///  geometry can depend on a 2D LinEnt.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectProfileEntity"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            ProfileEntity toProjectProfileEntity,
            LinearEntity2d referenceLinearEntity2d,
            BaseProfileEntityFactory factory)
            : base(civilModel, referenceLinearEntity2d)
        {
            // Reference in Plan
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, toProjectProfileEntity.HorizontalReference);
            // Reference on Profile. Here the geometry is persistent; the constructor must be called with a project profile entity
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceProfile, toProjectProfileEntity);
            CreateGeometry(factory, false);
        }
        /// <summary>
        ///  Constructor with mandatory referencing to a LinearEntity3d
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            LinearEntity3d toProjectLinearEntity3d,
            LinearEntity2d referenceLinearEntity2d,
            BaseProfileEntityFactory factory)
            : base(civilModel, referenceLinearEntity2d)
        {
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity3d, toProjectLinearEntity3d);
            CreateGeometry(factory, false);
        }



        /// <summary>
        ///  Constructor with mandatory referencing to a LinEnt2DInPlan
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectLinearEntity2d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="deltaz"></param>
        /// <param name="isRange"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            LinearEntity2dInPlan toProjectLinearEntity2d,
            LinearEntity2d referenceLinearEntity2d,
            DeltaZEntry deltaz,
            BoolEntry isRange,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory)
            : base(civilModel, referenceLinearEntity2d, deltaz, distanceDefinition)
        {
            // Reference in Plan
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, toProjectLinearEntity2d);         
            IsRange = isRange;
            CreateGeometry(factory, false);
        }
        /// <summary>
        ///  Constructor with mandatory referencing to a LinEnt2DInPlan
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectLinearEntity2d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="deltaz"></param>
        /// <param name="isRange"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            LinearEntity2dInPlan toProjectLinearEntity2d,
            LinearEntity2d referenceLinearEntity2d,
            DeltaZEntry deltaz,
            BoolEntry isRange,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory, bool isRefMandatory)
            : base(civilModel, referenceLinearEntity2d, deltaz, distanceDefinition)
        {         
            // Reference in Plan
            if (isRefMandatory)
            {
                AddMandatoryReferenceEntity((int) ReferenceTag.ReferenceLinearEntity2d, toProjectLinearEntity2d);
            }
            else
            {
                AddNotMandatoryReferenceEntity((int) ReferenceTag.ReferenceLinearEntity2d, toProjectLinearEntity2d, false);
            }
            // Set before CreateGeometry, so range trimming applies to the first build.
            IsRange = isRange;
            CreateGeometry(factory, false);
        }
        /// <summary>
        ///  Constructor with mandatory referencing to a ProfileEntity
        ///  NOTE: We need to add a mandatory reference to the profile's horizontal element, because its
        ///  geometry can depend on a 2D LinEnt.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectProfileEntity"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="deltaz"></param>
        /// <param name="isRange"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            ProfileEntity toProjectProfileEntity,
            LinearEntity2d referenceLinearEntity2d,
            DeltaZEntry deltaz,
            BoolEntry isRange,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory)
            : base(civilModel, referenceLinearEntity2d, deltaz, distanceDefinition)
        {
            // Reference in Plan
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, toProjectProfileEntity.HorizontalReference);
            // Reference on Profile. Here the geometry is persistent; the constructor must be called with a project profile entity
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceProfile, toProjectProfileEntity);
            IsRange = isRange;
            CreateGeometry(factory, false);
        }
        /// <summary>
        ///  Constructor with mandatory referencing to a ProfileEntity
        ///  NOTE: We need to add a mandatory reference to the profile's horizontal element, because its
        ///  geometry can depend on a 2D LinEnt.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectProfileEntity"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="deltaz"></param>
        /// <param name="isRange"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            ProfileEntity toProjectProfileEntity,
            LinearEntity2d referenceLinearEntity2d,
            DeltaZEntry deltaz,
            BoolEntry isRange,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory, bool isRefMandatory)
            : base(civilModel, referenceLinearEntity2d, deltaz, distanceDefinition)
        {
            // Reference in Plan
            if (isRefMandatory)
            {
                AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, toProjectProfileEntity.HorizontalReference);
                // Reference on Profile. Here the geometry is persistent; the constructor must be called with a project profile entity
                AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceProfile, toProjectProfileEntity);
            }
            else
            {
                AddNotMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, toProjectProfileEntity.HorizontalReference, false);
                // Reference on Profile. Here the geometry is persistent; the constructor must be called with a project profile entity
                AddNotMandatoryReferenceEntity((int)ReferenceTag.ReferenceProfile, toProjectProfileEntity, false);
            }
            IsRange = isRange;
            CreateGeometry(factory, false);
        }
        /// <summary>
        ///  Constructor with mandatory referencing to a LinearEntity3d
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="deltaz"></param>
        /// <param name="isRange"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            LinearEntity3d toProjectLinearEntity3d,
            LinearEntity2d referenceLinearEntity2d,
            DeltaZEntry deltaz,
            BoolEntry isRange,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory)
            : base(civilModel, referenceLinearEntity2d, deltaz, distanceDefinition)
        {
            AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity3d, toProjectLinearEntity3d);            
            IsRange = isRange;
            CreateGeometry(factory, false);
        }

        /// <summary>
        ///  Constructor with mandatory referencing to a LinearEntity3d
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="toProjectLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="isRefMandatory"></param>
        /// <param name="deltaz"></param>
        /// <param name="isRange"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dRule(Model.CivilModel civilModel,
            LinearEntity3d toProjectLinearEntity3d,
            LinearEntity2d referenceLinearEntity2d,
            DeltaZEntry deltaz,
            BoolEntry isRange,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory, bool isRefMandatory)
            : base(civilModel, referenceLinearEntity2d, deltaz, distanceDefinition)
        {
            if (isRefMandatory)
            {
                AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity3d, toProjectLinearEntity3d);
            }
            else
            {
                AddNotMandatoryReferenceEntity((int) ReferenceTag.ReferenceLinearEntity3d, toProjectLinearEntity3d,
                    false);
            }
            IsRange = isRange;
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Reference to the element to project, which is a (projectable) 3D linear element.
        /// </summary>
        public LinearEntity3d ToProjectReferenceLinearEntity3d
        {
            get
            {
                LinearEntity2dInPlan projectedLinearEntity2dInPlan =
                    GetReferenceEntity<LinearEntity2dInPlan>((int)ReferenceTag.ReferenceLinearEntity2d);
                // The plan reference gives the 3D element only when no profile is referenced. When
                // a profile is referenced, this returns the 3D reference slot instead, which is
                // null unless that slot was set.
                if (projectedLinearEntity2dInPlan != null && (ToProjectReferenceProfileEntity == null))
                    // Profile...we'll project the in plan but other stuff...
                    return projectedLinearEntity2dInPlan.ActiveLinearEntity3d;

                LinearEntity3d linearEntity3d = GetReferenceEntity<LinearEntity3d>((int)ReferenceTag.ReferenceLinearEntity3d);
                if (linearEntity3d != null)
                    return linearEntity3d;

                return null;
            }
        }

        private LinearEntity2dInPlan ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {
                LinearEntity2dInPlan projectedLinearEntity2dInPlan =
                    GetReferenceEntity<LinearEntity2dInPlan>((int)ReferenceTag.ReferenceLinearEntity2d);
                // The plan reference takes precedence. Otherwise the parent plan element of the 3D
                // reference is used, which is the entity that integrity checks require.
                if (projectedLinearEntity2dInPlan != null)
                    return projectedLinearEntity2dInPlan;

                LinearEntity3d linearEntity3d = GetReferenceEntity<LinearEntity3d>((int)ReferenceTag.ReferenceLinearEntity3d);
                if (linearEntity3d != null)
                    return linearEntity3d.ParentActiveLinearEntity2dInPlan;

                return null;
            }
        }

        /// <summary>
        /// Projection reference as a LinEnt2DInPlan, if any.
        /// </summary>
        public LinearEntity2dInPlan ToProjectReferenceLinearEntity2d
        {
            get
            {
                if (!IsReferenceNull((int)ReferenceTag.ReferenceLinearEntity2d))
                    return GetReferenceEntity<LinearEntity2dInPlan>((int)ReferenceTag.ReferenceLinearEntity2d);
                return null;
            }
        }

        /// <summary>
        /// Projection ToProjectReference as Profile, if any.
        /// This may not be authoritative as below we may switch from profile to LinEnt3d.
        /// </summary>
        public ProfileEntity ToProjectReferenceProfileEntity
        {
            get
            {
                if (!IsReferenceNull((int)ReferenceTag.ReferenceProfile))
                    return GetReferenceEntity<ProfileEntity>((int)ReferenceTag.ReferenceProfile);
                return null;
            }
        }

        /// <summary>
        /// A featurized entity for which this rule behavior is applicable.
        /// </summary>
        public override FeaturizedEntity ToProjectFeaturizedEntity
        {
            get { return ToProjectReferenceLinearEntity3d; }
        }

        /// <summary>
        /// Whether the projected profile is limited to the start and end distance range.
        /// </summary>
        public BoolEntry IsRange
        {
            get
            {
                return m_isRange;
            }
            set
            {
                m_isRange = value;
            }
        }

        /// <summary>
        /// Find the references.
        /// </summary>
        /// <param name="entity"></param>
        protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // The plan element being projected is watched for changes to its active 3D geometry,
            // not just its plan shape.
            if (entity == ToProjectReferenceLinearEntity2d)
                return Linear2dReferenceInterest.Active3dGeometry;
            return base.GetLinear2dReferenceInterest(entity);
        }

        /// <summary>
        ///  Create the target ProfileElement.
        /// </summary>
        /// <param name="closedPlanGeometry">true if the plan geometry is closed and the projection is a circle or a profile composed from multiple geometries.</param>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            // With no 3D element, no parent plan element and no profile to project from, no target
            // can be built.
            if (ToProjectReferenceLinearEntity3d == null && ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan == null && (ToProjectReferenceProfileEntity == null))
                return null;
            ProfileElement profile = null;
            
            // Calculate the target profile.
            //1. If the reference profile entity has the same horizontal reference as the reference reference line (2D), then we already
            //    have the geometry in the intrinsic profile space.
            //    (A ProjectedProfileEntity and a ProfileEntity with a Composite Solid horizontal will generally fall into this category.)
            //2. If this is a 3DLinEnt or a LinEnt2DInElev, then the geometry is in the projection of that linear element tangentially
            //    onto the corresponding one of the reference designline (e.g. if this is a 3D SA, then we have (x,2d distance along)
            //    points, which we then transform to the profile space. If it's a 2DLinEnt or a LinEnt2DInPlan, we have in-plan for that
            //    element, which we convert to elevation first.
            //
            // If profile sharing the same horizontal entity, just use it, with an optional shift
            if (ToProjectReferenceLinearEntity2d != null && ReferenceLinearEntity2d != null  && ToProjectReferenceLinearEntity2d.Geometry.Equals(ReferenceLinearEntity2d.Geometry))
            {
                if (ToProjectReferenceProfileEntity != null)
                    profile = ToProjectReferenceProfileEntity.Geometry as ProfileElement;
                if (ToProjectReferenceLinearEntity3d != null && ToProjectReferenceLinearEntity3d.ParentActiveProfile!=null)
                    profile = ToProjectReferenceLinearEntity3d.ParentActiveProfile.Geometry as ProfileElement;
            }
            // Otherwise, project from 3D space.
            if (profile == null)
                profile = ConstructTargetBySegments();
            // Add the delta Z, if any
            if (profile != null && DeltaZ != null && DeltaZ.Value != 0)
            {
                profile = profile.GetOffsetProfile(DeltaZ.Value);
            }            
            return profile;
        }


        /// <summary>
        /// The compound is stroked by end points, then by curve chords, then by profile chords, so
        /// that both plan curvature and vertical changes are captured before Z is assigned.
        /// </summary>
        private static LinearPointCollection GetDefaultLinearPointCollection(CompoundElement compound)
        {
            LinearPointCollection result = null;
            result = compound.StrokeByEndPoints();
            result = compound.StrokeByChord(Helpers.DefaultCurveStroking, result);
            result = compound.StrokeByProfileChord(Helpers.DefaultProfileStroking, result);
            compound.SetPointsZ(result);
            double start = 0;
            double end = compound.PlanDefinition.Length;
            // A profile that starts or ends away from 0 or the plan length limits the range to the
            // part of the plan the profile covers; ends within tolerance use the full plan.
            if (!ComparisonHelpers.DistancesNearEqual(0, compound.ProfileDefinition.StartPoint.Coordinates.X))
                start = compound.ProfileDefinition.StartPoint.Coordinates.X;
            if (!ComparisonHelpers.DistancesNearEqual(compound.PlanDefinition.Length, compound.ProfileDefinition.EndPoint.Coordinates.X))
                end = compound.ProfileDefinition.EndPoint.Coordinates.X;
            LinearPoint newStart = compound.PlanDefinition.GetPointAtDistanceOffset(start, 0);
            LinearPoint newEnd = compound.PlanDefinition.GetPointAtDistanceOffset(end, 0);
            result.InsertPoint(newStart.Coordinates, true);
            result.InsertPoint(newEnd.Coordinates, true);
            result.SetRangeByParam(newStart.Parameter, newEnd.Parameter);
            return result;
        }


        private ProfileElement ConstructTargetBySegments()
        {
            LinearPointCollection projectedPointsOnPlan = null;
            LinearPointCollection thisPointsOnPlan = null;

            if (ToProjectReferenceLinearEntity3d == null)
            {
                if (ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan == null ||
                    ToProjectReferenceProfileEntity == null)
                    return null;
            }

            if (ToProjectReferenceLinearEntity3d!=null)
            {
                // A complex 3D element is handled piece by piece so that gaps between its
                // sub-elements remain gaps in the profile.
                ILinearComplex linearComplex = ToProjectReferenceLinearEntity3d.BaseGeometry as ILinearComplex;
                if (linearComplex != null)
                {
                    return ConstructWithGaps(linearComplex);
                }
            }

            //for profiles or projected 3d profiles symply hook up the point collection
            bool closedPlanGeometry = false;
            if (ToProjectReferenceLinearEntity3d != null)
            {
                if (ToProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan != null)
                {
                    LinearElement thisGeometry =
                        ToProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan.PlanGeometry;
                    // A circular arc with a sweep of nearly 2π counts as closed even when IsClosed
                    // is false.
                    closedPlanGeometry = thisGeometry.IsClosed ||
                                         (thisGeometry is CircularArc &&
                                          ComparisonHelpers.DirectionNearEqual(
                                              Math.Abs((thisGeometry as CircularArc).SweepAngle), Math.PI * 2));
                    if (closedPlanGeometry)
                    {
                        // Project to force "DefaultStroking", to account for possible changes in toProjectGeometry's OMS 
                        // (which will cause different LinStroking)
                        thisPointsOnPlan = ToProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan.PlanGeometry.GetLinearPointCollectionBySelection(PointSelectionOption.Ends, Helpers.DefaultLinearStroking, Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
                        projectedPointsOnPlan = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveLinearPointCollection;
                    }
                    else
                    {
                        thisPointsOnPlan = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveLinearPointCollection;
                    }
                }
                else
                    thisPointsOnPlan = ToProjectReferenceLinearEntity3d.BaseGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
            }
            else
            {
                LinearElement tmpStation =
                    ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.BaseIntervalExtendedGeometry;
                // The profile is shifted along X so its stations match the extended plan interval
                // used for stroking.
                double stationShift = Helpers.GetProfileShiftForExtendedGeoemtry(ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.BaseGeometry, ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.BaseIntervalExtendedGeometry);
                ProfileElement tmpProfile = ToProjectReferenceProfileEntity.ProfileGeometry;
                if (stationShift != 0.0)
                {
                    tmpProfile = tmpProfile.GetShiftedProfileAlongX(stationShift);
                }
                thisPointsOnPlan = GetDefaultLinearPointCollection(new CompoundElement(tmpStation, tmpProfile));
            }
            // At least two points are needed to form a segment to project.
            if (thisPointsOnPlan == null || thisPointsOnPlan.Count < 2)
                return null;

            LinearElement refGeom = ReferenceGeometry;

            double shiftX = 0;
            double shiftY = 0;
            // Open reference geometry is extended at both ends so that points beyond its start or
            // end still project; shiftX and shiftY start at 1000000 and come back holding the
            // shift that the extension applies to distances along it.
            if (!refGeom.IsClosed && !(refGeom is CircularArc && ComparisonHelpers.DirectionNearEqual(Math.Abs((refGeom as CircularArc).SweepAngle), Math.PI * 2)))
            {
                shiftX = 1000000;
                shiftY = 1000000;
                //  LRLib windows are not designed for complex element. 
                //  It just takes the start point of first element and does not go with end point of last element.
                //  So have to do this.
                if (refGeom is LinearComplex)
                    refGeom = Helpers.CreateUnnestedLinearElement(refGeom);
                refGeom = Helpers.ExtendElement(refGeom, ref shiftX, ref shiftY);
            }

            LinearPointCollection refPointsOnPlan = refGeom.GetLinearPointCollectionBySelection(PointSelectionOption.All, 0, 0, 0, Helpers.DefaultPointToPointTolerance);
            double startDst = 0, endDst = 0;
            LinearPoint startPoint = thisPointsOnPlan.LinearElement.StartPoint,
                    endPoint = thisPointsOnPlan.LinearElement.EndPoint;
            if (IsRange.Value)
            {

                bool isStartIntersect = false;
                bool isEndIntersect = false;
                // Range distances are given along the base element and are converted to distances
                // along the extended element before points are located.
                startDst = ReferenceLinearEntity2d.AdjustDistanceAlongBaseToDistanceAlongExtended(StartDistance.Value);
                endDst = ReferenceLinearEntity2d.AdjustDistanceAlongBaseToDistanceAlongExtended(EndDistance.Value);
                DPoint3d startPt = ReferenceGeometry.GetPointAtDistanceOffset(startDst, 0).Coordinates;
                DPoint3d endPt = ReferenceGeometry.GetPointAtDistanceOffset(endDst, 0).Coordinates;

                //  normal to the geometry
                Line startNormal = Line.Create4(startPt, ReferenceGeometry.GetPointAtDistanceOffset(startDst, 0).TangentDirection + Math.PI / 2);
                Line endNormal = Line.Create4(endPt, ReferenceGeometry.GetPointAtDistanceOffset(endDst, 0).TangentDirection + Math.PI / 2);
                LinearIntersectionCollection startIntersCol = startNormal.Intersect(thisPointsOnPlan.LinearElement);
                if (startIntersCol.Count > 0)
                {
                    startPoint = startIntersCol.Item(0).PointOn2;
                    // Since we intersected with vertex based thisGeometry, duplication point of intersect point isn't included
                    thisPointsOnPlan.InsertPoint(startPoint.Coordinates, true);
                    isStartIntersect = true;
                }
                LinearIntersectionCollection endIntersCol = endNormal.Intersect(thisPointsOnPlan.LinearElement);
                if (endIntersCol.Count > 0)
                {
                    endPoint = endIntersCol.Item(0).PointOn2;
                    // Since we intersected with vertex based thisGeometry, duplication point of intersect point isn't included
                    thisPointsOnPlan.InsertPoint(endPoint.Coordinates, true);
                    isEndIntersect = true;
                }

                //A tangent of extended profile hadn't intersected with thisGeometry. So normal also doesn't intersected.
                //As the temporal solution, takes nearest point as and intersecting point.
                if (!(isStartIntersect && isEndIntersect))
                {
                    // Fallback used when a normal at a range end misses the projected geometry.
                    // The nearer end, judged by its distance along the reference, stands in for
                    // the missing intersection; comparing the two ends also handles an element
                    // that runs opposite to the reference.
                    LinearPoint refStartPoint = refGeom.ProjectPointOnPerpendicular(thisPointsOnPlan.LinearElement.StartPoint.Coordinates);
                    LinearPoint refEndPoint = refGeom.ProjectPointOnPerpendicular(thisPointsOnPlan.LinearElement.EndPoint.Coordinates);
                    if (!isStartIntersect)
                    {
                        if (refStartPoint.DistanceAlong > refEndPoint.DistanceAlong)
                            startPoint = thisPointsOnPlan.LinearElement.EndPoint;
                        else
                            startPoint = thisPointsOnPlan.LinearElement.StartPoint;
                    }
                    if (!isEndIntersect)
                    {
                        if (refStartPoint.DistanceAlong > refEndPoint.DistanceAlong)
                            endPoint = thisPointsOnPlan.LinearElement.StartPoint;
                        else
                            endPoint = thisPointsOnPlan.LinearElement.EndPoint;
                    }
                }
            }

            //O-M-S sometimes the in-plan geometry has different direction from corresponding elevation. We need same direction.
            //O-M-S doesn't set tangent correctly when back-projection (reverse)
            if (startPoint.DistanceAlong < endPoint.DistanceAlong)
                thisPointsOnPlan.SetRangeByParam(startPoint.Parameter, endPoint.Parameter);
            else if (endPoint.DistanceAlong < startPoint.DistanceAlong)
                thisPointsOnPlan.SetRangeByParam(endPoint.Parameter, startPoint.Parameter);


            // Duplicates are removed before projecting, because repeated vertices, such as the
            // intersection points inserted above, would produce zero-length segments.
            thisPointsOnPlan.RemoveDuplicates(ComparisonHelpers.DISTANCE_TOLERANCE);
            LinearPointProjectionBySegmentsResult projectionResult = thisPointsOnPlan.ProjectBySegments(refPointsOnPlan, ComparisonHelpers.DISTANCE_TOLERANCE);
            if (projectionResult == null)
                return null;
            if (projectionResult.SegmentPointsOnThisArray.Length == 0)
                return null;
            if (projectionResult.SegmentPointsOnProjectedArray.Length == 0)
                return null;

            int projectedArrayCount = projectionResult.SegmentPointsOnThisArray.Length;
            ProfileElement[] projectedProfiles = new ProfileElement[projectedArrayCount];

            for (int i = 0; i < projectedArrayCount; i++)
            {
                if (projectionResult.SegmentPointsOnProjectedArray[i] != null)
                {
                    int j = 0;
                    foreach (LinearPoint profilePoint in projectionResult.SegmentPointsOnProjectedArray[i])
                    {
                        LinearPoint linearPoint;
                        if (projectionResult.IsReverseArrayAP[i])
                        {
                            linearPoint = projectionResult.SegmentPointsOnThisArray[i].Item(projectionResult.SegmentPointsOnThisArray[i].Count - j - 1);
                        }
                        else
                            linearPoint = projectionResult.SegmentPointsOnThisArray[i].Item(j);

                        // Z is read at the distance along the projected element for the paired
                        // point. On reversed segments the pairing index runs backwards from the
                        // end of the segment.
                        projectionResult.SegmentPointsOnProjectedArray[i].SetZForPoint(j, thisPointsOnPlan.GetZAtDistance(linearPoint.DistanceAlong));

                        // Closed plan geometry overwrites the Z just set with the Z from the
                        // parent plan's active point collection, because thisPointsOnPlan was
                        // re-stroked with default stroking for this case.
                        if (closedPlanGeometry)
                        {
                            projectionResult.SegmentPointsOnProjectedArray[i].SetZForPoint(j, projectedPointsOnPlan.GetZAtDistance(linearPoint.DistanceAlong));
                        }
                        j++;
                    }
                    projectionResult.SegmentPointsOnProjectedArray[i].RemoveDuplicates(0.001);
                    projectedProfiles[i] = projectionResult.SegmentPointsOnProjectedArray[i].Profile;
                    if (IsRange.Value && projectedProfiles[i] != null)
                    {
                        // The range limits are expressed in extended-space distance, so the same
                        // shiftX that the extension added is added here; with startDst 20 and
                        // shiftX 150, the cut falls at X 170.
                        double cutStartDst = startDst + shiftX;
                        if (projectedProfiles[i].StartPoint.Coordinates.X < cutStartDst)
                        {
                            projectedProfiles[i] = projectedProfiles[i].ExtendOrTrimBeginByPointByVerticalProjection(new DPoint3d(cutStartDst, 0, 0));
                        }
                        double cutEndDst = endDst + shiftX;
                        if (projectedProfiles[i] != null && projectedProfiles[i].EndPoint.Coordinates.X > cutEndDst)
                        {
                            projectedProfiles[i] = projectedProfiles[i].ExtendOrTrimEndByPointByVerticalProjection(new DPoint3d(cutEndDst, 0, 0));
                        }
                        if (projectedProfiles[i] != null)
                        {
                            // A piece that starts after the range end lies entirely outside the
                            // range, so it is dropped.
                            if (projectedProfiles[i].StartPoint.Coordinates.X > cutEndDst)
                                projectedProfiles[i] = null;
                        }
                    }


                }
            }
            if (IsRange.Value)
            {


                List<ProfileElement> allProjPrImp = new List<ProfileElement>();
                for (int i = 0; i < projectedArrayCount; i++)
                {
                    if (projectedProfiles[i] != null)
                        allProjPrImp.Add(projectedProfiles[i]);
                }
                if (allProjPrImp.Count == 0)
                    return null;
                // In range mode, the pieces are joined as trimmed; the per-point distance
                // recalculation below is skipped.
                ProfileComplex newProfileComplex = new ProfileComplex(allProjPrImp.ToArray());

                // Shift back the profile to the original place from place created for linear reference ("extended") space
                double profileShiftX = shiftX * -1;
                if (profileShiftX != 0)
                {
                    newProfileComplex = newProfileComplex.GetShiftedProfileAlongX(profileShiftX) as ProfileComplex;
                }
                if (newProfileComplex.GetSubProfileElements().Length < 1)
                    return null;
                return newProfileComplex;
            }
            refGeom = ReferenceGeometry;
            // Each segment restarts prevX at a very low value so its first point is always
            // accepted. A point that does not advance past prevX belongs to an earlier segment and
            // is skipped, which keeps X strictly increasing.
            double prevX = -1000000;
            for (int i = 0; i < projectedArrayCount; i++)
            {
                // Have to calculate distance along reference geometry manually because IVertexCollection.Projec method
                // hadn't considered when the point passing corner. That cause AssertException due to not sequential profile.
                DPoint3d prevPt = DPoint3d.Zero;
                prevX = -1000000;
                List<DPoint3d> calcedPoints = new List<DPoint3d>();
                if (projectionResult.SegmentPointsOnProjectedArray[i] != null)
                {
                    foreach (LinearPoint findingPoint in projectionResult.SegmentPointsOnProjectedArray[i])
                    {
                        LinearPoint findedPoint = refGeom.ProjectPointOnPerpendicular(findingPoint.Coordinates);

                        // Newly findedPoint should be grater than prev one. If not, it comes from prev segments
                        DPoint3d calcedPoint = new DPoint3d(findedPoint.ChordDistance, findingPoint.Coordinates.Z);
                        // Points past either end of the reference add their distance on the
                        // extension, so they keep increasing rather than clamping to the end
                        // distance.
                        if (findedPoint.IsOnExtension)
                            calcedPoint.X = findedPoint.ChordDistance + findedPoint.DistanceOnExtension;
                        if (calcedPoint.X > prevX)
                        {
                            calcedPoints.Add(calcedPoint);
                            prevPt = calcedPoint;
                            prevX = calcedPoint.X;
                        }
                        // For the circular element, it should only move back
                        else if (refGeom.IsClosed && ComparisonHelpers.DistancesNearEqual(calcedPoint.X, 0))
                        {
                            prevPt.X = refGeom.GetChordDistanceFromDistanceAlong(refGeom.Length);
                            prevPt.Y = calcedPoint.Y;
                            calcedPoints.Add(prevPt);
                            calcedPoints.Add(calcedPoint);
                            prevX = calcedPoint.X;
                        }
                        // For the circular element, it should only move back
                        else if (refGeom.IsClosed && ComparisonHelpers.DistancesNearEqual(prevX, refGeom.GetChordDistanceFromDistanceAlong(refGeom.Length)))
                        {
                            prevPt.X = 0;
                            calcedPoints.Add(prevPt);
                            calcedPoints.Add(calcedPoint);
                            prevX = calcedPoint.X;
                        }
                    }
                    // A line string needs at least two points. With fewer, the segment keeps the
                    // profile set earlier in the loop, which may be null.
                    if (calcedPoints.Count > 1)
                    {
                        // The seam handling can add points out of X order, so the points are
                        // sorted before the line string is built.
                        calcedPoints.Sort(ComparePointsByX);
                        projectedProfiles[i] = new ProfileLineString(calcedPoints.ToArray());
                    }
                }
            }
            List<ProfileElement> allProjPr = new List<ProfileElement>();
            for (int i = 0; i < projectedArrayCount; i++)
            {
                if (projectedProfiles[i] != null)
                    allProjPr.Add(projectedProfiles[i]);
            }
            if (allProjPr.Count == 0)
                return null;
            ProfileComplex resultComplex = new ProfileComplex(allProjPr.ToArray());

            // Shift back the profile to the original place from place created for linear reference ("extended") space
            double shiftX2 = Helpers.GetProfileShiftForExtendedGeoemtry(ReferenceLinearEntity2d.BaseGeometry, ReferenceLinearEntity2d.BaseIntervalExtendedGeometry);
            if (shiftX2 != 0.0)
            {
                resultComplex = resultComplex.GetShiftedProfileAlongX(shiftX2) as ProfileComplex;
            }
            return resultComplex;
        }

        /// <summary>
        /// This rule always depends on a Linear2dEntity, which may be steering.
        /// </summary>
        protected override bool TargetIsRepresentationOfProjectedElement
        {
            get { return false; }
        }
        /// <summary>
        /// Change the reference entity to project from a CompositeSolid to a 2D Civil Element using a profile, if both entities share the same horizontal.
        /// </summary>
        /// <param name="referenceElement">New reference element.  If is changes from a ProfileEntity to an LinEnt2D, then we need to drop the profile reference.</param>
        public void SetToProjectReferenceEntity2d(LinearEntity2d referenceElement)
        {
            // Profile and 3D references are dropped first, so that only the new 2D plan element
            // remains to be projected.
            RemoveReferenceEntity(ToProjectReferenceProfileEntity);
            LinearEntity3d linearEntity3d = GetReferenceEntity<LinearEntity3d>((int) ReferenceTag.ReferenceLinearEntity3d);
            if (linearEntity3d != null)
                RemoveReferenceEntity(linearEntity3d);
            if (ToProjectReferenceLinearEntity2d != null)
                ReplaceReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, ToProjectReferenceLinearEntity2d, referenceElement);
            else
            {
                RemoveReferenceEntity((int) ReferenceTag.ReferenceLinearEntity2d, null);
                AddNotMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity2d, referenceElement, false);
            }
            UpdateGeometry();
        }

        /// <summary>
        /// Change the reference entity to project from a CompositeSolid to a 2D Civil Element using a profile.
        /// </summary>
        /// <param name="referenceElement">New reference element. It should have the same horizontal element.</param>
        public void SetToProjectReferenceProfileEntity(ProfileEntity referenceElement)
        {
            LinearEntity3d linearEntity3d = GetReferenceEntity<LinearEntity3d>((int) ReferenceTag.ReferenceLinearEntity3d);
            if (linearEntity3d != null)
                RemoveReferenceEntity(linearEntity3d);
            if (ToProjectReferenceLinearEntity2d != null)
            {
                // A profile that sits on a different horizontal also swaps the plan reference,
                // keeping the plan and profile slots consistent.
                if (referenceElement.HorizontalReference != ToProjectReferenceLinearEntity2d)
                    ReplaceReferenceEntity(ToProjectReferenceLinearEntity2d, referenceElement.HorizontalReference);
            }
            else
            {
                AddNotMandatoryReferenceEntity((int) ReferenceTag.ReferenceLinearEntity2d, referenceElement.HorizontalReference, false);
            }
            if (ToProjectReferenceProfileEntity != null)
                ReplaceReferenceEntity((int)ReferenceTag.ReferenceProfile, ToProjectReferenceProfileEntity, referenceElement);
            else
            {
                AddNotMandatoryReferenceEntity((int)ReferenceTag.ReferenceProfile, referenceElement, false);
            }

            UpdateGeometry();
        }

        private static int ComparePointsByX(DPoint3d pt1, DPoint3d pt2)
        {
            return pt1.X.CompareTo(pt2.X);
        }

        /// <summary>
        /// Gets LinearPointCollection from a sub element (which called RefToProjectCutSegment)
        /// </summary>
        /// <param name="subElement"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        private LinearPointCollection GetLinearPointCollectionFromSubElement(LinearElement subElement, double tolerance)
        {
            // Sub-elements no longer than the tolerance give a single point, which the caller then
            // skips for having fewer than two.
            if (subElement.Length > tolerance)
            {
                Line3d line3d = subElement as Line3d;
                LineString3d lineString3d = subElement as LineString3d;
                BSpline bSpline = subElement as BSpline;
                if (line3d != null)
                    return new LinearPointCollection(new DPoint3d[] { subElement.StartPoint.Coordinates, line3d.EndPoint.Coordinates }, subElement);
                else if (lineString3d != null)
                {
                    LinearPointCollection coll = new LinearPointCollection(lineString3d.Vertices, new LineString3d(lineString3d.Vertices2d));
                    coll.RemoveDuplicates(tolerance);
                    return coll;
                }
                else if (bSpline != null)
                {
                    // B-splines are stroked every 1.0 distance unit, which gives evenly spaced
                    // points to project.
                    LinearPointCollection coll = bSpline.StrokeByStep(1.0, StrokingByStepMethod.SmartBSplineStrokingEvenDistribution);
                    coll.RemoveDuplicates(tolerance);
                    return coll;
                }
                else
                    return subElement.GetLinearPointCollectionFromLineString(tolerance);
            }
            else
                return new LinearPointCollection(new DPoint3d[] { subElement.StartPoint.Coordinates }, subElement);
        }
        /// <summary>
        /// Construct ProfileComplex with point sets' gaps. (eg. coda line set)
        /// </summary>
        /// <param name="cmplx"></param>
        private ProfileElement ConstructWithGaps(ILinearComplex cmplx)
        {
            LinearPointCollection thisPointsOnPlan = null;
            LinearElement[] subLinearElements = cmplx.GetSubLinearElements();
            ProfileLineString[] newProfileLineStringArray = new ProfileLineString[subLinearElements.Length];
            for (int i = 0; i < subLinearElements.Length; i++)
            {
                thisPointsOnPlan = GetLinearPointCollectionFromSubElement(subLinearElements[i], Helpers.DefaultPointToPointTolerance);
                if (thisPointsOnPlan != null && thisPointsOnPlan.Count >= 2)
                {
                    LinearElement refGeom = ReferenceGeometry;
                    // Without a cut range, the reference is extended so that points past its ends
                    // still project; with cutting, the unextended reference is used.
                    if (!IsNeedsCutting)
                        refGeom = Helpers.ExtendElement(refGeom);
                    LinearPointCollection refPointsOnPlan = refGeom.GetLinearPointCollectionBySelection(PointSelectionOption.All, 0, 0, 0, Helpers.DefaultPointToPointTolerance);
                    if (IsNeedsCutting)
                    {
                        DPoint3d startPt = ReferenceGeometry.GetPointAtDistanceOffset(StartDistance.Value, 0).Coordinates;
                        DPoint3d endPt = ReferenceGeometry.GetPointAtDistanceOffset(EndDistance.Value, 0).Coordinates;

                        //  normal to the geometry
                        Line startNormal = Line.Create4(startPt, ReferenceGeometry.GetPointAtDistanceOffset(StartDistance.Value, 0).TangentDirection + Math.PI / 2);
                        Line endNormal = Line.Create4(endPt, ReferenceGeometry.GetPointAtDistanceOffset(EndDistance.Value, 0).TangentDirection + Math.PI / 2);
                        LinearPoint startPoint = thisPointsOnPlan.LinearElement.StartPoint,
                                endPoint = thisPointsOnPlan.LinearElement.EndPoint;
                        LinearIntersectionCollection startIntersCol = startNormal.Intersect(thisPointsOnPlan.LinearElement);
                        if (startIntersCol.Count > 0)
                        {
                            startPoint = startIntersCol.Item(0).PointOn2;
                            // Since we intersected with vertex based thisGeometry, duplication point of intersect point isn't included
                            thisPointsOnPlan.InsertPoint(startPoint.Coordinates, true);
                        }
                        LinearIntersectionCollection endIntersCol = endNormal.Intersect(thisPointsOnPlan.LinearElement);
                        if (endIntersCol.Count > 0)
                        {
                            endPoint = endIntersCol.Item(0).PointOn2;
                            // Since we intersected with vertex based thisGeometry, duplication point of intersect point isn't included
                            thisPointsOnPlan.InsertPoint(endPoint.Coordinates, true);
                        }
                        if (startPoint.DistanceAlong < endPoint.DistanceAlong)
                            thisPointsOnPlan.SetRangeByParam(startPoint.Parameter, endPoint.Parameter);
                        else if (endPoint.DistanceAlong < startPoint.DistanceAlong)
                            thisPointsOnPlan.SetRangeByParam(endPoint.Parameter, startPoint.Parameter);
                    }


                    LinearPointProjectionResult projectionResult = refPointsOnPlan.Project(thisPointsOnPlan, ProjectionBackOption.BackprojectProjectedPoints, true, ComparisonHelpers.DISTANCE_TOLERANCE);
                    if (projectionResult != null)
                    {
                        int j = 0;
                        foreach (LinearPoint profilePoint in projectionResult.PointOnThis)
                        {
                            LinearPoint linearPoint;
                            if (projectionResult.PointOnProjectedReversed)
                                linearPoint = projectionResult.PointOnProjected.Item(projectionResult.PointOnProjected.Count - j - 1);
                            else
                                linearPoint = projectionResult.PointOnProjected.Item(j);

                            projectionResult.PointOnThis.SetZForPoint(j, thisPointsOnPlan.GetZAtDistance(linearPoint.DistanceAlong));
                            j++;
                        }
                        projectionResult.PointOnThis.RemoveDuplicates(0.001);

                        if (IsNeedsCutting)
                        {
                            if (projectionResult.PointOnThis.Profile != null)
                            {
                                newProfileLineStringArray[i] = projectionResult.PointOnThis.Profile;
                                // In cutting mode, a piece whose start or end falls outside the
                                // start to end distances by more than the tolerance is discarded,
                                // not trimmed.
                                if (StartDistance.Value - newProfileLineStringArray[i].StartPoint.Coordinates.X > Helpers.DefaultPointToPointTolerance
                                    || newProfileLineStringArray[i].EndPoint.Coordinates.X - EndDistance.Value > Helpers.DefaultPointToPointTolerance)
                                {
                                    newProfileLineStringArray[i] = null;
                                }
                            }
                        }
                        else
                        {
                            refGeom = ReferenceGeometry;
                            List<DPoint3d> calcedPoints = new List<DPoint3d>();
                            foreach (LinearPoint findingPoint in projectionResult.PointOnThis)
                            {
                                LinearPoint findedPoint = refGeom.ProjectPointOnPerpendicular(findingPoint.Coordinates);
                                // The non-cut path uses distance along, plus any distance on the
                                // extension, as profile X, with no seam handling.
                                DPoint3d calcedPoint = new DPoint3d(findedPoint.DistanceAlong, findingPoint.Coordinates.Z);
                                if (findedPoint.IsOnExtension)
                                    calcedPoint.X = findedPoint.DistanceAlong + findedPoint.DistanceOnExtension;
                                calcedPoints.Add(calcedPoint);
                            }
                            newProfileLineStringArray[i] = new ProfileLineString(calcedPoints.ToArray());
                        }
                    }
                }
            }
            List<ProfileElement> allProjPr = new List<ProfileElement>();
            for (int i = 0; i < subLinearElements.Length; i++)
            {
                if (newProfileLineStringArray[i] != null)
                    allProjPr.Add(newProfileLineStringArray[i]);
            }
            if (allProjPr.Count == 0)
                return null;
            ProfileElement resultComplex = new ProfileComplex(allProjPr.ToArray());

            // Calculate ExtendedProfileSpaceShiftX
            double shiftX = Helpers.GetProfileShiftForExtendedGeoemtry(ReferenceLinearEntity2d.BaseGeometry, ReferenceLinearEntity2d.BaseIntervalExtendedGeometry);

            // Shift back the profile to the original place from place created for linear reference ("extended") space
            if (shiftX != 0)
                resultComplex = resultComplex.GetShiftedProfileAlongX(shiftX);
            return resultComplex;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // Every construction path needs a parent plan element; a lone profile without a plan
            // reference is reported as an integrity failure.
            if (ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan == null)
                report.AddLog(false, this, " : Missing ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.");
        }

        private enum ReferenceTag : int
        {
            ReferenceLinearEntity2d = 2,
            ReferenceLinearEntity3d = 3,
            ReferenceProfile = 4,
        }
    }
}
