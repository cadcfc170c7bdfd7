using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This rules project the linear entity linear reference on the terrain referenced by the linear entity sur the reference system.
    /// </summary>
    public class ProfileByDTMOffsetRule : BaseProfileByPointsRangeOffsetRule
    {
        /// <summary>
        /// Describe the entry tag values used by the rule
        /// </summary>
        private enum RuleEntryTag : int
        {
            /// <summary>
            /// Entry tag for the entry containing the horizontal offset value
            /// </summary>
            HorizontalOffset = 9,

            /// <summary>
            /// Entry tag for the entry containing the interval distance value
            /// </summary>
            IntervalDistance = 10,
        }

        /// <summary>
        /// Describe the reference tag values used by the rule
        /// </summary>
        private enum ReferenceTag : int
        {
            /// <summary>
            /// Reference tag for the reference to the surface entity refernce entity
            /// </summary>
            ReferencedSurfaceEntity = 4,

            /// <summary>
            /// Reference tag for the reference to the Threed Space
            /// </summary>
            ReferencedThreedSpace = 5,

            /// <summary>
            ///  Reference tag for the reference to the Geometric Model
            /// </summary>
            ReferencedGeometricModel = 6,
        }

        /// <summary>
        /// Describe the feedback tags reported by the rule
        /// </summary>
        private enum ErrorTag : int
        {
            /// <summary>
            /// Feedback tag for point in void
            /// </summary>
            PointInVoid = 1000,

            /// <summary>
            /// Feedback tag for point external to terrain
            /// </summary>
            PointExternalToTerrain = 1001,
        }

        /// <summary>
        /// Option describing how the linear entity is draped on the surface
        /// </summary>
        private OptionEntry<DTMDrapeOption> m_drapeOption = new OptionEntry<DTMDrapeOption>(DTMDrapeOption.Triangles);


        /// <summary>
        /// Constructor of the class. Necessary of the Creation mecanism.
        /// </summary>
        protected ProfileByDTMOffsetRule() : base()
        {
        }

        /// <summary>
        /// Create a new intance of the rule
        /// </summary>
        internal static ProfileByDTMOffsetRule Create()
        {
            return new ProfileByDTMOffsetRule();
        }

        /// <summary>
        /// Constructor of the class. By this constructor, association to the Reference System will be automatically done
        /// </summary>
        /// <remarks>
        /// Warning The reference Linear should be related with the reference System. In the case it is not, the association told in remarks is not done.
        /// </remarks>
        /// <param name="civilModel"> The model where the rule owning the profile to target, reside</param>
        /// <param name="referenceSurfaceEntity">The surface entity containing the surface to drape the reference linear to</param>
        /// <param name="referenceLinearEntity">The linear entity that will be used as a reference that will be draped on the terrain</param>
        /// <param name="pointSelection">Option used to specify the point to pick from the reference element to drape on the terrain</param>
        /// <param name="profileAdjustment">Make in such way that the model cannot go lower than the surface plus the target profile or higher than the surface minus the profile vertically.</param>
        /// <param name="drapeOption">Specify how the linear entity will be drape on the surface</param>
        /// <param name="deltaz">Parameter to increase or decrease the value of the Z coordinate projected on the Dtm</param>
        /// <param name="horizontalOffset">Set the offset value of the target profile until adjusting</param>
        /// <param name="distanceDefinition">Options used to specify the start distance and end distances of the target profile</param>
        /// <param name="factory">The factory (CreationFactory(stock version or customize version) intervening in the entity creation</param>
        public ProfileByDTMOffsetRule(CivilModel civilModel, SurfaceEntity referenceSurfaceEntity, LinearEntity2dInPlan referenceLinearEntity, OptionEntry<PointSelectionOption> pointSelection, OptionEntry<ProfileAdjustment> profileAdjustment, OptionEntry<DTMDrapeOption> drapeOption, DeltaZEntry deltaz, SignedDistanceEntry horizontalOffset, DistanceDefinition distanceDefinition, BaseProfileEntityFactory factory)
            : this(civilModel, referenceSurfaceEntity, referenceLinearEntity, pointSelection, profileAdjustment, drapeOption, null, deltaz, horizontalOffset, distanceDefinition, factory)
        {
        }

        /// <summary>
        /// Constructor of the class. By this constructor, association to the Reference System will be automatically done
        /// </summary>
        /// <remarks>
        /// Warning The reference Linear should be related with the reference System. In the case it is not, the association told in remarks is not done.
        /// </remarks>
        /// <param name="civilModel"> The model where the rule owning the profile to target, reside</param>
        /// <param name="referenceSurfaceEntity">The surface entity containing the surface to drape the reference linear to</param>
        /// <param name="referenceLinearEntity">The linear entity that will be used as a reference that will be draped on the terrain</param>
        /// <param name="pointSelection">Option used to specify the point to pick from the reference element to drape on the terrain</param>
        /// <param name="profileAdjustment">Make in such way that the model cannot go lower than the surface plus the target profile or higher than the surface minus the profile vertically.</param>
        /// <param name="drapeOption">Specify how the linear entity will be drape on the surface</param>
        /// <param name="intervalDistance">Set the Value of the Interval distance</param>
        /// <param name="deltaz">Parameter to increase or decrease the value of the Z coordinate projected on the Dtm</param>
        /// <param name="horizontalOffset">Set the offset value of the target profile until adjusting</param>
        /// <param name="distanceDefinition">Options used to specify the start distance and end distances of the target profile</param>
        /// <param name="factory">The factory (CreationFactory(stock version or customize version) intervening in the entity creation</param>
        public ProfileByDTMOffsetRule(CivilModel civilModel, SurfaceEntity referenceSurfaceEntity, LinearEntity2dInPlan referenceLinearEntity, OptionEntry<PointSelectionOption> pointSelection, OptionEntry<ProfileAdjustment> profileAdjustment, OptionEntry<DTMDrapeOption> drapeOption, DistanceEntry intervalDistance, DeltaZEntry deltaz, SignedDistanceEntry horizontalOffset, DistanceDefinition distanceDefinition, BaseProfileEntityFactory factory)
           : base(civilModel, referenceLinearEntity, pointSelection, profileAdjustment, deltaz, distanceDefinition)
        {
            // These defaults replace only the local parameters after the base constructor has run.
            // The base still got the original deltaz and distanceDefinition, but the horizontal
            // offset default is what gets stored.
            if (deltaz == null)
                deltaz = new DeltaZEntry(0.0);

            if (horizontalOffset == null)
                horizontalOffset = new SignedDistanceEntry(0.0);

            if (distanceDefinition == null)
                distanceDefinition = new DistanceDefinition();

            m_drapeOption = drapeOption;

            // With no surface, the rule is bound to the reference linear's geometric model, so it
            // drapes on that model's default DTM. The reference linear must be non-null here.
            if (referenceSurfaceEntity != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedSurfaceEntity, referenceSurfaceEntity);
            else
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedGeometricModel, referenceLinearEntity.GeometricSpace.GeometricModel);

            this.AddEntry((uint)RuleEntryTag.HorizontalOffset, horizontalOffset);

            // With no interval entry, IntervalDistanceValue reads 0 and interval draping adds no
            // intermediate points.
            if(intervalDistance != null)
                this.AddEntry((uint)RuleEntryTag.IntervalDistance, intervalDistance);

            CreateGeometry(factory, false);

            // The target is linked to the draped surface only when the profile copies it exactly,
            // that is when the full length is used and there is no DeltaZ;
            // ToProjectFeaturizedEntity gives null otherwise.
            if (TargetProfileEntity != null)
                if (TargetProfileEntity.RepresentationOf != ToProjectFeaturizedEntity)
                    TargetProfileEntity.SetRepresentionOf(ToProjectFeaturizedEntity);
        }

        /// <summary>
        /// Sets as default DTM.
        /// </summary>
        internal void SetAsDefaultDTM()
        {
            // The explicit surface is removed first, so that the default DTM fallback in
            // ConstructTarget takes effect.
            if (this.ReferenceSurfaceEntity != null)
                RemoveReferenceEntity((uint)ReferenceTag.ReferencedSurfaceEntity, this.ReferenceSurfaceEntity);

            // The geometric model is added only when no 3D space can already be resolved, which
            // avoids adding a second reference.
            if (this.ReferenceThreeDSpace == null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedGeometricModel, ReferenceLinearEntity2d.GeometricSpace.GeometricModel);
        }

        /// <summary>
        /// Get/Set the DrapedOption parameter
        /// </summary>
        public OptionEntry<DTMDrapeOption> DrapeOption
        {
            get { return m_drapeOption; }
            set { m_drapeOption = value; }
        }

        /// <summary>
        /// Get a SignedDistanceEntry containing the horizontal offset to apply on the element to adjuste
        /// </summary>
        public SignedDistanceEntry HorizontalOffset
        {
            get { return (SignedDistanceEntry)(object)GetEntry((uint)RuleEntryTag.HorizontalOffset); }
        }

        /// <summary>
        /// Get a DistanceEntry containing the interval distance to use
        /// </summary>
        public DistanceEntry IntervalDistance
        {
            get { return (DistanceEntry)(object)GetEntry((uint)RuleEntryTag.IntervalDistance); }
        }

        /// <summary>
        /// Returns the distance entity value or 0 if not defined
        /// </summary>
        private double IntervalDistanceValue
        {
            get
            {
                if (IntervalDistance == null)
                    return 0;
                return IntervalDistance.Value;
            }
        }

        /// <summary>
        /// Gets the surface entity used as a reference for this rule
        /// </summary>
        public SurfaceEntity ReferenceSurfaceEntity
        {
            get { return GetReferenceEntity<SurfaceEntity>((uint)ReferenceTag.ReferencedSurfaceEntity); }
        }

        /// <summary>
        /// Sets the surface entity used as a reference for this rule.
        /// </summary>
        /// <param name="surface">The individual to add.</param>
        public void SetReferenceSurfaceEntity(SurfaceEntity surface)
        {
            // An existing surface is replaced, so the rule never holds two surface references.
            if (ReferenceSurfaceEntity != null)
                ReplaceReferenceEntity(ReferenceSurfaceEntity, surface);
            else
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedSurfaceEntity, surface);
        }

        /// <summary>
        /// Gets the Threed Space object this rules is related too
        /// </summary>
        public ThreeDSpace ReferenceThreeDSpace
        {
            get
            {
                // A directly referenced 3D space comes before the one reached through the
                // referenced geometric model.
                ThreeDSpace threeDSpace = GetReferenceEntity<ThreeDSpace>((uint)ReferenceTag.ReferencedThreedSpace);
                if (threeDSpace != null)
                    return threeDSpace;

                GeometricModel refGeometricModel = ReferenceGeometricModel;
                if (refGeometricModel != null)
                    return refGeometricModel.ThreeDSpace;

                return null;
            }
        }

        /// <summary>
        /// Gets the Geometric Model object this rules is related too
        /// </summary>
        public GeometricModel ReferenceGeometricModel
        {
            get { return GetReferenceEntity<GeometricModel>((uint)ReferenceTag.ReferencedGeometricModel); }
        }

        /// <summary>
        /// If Project the projection if done on this entity
        /// </summary>
        public override FeaturizedEntity ToProjectFeaturizedEntity
        {
            get
            {
                //Verify that the rule cannot apply on another profile
                if (StartDistance != null && EndDistance != null &&
                    ReferenceGeometry != null &&
                    Math.Abs(EndDistance.Value - StartDistance.Value - ReferenceGeometry.Length) > 0.001 || 
                    (DeltaZ != null && Math.Abs(DeltaZ.Value) > 0.0001))
                    return null;

                // An explicit surface comes before the default DTM of the 3D space, the same order
                // ConstructTarget uses to pick the surface to drape on.
                if (ReferenceSurfaceEntity != null)
                    return ReferenceSurfaceEntity;
                if (ReferenceThreeDSpace != null)
                    return ReferenceThreeDSpace.DefaultDTMEntity;

                return null;
            }
        }

        /// <summary>
        /// Gives the ability to the entity to itself decide if it is worth to represent the fact that there was a change on a specified object
        /// And thus to take part in the evaluation.
        /// </summary>
        /// <param name="changeInfo">Information about the change.</param>
        /// <returns><b>true</b> if we decide to consider the change, <b>false</b> otherwise.</returns>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (!base.HasImpact(changeInfo)) { return false; }

            GeometricModel geometricModel = changeInfo.CLRObject as GeometricModel;
            // A change on a geometric model that sits in its embedded 3D space is unwrapped one
            // level, so the 3D space test below sees it.
            if (geometricModel != null && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == geometricModel.ThreeDSpace)
            {
                changeInfo = changeInfo.EmbeddedObjectChange;
            }

            ThreeDSpace threeDSpace = changeInfo.CLRObject as ThreeDSpace;

            if (threeDSpace != null)
            {
                //Verify that the change is on the Application Data in the Nested DefaultDTMEntity
                if (changeInfo.IsOnEmbedded && (changeInfo.EmbeddedObjectChange.CLRObject == threeDSpace.DefaultDTMEntity) && changeInfo.EmbeddedObjectChange.IsOnApplicationData)
                {
                    return true;
                }
                else if (changeInfo.IsOnRelationship && (changeInfo.RelationshipChangeInfo.RelationClass.Name == "ThreeDSpace__DTMEntity_Default"))
                {
                    return true;
                }

                return false;

            }

            // A change that passed the base test and is not on a 3D space always counts.
            return true;
        }

        /// <summary>
        /// Gets all the entities which are interesting to update the rule upon.
        /// </summary>
        protected override IEnumerable<Entity> SynchronizableInterest
        {
            get
            {
                foreach (Entity e in base.SynchronizableInterest)
                {
                    yield return e;
                }

                SurfaceEntity surfaceEn = ReferenceSurfaceEntity;
                // An explicit surface is yielded nowhere here, so only a fallback default DTM is
                // added to the interests from this getter.
                if (surfaceEn == null)
                {
                    ThreeDSpace three = ReferenceThreeDSpace;
                    if (three == null && ReferenceLinearEntity2d != null)
                        three = ReferenceLinearEntity2d.GeometricSpace.GeometricModel.ThreeDSpace;

                    surfaceEn = three?.DefaultDTMEntity;
                    
                    if (surfaceEn != null)
                        yield return surfaceEn;
                }
            }
        }

        /// <summary>
        /// Constructs the target element to which the element to adjust should match.
        /// </summary>
        /// <param name="closedPlanGeometry">The characteristic of the X-Y plan geometrary</param>
        /// <param name="profileSpaceRange">The profile space range used to clip the profile geometry</param>
        /// <returns>The constructed target element.</returns>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            SurfaceElement surface = null;

            if (ReferenceSurfaceEntity != null)
                surface = ReferenceSurfaceEntity.SurfaceElement;
            else
            {
                ThreeDSpace three = ReferenceThreeDSpace;

                if (three == null && ReferenceLinearEntity2d != null)
                    three = ReferenceLinearEntity2d.GeometricSpace.GeometricModel.ThreeDSpace;

                surface = three?.DefaultDTMEntity?.SurfaceElement;
            }

            if (surface == null)
                return null;

            LinearElement refLinearElement = this.ReferenceGeometry;
            
            if (refLinearElement == null)
                return null;

            // The centroid option skips distance trimming and offset clipping and builds a flat
            // line through its own path.
            if (this.ElementPointSelectionOption.Value == PointSelectionOption.Centroid)
                return ConstructTargetCentroidMethod(surface);

            double startDist = StartDistance != null ? StartDistance.Value : double.NaN;
            double endDist = EndDistance != null ? EndDistance.Value : double.NaN;

            if (StartDistance != null && EndDistance != null)
            {
                // Reversed start and end distances are swapped so that the partial element below
                // is always taken forward.
                if (StartDistance.Value > EndDistance.Value)
                {
                    startDist = EndDistance.Value;
                    endDist = StartDistance.Value;   
                }
            }

            // The end is cut first, while distances still count from the original start; cutting
            // the start first would shift the values that endDist is measured against.
            if (!Double.IsNaN(endDist))
                refLinearElement = refLinearElement.GetPartialByDistances(refLinearElement.StartPoint.DistanceAlong, endDist);
            if (!Double.IsNaN(startDist))
                refLinearElement = refLinearElement.GetPartialByDistances(startDist, refLinearElement.EndPoint.DistanceAlong);

            // This keeps the reference before the offset; the offset clipping below projects onto
            // it.
            LinearElement refLinearElementOffset = refLinearElement;

            if (this.HorizontalOffset != null && this.HorizontalOffset.Value != 0)
            {
                var elementToReturn = refLinearElement.GetOffsetElement(this.HorizontalOffset.Value);
                // If the offset fails and gives null, the unoffset element is draped instead.
                if (elementToReturn != null)
                    refLinearElement = elementToReturn;
            }
         
            LinearPointCollection pts = refLinearElement.GetLinearPointCollectionBySelection(this.ElementPointSelectionOption.Value, 0, Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
            // Chord distances make X follow straight segment lengths between the stroked points,
            // which is the measure that the interval drape compares against.
            pts.ResetToUseChordDistanceAlong();

            // This null check runs after the collection has already been used on the line above,
            // so it only guards the count.
            if (pts == null || pts.Count < 2)
                return null;

            ProfileElement profile = null;

            if (this.ElementPointSelectionOption.Value == PointSelectionOption.Ends)
            {
                // The two DrapeLinear calls differ only in their first flag, which triangle
                // draping sets false. The interval option then keeps the same triangle breaks and
                // adds points at fixed steps.
                if (DrapeOption.Value == DTMDrapeOption.Triangles)
                    profile = surface.DrapeLinear(pts, false, true);
                else if (DrapeOption.Value == DTMDrapeOption.Interval)
                    profile = ConstructTargetByInterval(refLinearElement, surface);
                else
                    profile = surface.DrapeLinear(pts, true, true);
            }
            else
            {
                profile = GetProfileFromSelectedPoints(surface, pts);
            }

            if (profile == null)
                return null;

            // A zero or missing DeltaZ leaves the heights unchanged; any other value shifts the
            // whole profile vertically before adjustment.
            if (DeltaZ != null && DeltaZ.Value != 0)
                profile = profile.GetOffsetProfile(DeltaZ.Value);
                         
            //Ajust and clip the profile so that it does not extend the reference geometry
            profile = Helpers.ApplyProfileAdjustment(profile, this.ProfileAdjustmentOption.Value);

            // Modify the projected profile (corresponding to the TopProfile in this case)
            // in order to make sure that no TopProfile point X spans outside the TopProfile LinearElement bounds.
            if (this.HorizontalOffset != null && this.HorizontalOffset.Value != 0)
            {
                // The profile is paired with the offset plan geometry whose points it was draped
                // from, so each stroked point has plan coordinates and a height on the same chord
                // distances.
                CompoundElement composite = new CompoundElement(pts.LinearElement, profile);
       
                List<DPoint3d> originalPts = new List<DPoint3d>();

                double newLowX = 0, lowX = 0;

                foreach (LinearPoint pt in composite.StrokeByProfileChord(0.0))
                {
                    LinearPoint cutPoint = null;

                    // Each point of the offset geometry is projected back onto the unoffset
                    // reference, so the rebuilt profile is measured in the reference's own
                    // distances along rather than in the longer or shorter offset path.
                    LinearPointCollection projected = refLinearElementOffset.ProjectPointOnPerpendicularAll(pt.Coordinates);

                    // A point with no perpendicular foot on the reference has no place on its
                    // distance axis and is dropped; if fewer than two points remain, the draped
                    // profile is kept unchanged.
                    if (projected.Count == 0)
                        continue;

                    //Take the closest point for the same profile
                    if (projected.Count > 1)
                    {
                        // On a curved reference one point can have several perpendicular feet. The
                        // expected foot assumes the reference advances as far as the offset path
                        // did since the last kept point: with newLowX 40, lowX 38 and pt at 41, it
                        // expects 43.
                        double expectedDistanceAlong = newLowX + pt.DistanceAlong - lowX;
                        double delta = double.MaxValue;
                        foreach (LinearPoint p in projected)
                        {
                            // Feet behind the last kept distance are skipped so that X never goes
                            // backwards; if every foot lies behind, cutPoint stays null and the
                            // point is dropped.
                            if (p.DistanceAlong >= newLowX)
                            {
                                double tmpDelta = Math.Abs(p.DistanceAlong - expectedDistanceAlong);
                                if (tmpDelta < delta)
                                {
                                    delta = tmpDelta;
                                    cutPoint = p;
                                }
                            }
                        }
                    }
                    else
                        cutPoint = projected[0];
                    
                       
                    if (cutPoint != null)
                    {
                        // The pair of matched distances is kept for the next point, so the
                        // expected distance follows the last accepted match rather than the start
                        // of the element.
                        newLowX = cutPoint.DistanceAlong;
                        lowX = pt.DistanceAlong;

                        // X is the distance on the reference and Y is the height read from the
                        // draped profile at the stroked point's parameter, so the heights are
                        // unchanged and only the horizontal spacing is remapped.
                        originalPts.Add(new DPoint3d(cutPoint.DistanceAlong, composite.GetZAtParameter(pt.Parameter), 0));
                    }
                }

                if (originalPts.Count > 1)
                    profile = new ProfileLineString(originalPts.ToArray());
            }
                     
            // Set the project Profile at the same level of the reference geometry profile into the reference element
            // _____ (ref)profile
            // .___  target       ---> must be translated __________
            if (profile != null)
            {
                // The profile was built from a trimmed element whose distances start at zero.
                // Adding the extended geometry shift and the start distance moves it back onto the
                // reference's distance axis; for example a shift of 0 and a start of 25 moves a
                // point at 10 to 35.
                double profileShift = Helpers.GetProfileShiftForExtendedGeoemtry(this.ReferenceLinearEntity2d.BaseGeometry, this.ReferenceLinearEntity2d.BaseIntervalExtendedGeometry) + (double.IsNaN(startDist) ? 0 : startDist);

                if (profileShift != 0)
                    profile = profile.GetShiftedProfileAlongX(profileShift);          
            }

            return profile;
        }

        /// <summary>
        /// Construct the projected profile using an interval distance
        /// </summary>
        private ProfileElement ConstructTargetByInterval(LinearElement refLinearElement, SurfaceElement surfaceElement)
        {
            // An interval distance of 0, whether unset or set to 0, means no intermediate points
            // are added, and each cell keeps only its two ends.
            LinearPointCollection intervalPoints = IntervalDistanceValue == 0? null : refLinearElement.StrokeByStep(IntervalDistanceValue, StrokingByStepMethod.AlwaysStrokeEndPoint);
            List<ProfileElement> cells = new List<ProfileElement>();

            foreach (var pair in GetIntervals(surfaceElement, refLinearElement))
            {
                List<DPoint3d> pts = new List<DPoint3d>();
                // In a draped cell, X is the distance and Y is the height, so Y is used here as
                // the profile height.
                pts.Add(new DPoint3d(pair.Item1.Coordinates.X, pair.Item1.Coordinates.Y));

                if (intervalPoints != null)
                {
                    foreach (LinearPoint interval in intervalPoints)
                    {
                        // Interval points are in order along the element. Points at or before the
                        // cell start are skipped, and the loop stops at the first point at or
                        // beyond the cell end, so every added point lies strictly inside the cell.
                        if (interval.ChordDistance <= pair.Item1.Coordinates.X)
                            continue;
                        else if (pair.Item2.Coordinates.X <= interval.ChordDistance)
                            break;

                        // Each interval height is read again from the surface at the plan
                        // position; a null drape result is not handled here.
                        pts.Add(new DPoint3d(interval.ChordDistance, surfaceElement.DrapePoint(interval.Coordinates).Coordinates.Z));
                    }
                }

                pts.Add(new DPoint3d(pair.Item2.Coordinates.X, pair.Item2.Coordinates.Y));
                cells.Add(ProfileLineString.Create1(pts.ToArray()));
            }

            // A single covered stretch is returned as itself rather than wrapped in a complex.
            if (cells.Count == 1)
                return cells.First();

            if (cells.Count > 0)
                return new ProfileComplex(cells.ToArray());

            return null;
        }


        /// <summary>
        /// Gets the start and end points of each draped part of the reference element
        /// </summary>
        private IEnumerable<Tuple<LinearPoint, LinearPoint>> GetIntervals(SurfaceElement surfaceElement, LinearElement refElement)
        {
            var pts = refElement.GetLinearPointCollectionBySelection(PointSelectionOption.Ends, 0, Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
            // Separate cells in a complex mark stretches that are covered by terrain, so every gap
            // between cells stays a gap in the interval profile.
            var linearCell = surfaceElement.DrapeLinear(pts, false, true);
            if (linearCell == null)
            {
                yield break;
            }
            else if (linearCell as ProfileComplex != null)
            {
                foreach (ProfileElement linear in linearCell as ProfileComplex)
                {
                    yield return new Tuple<LinearPoint, LinearPoint>(linear.StartPoint, linear.EndPoint);
                }
            }
            else
            {
                yield return new Tuple<LinearPoint, LinearPoint>(linearCell.StartPoint, linearCell.EndPoint);
            }
        }

        /// <summary>
        /// Preform an action before the evaluation action occurs.
        /// </summary>
        /// <param name="objectSpace"> The current object space in which the tracker works.</param>
        protected override void PreEvaluateTarget(IObjectTracker objectSpace)
        {
            // The represented surface is checked again before each evaluation, because changes to
            // the distances, DeltaZ or surface can change it.
            if (this.TargetProfileEntity != null && this.TargetProfileEntity.RepresentationOf != ToProjectFeaturizedEntity)
                this.TargetProfileEntity.SetRepresentionOf(ToProjectFeaturizedEntity);
        }

        /// <summary>
        /// Preform an action when the evaluation is done.
        /// </summary>
        protected override void PostEvaluateTarget(ProfileElement geometry)
        {
            // An Invalid state from an earlier evaluation is reset to UnDefined after each
            // evaluation.
            if (this.TargetProfileEntity != null && this.TargetProfileEntity.State == State.Invalid)
                this.TargetProfileEntity.State = State.UnDefined;
        }

        /// <summary>
        /// Gets the profile from the points given
        /// </summary>
        /// <param name="element">Element drapped</param>
        /// <param name="pts">Points collected</param>
        /// <returns>The profile built from the draped points, or null if fewer than two points could be draped</returns>
        private ProfileElement GetProfileFromSelectedPoints(SurfaceElement element, LinearPointCollection pts)
        {
            // Earlier point statuses are cleared first, so only points from this evaluation are
            // reported.
            this.RemoveObjectStatus((uint)ErrorTag.PointInVoid);
            this.RemoveObjectStatus((uint)ErrorTag.PointExternalToTerrain);

            List<DPoint3d> projectedPts = new List<DPoint3d>();
            int nProjectedPts = 0;

            foreach (LinearPoint pt in pts)
            {
                DrapedPoint dpt = element.DrapePoint(pt.Coordinates);

                if (dpt != null)
                {
                    if (dpt.Code == DTMDrapedPointCode.InVoid)
                    {
                        var feeb = AddGeometricObjectStatus("VERTICALGEOMETRY", ObjectStatusCategory.ObjectStatusCategoryType.Error, (uint)ErrorTag.PointInVoid, "ProfileByDTMOffsetRule", StringLocalizer.Instance.GetLocalizedString("PointInVoid"), StringLocalizer.Instance.GetLocalizedString("PointInVoidIgnored"), pt.Coordinates, ReferenceLinearEntity2d.GeometricSpace);
                        feeb.IsClearable = true;

                        // If an invalid point follows exactly one good point, that lone point is
                        // removed because it cannot form a segment. After two or more good points
                        // nothing is removed, and the next good point joins across the gap.
                        if (nProjectedPts == 1)
                        {
                            projectedPts.RemoveAt(0);
                            nProjectedPts = 0;
                        }
                    }
                    else if (dpt.Code == DTMDrapedPointCode.OutOfCoverage)
                    {
                        var feeb = AddGeometricObjectStatus("VERTICALGEOMETRY", ObjectStatusCategory.ObjectStatusCategoryType.Error, (uint)ErrorTag.PointExternalToTerrain, "ProfileByDTMOffsetRule", StringLocalizer.Instance.GetLocalizedString("PointExternalToTerrain"), StringLocalizer.Instance.GetLocalizedString("PointExternalToTerrainIgnored"), pt.Coordinates, ReferenceLinearEntity2d.GeometricSpace);
                        feeb.IsClearable = true;

                        if (nProjectedPts == 1)
                        {
                            projectedPts.RemoveAt(0);
                            nProjectedPts = 0;
                        }
                    }
                    else
                    {
                        // X is the distance along of the source point and Y is the draped height.
                        DPoint3d newDPt = new DPoint3d(pt.DistanceAlong, dpt.Coordinates.Z);

                        projectedPts.Add(newDPt);

                        nProjectedPts++;
                    }
                }
            }

            if (projectedPts.Count < 2)
                return null;

            if (projectedPts.Count == 2)
                return new ProfileLine(projectedPts[0], projectedPts[1]);

            List<ProfileLine> profileCells = new List<ProfileLine>();

            for (int i = 0; i < projectedPts.Count - 1; i++)
            {
                // Points that share an X, within tolerance, would make a vertical segment and are
                // not joined; the next segment starts from the second of them.
                if (!ComparisonHelpers.DistancesNearEqual(projectedPts[i + 1].X - projectedPts[i].X, 0))
                    profileCells.Add(new ProfileLine(projectedPts[i], projectedPts[i + 1]));
            }

            ProfileElement[] profileCellTab = profileCells.ToArray();

            return new ProfileComplex(profileCellTab);
        }

        /// <summary>
        /// Constructs using the centroid method
        /// </summary>
        /// <param name="surface">surface in which the target profile is constructed</param>
        /// <returns> created profile</returns>
        private ProfileElement ConstructTargetCentroidMethod(SurfaceElement surface)
        {
            DPoint3d centroidPt = new DPoint3d(0,0,0);

            LinearElement refLinear = this.ReferenceLinearElementAdjusted;

            // HorizontalOffset is read without a null check here, unlike in ConstructTarget.
            if (this.HorizontalOffset.Value != 0)
            {
                var linear = refLinear.GetOffsetElement(this.HorizontalOffset.Value);
                if (linear != null)
                    refLinear = linear;
            }

            // Only closed element types use the area centroid; open elements use their midpoint at
            // half length.
            if (refLinear.GetType() == typeof(ClosedLinearComplex) || refLinear.GetType() == typeof(ClosedLineString))
                centroidPt = refLinear.GetCentroid(0.001);
            else
                centroidPt = refLinear.GetPointAtDistanceOffset((refLinear.Length / 2), 0).Coordinates;

            DrapedPoint centroidPtDrapped = surface.DrapePoint(centroidPt);

            // A centroid in a void or outside the terrain is reported and gives no profile,
            // because one point is all this method drapes.
            if (centroidPtDrapped.Code == DTMDrapedPointCode.InVoid)
            {
                var feeb = AddGeometricObjectStatus("VERTICALGEOMETRY", ObjectStatusCategory.ObjectStatusCategoryType.Error, (uint)ErrorTag.PointInVoid, "ProfileByDTMOffsetRule", StringLocalizer.Instance.GetLocalizedString("PointInVoid"), StringLocalizer.Instance.GetLocalizedString("PointInVoidIgnored"), centroidPtDrapped.Coordinates, ReferenceLinearEntity2d.GeometricSpace);
                feeb.IsClearable = true;
                return null;
            }
            else if (centroidPtDrapped.Code == DTMDrapedPointCode.OutOfCoverage)
            {
                var feeb = AddGeometricObjectStatus("VERTICALGEOMETRY", ObjectStatusCategory.ObjectStatusCategoryType.Error, (uint)ErrorTag.PointExternalToTerrain, "ProfileByDTMOffsetRule", StringLocalizer.Instance.GetLocalizedString("PointExternalToTerrain"), StringLocalizer.Instance.GetLocalizedString("PointExternalToTerrainIgnored"), centroidPtDrapped.Coordinates, ReferenceLinearEntity2d.GeometricSpace);
                feeb.IsClearable = true;
                return null;
            }

            DPoint3d dpt = centroidPtDrapped.Coordinates;

            double z = dpt.Z;

            // DeltaZ is added directly here, even when it is 0.
            if (DeltaZ != null)
                z += DeltaZ.Value;

            double xmin = 0; 

            //If necessary we decale the profile position
            if (this.IsNeedsCutting)
                xmin = this.StartCutDistance;

            DPoint3d ptCentriod = new DPoint3d(xmin, z, 0);

            DPoint3d ptEnd = new DPoint3d(xmin + refLinear.Length, z, 0);

            return new ProfileLine(ptCentriod, ptEnd);
        }

        /// <summary>
        /// Compare the profile element
        /// </summary>
        private int CompareProfileElement(ProfileElement el1, ProfileElement el2)
        {
            //Compare X
            if (el1.StartPoint.Coordinates.X < el2.StartPoint.Coordinates.X)
                return -1;
            else if (el1.StartPoint.Coordinates.X > el2.StartPoint.Coordinates.X)
                return 1;

            //Compare Y
            if (el1.StartPoint.Coordinates.Y > el2.StartPoint.Coordinates.Y)
                return -1;
            else if (el1.StartPoint.Coordinates.Y < el2.StartPoint.Coordinates.Y)
                return 1;

            // When the start X and start Y are equal, the element with the steeper end slope sorts
            // first, and a full tie returns 1, so this order is never 0 for two elements.
            if (el1.GetSlopeAtX(el1.EndPoint.Coordinates.X) > el2.GetSlopeAtX(el2.EndPoint.Coordinates.X))
                return -1;
            else
                return 1;
        }

        /// <summary>
        /// Determines whether the specified entry is enabled.
        /// </summary>
        /// <param name="entry">The entry being inquired.</param>
        /// <returns>true if enabled, false otherwise</returns>
        protected override bool IsEntryActive(Entry entry)
        {
            // Distance along entries are turned off for this rule whatever the base decides.
            return !(entry is DistanceAlongEntry) && base.IsEntryActive(entry);
        }

        /// <summary>
        /// Performs a check on the integrity of the object. You should optionally override this member in derived classes to have
        /// IsValid perform a deep check on all components.
        /// </summary>
        /// <param name="report">The report to which you should add entries of types Log and Error when detecting issues.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // The first argument true marks this log as an error, so a missing offset fails the
            // integrity check.
            if (this.HorizontalOffset == null)
                report.AddLog(
                    true,
                    /*A log of type error will lead to a failure of the model integrity test where this is done*/
                    this,
                    " : Missing HorizontalOffset.");
        }

    }
}
