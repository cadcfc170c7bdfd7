using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Structs;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Dgn;

using Bentley.RalmeNo.Objects.RuleManagement;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Defines a rule to construct orthographic perimeter target element by a surface entity.
    /// The target element will be recreated every time the surface entity is modified.
    /// </summary>
    public class PerimeterBySurfaceEntityRule : BaseLinEnt3dRule
    {
        #region Constructors

        /// <summary>
        /// Protected default constructor
        /// </summary>
        protected PerimeterBySurfaceEntityRule()
            : base()
        {
        }

        /// <summary>
        /// Factory constructor for restoring from XML
        /// </summary>
        internal static PerimeterBySurfaceEntityRule Create()
        {
            return new PerimeterBySurfaceEntityRule();
        }

        /// <summary>
        /// Constructor by civil model and base surface entity
        /// </summary>
        public PerimeterBySurfaceEntityRule(CivilModel civilModel, NamedEntity surfaceEntity)
            : base(civilModel)
        {
            // Only these four exact runtime types are accepted; a subclass fails the equality
            // test, and any other type leaves the rule with no surface reference, so
            // ConstructTarget then returns null.
            if(surfaceEntity.GetType() == typeof(DTMEntity)
                || surfaceEntity.GetType() == typeof(MeshSurfaceEntity)
                || surfaceEntity.GetType() == typeof(RoadwayDesigner.Corridor)
                || surfaceEntity.GetType() == typeof(CivilCell))
            {
                this.AddMandatoryReferenceEntity((uint)ReferenceTags.SurfaceEntity, surfaceEntity);
            }
        }

        /// <summary>
        /// Constructor by civil model and base surface entity, and geometric factory
        /// </summary>
        public PerimeterBySurfaceEntityRule(CivilModel civilModel, NamedEntity surfaceEntity, ILinearEntity3dFactory factory)
            : base(civilModel)
        {
            // Unlike the two-argument constructor, this one adds the reference without checking
            // its type and builds the geometry at once, allowing an unevaluated result.
            this.AddMandatoryReferenceEntity((uint)ReferenceTags.SurfaceEntity, surfaceEntity);
            CreateGeometry(factory, false);
        }

        internal enum ReferenceTags { SurfaceEntity = 1 };
        enum TargetTags { Perimeter = 1 };

        /// <summary>
        /// Surface entity referenced by the rule.
        /// </summary>
        public NamedEntity NamedEntityReference { get { return GetReferenceEntity<NamedEntity>((uint)ReferenceTags.SurfaceEntity); } }

        /// <summary>
        /// Get the evaluation mode for this instance of the rule.
        /// </summary>
        public override EvaluationMode EvaluationMode
        {
            // Event driven: the target is rebuilt when a referenced entity reports a change, not
            // on every evaluation pass.
            get { return RalmeNo.Objects.RuleManagement.EvaluationMode.EventDriven; }
        }

        /// <summary>
        /// Constructs the contained target element according to the input arguments and the rule contract.
        /// </summary>
        /// <returns>The linear element representing the rule target.</returns>
        protected override LinearElement ConstructTarget()
        {
            // A surface type other than terrain, mesh, corridor or cell falls through every branch
            // below and yields null.
            NamedEntity surfaceEntity = NamedEntityReference;
            if (surfaceEntity == null)
                return null;

            ClosedLineString3d cls = null;

            if (surfaceEntity.GetType() == typeof(DTMEntity))
            {
                // The terrain boundary is used as returned, keeping its elevations; only the
                // corridor branch flattens its points to zero height.
                DPoint3d[] perimeterPoints = (surfaceEntity as DTMEntity).DTM.GetBoundary();
                if (perimeterPoints != null)
                {
                    cls = new ClosedLineString3d(perimeterPoints);
                }
                else
                    return null;
            }
            else if (surfaceEntity.GetType() == typeof(MeshSurfaceEntity))
            {
                // The mesh's outer boundary, which comes before its holes, is used as the terrain
                // boundary is, keeping its elevations.
                DPoint3d[][] boundaries = CivilPolyfaceHeader.GetTopologicalBoundaries((surfaceEntity as MeshSurfaceEntity).Surface.Polyface);
                if (boundaries != null && boundaries.Length > 0)
                    cls = new ClosedLineString3d(boundaries[0]);
            }
            else if (surfaceEntity.GetType() == typeof(RoadwayDesigner.Corridor))
            {
                #region Corridor
                RoadwayDesigner.Corridor corridor = surfaceEntity as RoadwayDesigner.Corridor;
                if (corridor == null || corridor.ExteriorBoundary3d == null || corridor.ExteriorBoundary3d.PlanGeometry == null)
                {
                    return null;
                }
                // Curved parts of the plan boundary are stroked into chords so that the outline
                // can be held as a line string.
                DPoint3d[] pts = corridor.ExteriorBoundary3d.PlanGeometry.StrokeByChord(Helpers.DefaultCurveStroking).GetVertices();

                // Two points or fewer cannot enclose an area, so no outline is built.
                if (pts == null || pts.Length <= 2)
                {
                    return null;
                }
                List<DPoint3d> points = new System.Collections.Generic.List<DPoint3d>();
                foreach (DPoint3d p in pts)
                {
                    // Z is forced to zero so the outline is flat, and duplicate checks compare
                    // plan positions only.
                    DPoint3d pt = new DPoint3d(p.X, p.Y, 0);
                    // Consecutive points within the point tolerance are dropped so the closed
                    // string has no zero-length segments.
                    if (points.Count != 0 && points.Last().Distance(pt) <= ComparisonHelpers.POINT_TOLERANCE)
                        continue;

                    points.Add(pt);
                }
     
                // Colinear points are removed in plan using the corridor clipping tolerance; this
                // can reduce the count below three, which is checked next.
                points = Helper.RemoveColinearPoints2D(points.ToArray(), Helper.CorridorClippingBoundaryTol);

                if(points.Count > 2)
                {
                    cls = new ClosedLineString3d(points.ToArray());
                }

                else
                {
                    return null;
                }
                #endregion
            }
            else if (surfaceEntity.GetType() == typeof(CivilCell))
            {
                #region hatching
                CivilCell cell = surfaceEntity as CivilCell;
                List<List<DPoint3d>> lps = new List<List<DPoint3d>>();

                // Corridor boundaries nested in the cell are gathered at full stroked resolution
                // and are not flattened or thinned, unlike the corridor branch above.
                foreach(GeometricComponent c in cell.NestedComponents)
                {
                    if(c is RoadwayDesigner.Corridor)
                    {
                        RoadwayDesigner.Corridor corridor = c as RoadwayDesigner.Corridor;
                        if (corridor == null || corridor.ExteriorBoundary3d == null || corridor.ExteriorBoundary3d.PlanGeometry == null)
                        {
                            continue;
                        }
                        DPoint3d[] pts = corridor.ExteriorBoundary3d.PlanGeometry.StrokeByChord(Helpers.DefaultCurveStroking).GetVertices();

                        if (pts == null || pts.Length <= 2)
                        {
                            continue;
                        }

                        lps.Add(new List<DPoint3d>(pts));
                    }
                }


                // Terrain boundaries from the cell's surfaces are added to the same loop list as
                // the corridor boundaries.
                foreach (var surf in cell.SurfaceEntityNameSet)
                {
                    if(surf is DTMEntity)
                    {
                        DPoint3d[] pts = (surf as DTMEntity)?.DTM?.GetBoundary();
                        if(pts != null && pts.Length > 2)
                        {
                            lps.Add(new List<DPoint3d>(pts));
                        }
                    }
                }

                // Of the outer loops found, only the first becomes the outline; other disjoint
                // outer loops are discarded, and an empty result leaves the outline null.
                IList<List<DPoint3d>> boundariesOuter = LinearElement.CollectOuterLoops(lps);
                if(boundariesOuter.Count > 0)
                {
                    cls = new ClosedLineString3d(boundariesOuter[0].ToArray());
                }
                #endregion
            }

            return cls;
        }

        /// <summary>
        /// Indicates that the rule overrides the geometry class of its target.
        /// </summary>
        protected override bool WantToOverrideGeommetryClass { get { return true; } }

        /// <summary>
        /// Returns the GeometryClass of the output.
        /// </summary>
        public override GeometryClass GeometryClass { get { return GeometryClass.Construction; } }

        /// <summary>
        /// Referenced entities in case of changes in the rule further than the reference
        /// Default implementation returns the DirectReferencedEntities, and can be overriden in cases
        /// like constituent information where references are taken
        /// </summary>
        protected override IEnumerable<Bentley.RalmeNo.Model.Entity> InternalReferencedEntities
        {
            get
            {
                // A referenced corridor is replaced by its exterior boundary, so change tracking
                // follows the boundary that the outline is built from rather than the whole
                // corridor.
                foreach (var entity in base.InternalReferencedEntities)
                {
                    RoadwayDesigner.Corridor corridor = entity as RoadwayDesigner.Corridor;

                    if (corridor != null)
                    {
                        yield return corridor.ExteriorBoundary3d;
                    }
                    else
                    {
                        yield return entity;
                    }
                }
            }
        }

        /// <summary>
        /// For potential impact on the rule when an embedded object changes in the composite
        /// </summary>
        /// <param name="changeInfo"></param>
        /// <returns></returns>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (!base.HasImpact(changeInfo))
                return false;

            var namedEntReference = NamedEntityReference;
            if (namedEntReference == null)
                return false;

            //Any Surface change would do
            if (namedEntReference is DTMEntity || namedEntReference is MeshSurfaceEntity)
                return changeInfo.CLRObject == namedEntReference;

            RoadwayDesigner.Corridor corridor = namedEntReference as RoadwayDesigner.Corridor;

            if (corridor != null)
            {
                // For a corridor, only a change on its embedded exterior boundary counts; other
                // corridor edits do not rebuild the outline.
                if (corridor.ExteriorBoundary3d != null && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == corridor.ExteriorBoundary3d)
                {
                    return true;
                }
                else
                    return false;
            }

            CivilCell cell = namedEntReference as CivilCell;
                        
            if (cell != null)
            {
                foreach (var c in cell.NestedComponents)
                {
                    RoadwayDesigner.Corridor corridorComp = c as RoadwayDesigner.Corridor;

                    // Within a cell, the change must be on a nested corridor and, one level
                    // further in, on that corridor's exterior boundary.
                    if (corridorComp != null &&  corridorComp.ExteriorBoundary3d != null && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == corridorComp && changeInfo.EmbeddedObjectChange.IsOnEmbedded && changeInfo.EmbeddedObjectChange.EmbeddedObjectChange.CLRObject == corridorComp.ExteriorBoundary3d)
                        return true;
                }

                foreach (var surface in cell.SurfaceEntityNameSet)
                {
                    DTMEntity dtmEntity = surface as DTMEntity;

                    // A cell terrain counts only when it has a DTM and the change is embedded
                    // directly on that terrain entity.
                    if(dtmEntity != null && dtmEntity.DTM != null && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == dtmEntity)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Checks the integrity of rule contract.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (this.NamedEntityReference == null)
                report.AddLog(true, this, " : Missing NamedEntityReference.");
        }

        #endregion

    }
}
