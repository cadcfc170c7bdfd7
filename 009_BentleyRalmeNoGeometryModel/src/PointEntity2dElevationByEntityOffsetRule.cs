/*
 * Sets the active elevation of a referenced 2D plan point, or of each point in a referenced
 * ordered point list, to a height read from another geometric entity plus a signed offset. The
 * constructor stores both references and the offset entry and computes once with no object
 * tracker; Evaluate repeats the same computation with the tracker so the changed point is
 * persisted. CalculateElevation tries the reference as a plan linear entity with an active
 * profile, a 3D linear entity, a profile, a DTM and a mesh surface, in that order, and the first
 * branch whose test passes returns. Inside a branch, a failed projection or drape leaves the
 * height at 0, so the result is just the offset. GetTargetChangesInternal reports as modified the
 * 3D counterpart of the same point shapes that the computation writes to.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using static Bentley.RalmeNo.LinearGeometry.LinearUtilities;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Formatting.DialogFormatting;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// PointEntity2dElevationByEntityOffsetRule
    /// This class implement  rule that calculates the elevation of a 2d point based on an other semantic entity geometry
    /// </summary>
    public class PointEntity2dElevationByEntityOffsetRule : EnhancedRule
    {
        #region internals

        /// <summary>
        /// Default Constructor internals used 
        /// </summary>
        internal static PointEntity2dElevationByEntityOffsetRule Create()
        {
            return new PointEntity2dElevationByEntityOffsetRule();
        }

        ///<summary>
        /// Default constructor
        /// </summary>
        protected PointEntity2dElevationByEntityOffsetRule() : base() { }
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="model"> Civil model</param>
        /// <param name="entity"> Referenced Entity from which the elevation is constructed </param>
        /// <param name="referencePoint"> Reference Point to update </param>
        /// <param name="offset">Signed offset"</param>
        public PointEntity2dElevationByEntityOffsetRule(CivilModel model, GeometricEntity entity, PointFeaturizedEntity referencePoint, SignedDistanceEntry offset)
            : base(model)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedGeometricEntity, entity);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencePointFeaturizedEntity, referencePoint);
            // The rule keeps the result of ShallowCopy rather than the caller's entry object.
            AddEntry((uint)EntryTag.Offset, offset.ShallowCopy());
            // Elevations are written here at construction; with a null tracker nothing is
            // persisted until Evaluate runs.
            ConstructTraget(null);
        }
        #endregion

        #region tag
        private enum ReferenceTag
        {
            ReferencePointFeaturizedEntity = 0,
            ReferencedGeometricEntity = 1,
        }

        private enum EntryTag
        {
            Offset = 2,
        }
        #endregion
        #region Properties
        /// <summary>
        /// Gets reference Point feautrized entity
        /// </summary>
        protected PointFeaturizedEntity ReferencePoint
        {
            get { return GetReferenceEntity<PointFeaturizedEntity>((uint)ReferenceTag.ReferencePointFeaturizedEntity); }
        }

        /// <summary>
        /// Gets  or sets the Geometric entity refernce that contribute to the target elevation 
        /// </summary>
        public GeometricEntity ReferenceGeometricEntity
        {
            get { return GetReferenceEntity<GeometricEntity>((uint)ReferenceTag.ReferencedGeometricEntity); }
            // The current reference is removed first so the tag holds only the new entity, which
            // is re-added as mandatory.
            set { RemoveReferenceEntity((uint)ReferenceTag.ReferencedGeometricEntity, ReferenceGeometricEntity); AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedGeometricEntity, value); }
        }

        /// <summary>
        /// Gets the offset entry
        /// </summary>
        /// <value> The offset </value>
        public SignedDistanceEntry Offset
        {
            get { return GetEntry((uint)EntryTag.Offset) as SignedDistanceEntry; }
        }
        #endregion

        #region Methode
        /// <summary>
        /// Construct an elelevation  based on the reference geometric entity and the curren point.
        /// </summary>
        /// <param name="refPoint"> Point whose elevation is computed</param>
        protected double CalculateElevation(DPoint3d refPoint)
        {
            // Every branch starts from 0, so a projection or drape that returns null yields a
            // result equal to the offset alone.
            double z = 0.0;

            // The profile test is the only gate: a plan linear entity with no active extended
            // profile skips this branch and falls through the later type checks.
            LinearEntity2dInPlan refAsLinear2d = ReferenceGeometricEntity as LinearEntity2dInPlan;
            if (refAsLinear2d?.ActiveProfileBaseIntervalExtendedGeometry != null)
            {
                // The point is projected onto the extended plan geometry, and its distance along
                // is read as X on the profile; e.g. distance 120, profile Y at 120 = 35.2, offset
                // -0.5 gives 34.7.
                Bentley.RalmeNo.LinearGeometry.LinearPoint pt = refAsLinear2d.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(refPoint);
                if (pt != null)
                    z = refAsLinear2d.ActiveProfileBaseIntervalExtendedGeometry.GetYAtX(pt.DistanceAlong);
                return z + Offset.Value;
            }

            LinearEntity3d refAsLinear3d = ReferenceGeometricEntity as LinearEntity3d;
            if (refAsLinear3d != null)
            {
                Bentley.RalmeNo.LinearGeometry.LinearElement baseGeo = refAsLinear3d.BaseGeometry;
                // When the base geometry has a profiled view, the Z comes from that view at the
                // projected parameter.
                var asProfiled = baseGeo?.GetAsProfiledElement();
                if (asProfiled != null)
                {
                    Bentley.RalmeNo.LinearGeometry.LinearPoint pt = asProfiled.ProjectPointOnPerpendicular(refPoint);
                    if (pt != null)
                        z = asProfiled.GetZAtParameter(pt.Parameter);
                }
                else
                {
                    // A complex with no profiled view is resolved to the sub-element at the
                    // projected parameter, then the point is projected again onto that sub-element
                    // to get a parameter on it; if the first projection fails, baseGeo stays the
                    // complex, its profiled view is null again, and z stays 0.
                    if (baseGeo is LinearComplex cplx)
                    {
                        Bentley.RalmeNo.LinearGeometry.LinearPoint pt = cplx.ProjectPointOnPerpendicular(refPoint);
                        if (pt != null)
                            baseGeo = cplx.GetSubLinearElementAtParameter(pt.Parameter);
                        asProfiled = baseGeo?.GetAsProfiledElement();
                        if (asProfiled != null)
                        {
                            pt = asProfiled.ProjectPointOnPerpendicular(refPoint);
                            if (pt != null)
                                z = asProfiled.GetZAtParameter(pt.Parameter);
                        }
                    }
                    else
                    {
                        // Any other element gives the Z of the projected point itself.
                        Bentley.RalmeNo.LinearGeometry.LinearPoint pt = baseGeo.ProjectPointOnPerpendicular(refPoint);
                        if (pt != null)
                            z = pt.Coordinates.Z;
                    }
                }
                return z + Offset.Value;
            }

            ProfileEntity refAsProfile = ReferenceGeometricEntity as ProfileEntity;
            if (refAsProfile != null)
            {
                // In long-section space the point's X is already a distance along, so it is read
                // straight off the extended profile.
                if (ReferencePoint.GeometricSpace.GeometricSpaceType == GeometricSpaceType.LongSectionSpace)
                    z = refAsProfile.BaseProfileIntervalExtendedGeometry.GetYAtX(refPoint.X);
                else if (ReferencePoint.GeometricSpace.GeometricSpaceType == GeometricSpaceType.PlanSpace
                         || ReferencePoint.GeometricSpace.GeometricSpaceType == GeometricSpaceType.ThreeDSpace)
                      {

                    // In plan or 3D space the point is first projected onto the alignment that
                    // owns the profile's long-section space; other space types, or a profile
                    // outside a long-section space, leave z at 0.
                    LongSectionSpace longSpace = refAsProfile.GeometricSpace as LongSectionSpace;
                    if (longSpace != null)
                    {
                        Bentley.RalmeNo.LinearGeometry.LinearPoint pt = longSpace.LinearDefinition.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(refPoint);
                        if (pt != null)
                            z = refAsProfile.BaseProfileIntervalExtendedGeometry.GetYAtX(pt.DistanceAlong);
                    }
                }
                return z + Offset.Value;
            }

            DTMEntity refAsDTMEntity = ReferenceGeometricEntity as DTMEntity;
            if (refAsDTMEntity?.DTM != null)
            {
                // The DTM height is taken from the draped point's coordinates.
                Bentley.TerrainModelNET.DTMDrapedPoint pt = refAsDTMEntity.DTM.DrapePoint(refPoint);
                if (pt != null)
                    z = pt.Coordinates.Z;
                return z + Offset.Value;
            }

            MeshSurfaceEntity refAsMeshEntity = ReferenceGeometricEntity as MeshSurfaceEntity;
            if (refAsMeshEntity?.SurfaceElement != null)
            {
                Bentley.RalmeNo.Geometry.DrapedPoint pt = refAsMeshEntity.SurfaceElement.DrapePoint(refPoint);
                // Drapes coded External or Void are ignored, so a point off the mesh or in a hole
                // gets only the offset.
                if (pt != null && pt.Code != Bentley.TerrainModelNET.DTMDrapedPointCode.External 
                    && pt.Code != Bentley.TerrainModelNET.DTMDrapedPointCode.Void)
                    z = pt.Coordinates.Z;
                return z + Offset.Value;
            }
            // A reference that matches no branch contributes no height.
            return  Offset.Value;
        }

        /// <summary>
        /// The whole ReferencePoint is persisted, so for a point list it is persisted once per
        /// point written.
        /// </summary>
        private void SetElevation(IObjectTracker objectTracker, PointEntity2dInPlan point, double elevation)
        {
            point.SetActiveElevation(elevation);
            if (objectTracker != null)
                objectTracker.PersistChanges(ReferencePoint);
        }

        /// <summary>
        /// Only a single plan point or a point ordered list is handled; any other reference type
        /// leaves everything unchanged.
        /// </summary>
        private void ConstructTraget(IObjectTracker objectTracker)
        {
            PointEntity2dInPlan point2d = ReferencePoint as PointEntity2dInPlan;
            if (point2d != null)
                SetElevation(objectTracker, point2d, CalculateElevation(point2d.Coordinates));
            else
            {
                PointOrderedList ptList = ReferencePoint as PointOrderedList;
                if (ptList != null)
                {
                    // Each point in the list gets its own elevation from its own coordinates
                    // against the same reference.
                    foreach (PointEntity2dInPlan point in ptList.PointEntities)
                        SetElevation(objectTracker, point, CalculateElevation(point.Coordinates));
                }
            }
        }

        #endregion

        #region Overrides
        /// <summary>
        /// Perform the actual evaluation.
        /// </summary>
        /// <param name="objectTracker">An optional object tracker.</param>
        /// <param name="changeEvents">A list of changes that led to this evaluation.</param>
        /// <param name="info">Cyclic dependency information.</param>
        /// <returns>A report object describing the evaluation result.</returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // The report is always Successful, even when no branch matched and only the offset was
            // written.
            ConstructTraget(objectTracker);
            return new RuleEvaluationReport(RuleProcessingStatus.Successful);
        }

        /// <summary>
        /// Gets target changes this rule is going to cause when it is fired right now.
        /// </summary>
        /// <returns>Target changes.</returns>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            PointEntity2dInPlan point2d = ReferencePoint as PointEntity2dInPlan;
            if (point2d != null)
            {
                // The impact names the 3D point that is active for the plan point, not the plan
                // point itself.
                yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Modified, point2d.ActivePointEntity3d, false, false);
            }
            else
            {
                PointOrderedList ptList = ReferencePoint as PointOrderedList;
                if (ptList != null)
                {
                    // For a list, one impact covers the active 3D point group rather than each
                    // point.
                    yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Modified, ptList.Active3dPointGroup, false, false);
                }
            }
        }

        /// <summary>
        /// The CheckIntegrity evaluation.
        /// </summary>
        /// <param name="report">Report of model integrity state.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Each missing item is logged separately, so a rule lacking several gets several
            // entries.
            if (ReferencePoint == null)
                report.AddLog(true, this, " : Missing  ReferencePoint.");
            if (ReferenceGeometricEntity == null)
                report.AddLog(true, this, " : Missing  ReferenceGeometricEntity.");
            if (Offset == null)
                report.AddLog(true, this, " : Missing  Offset.");
        }
        #endregion
    }
}
