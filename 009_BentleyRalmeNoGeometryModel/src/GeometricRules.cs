using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry.Solids;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.DomainModel.EC;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;
using Bentley.Civil.RoadwayDesigner.CivilDomainModel.EC;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel
{
    #region RuledSurfaceByProjectingLinEnt3dSlopeRule

    /// <summary>
    /// Rule to project given geometry on a given linear entity using slope and delta z attributes
    /// </summary>
    public class RuledSurfaceByProjectingLinEnt3dSlopeRule : BaseGeometricRule
    {
        #region System Entities

        // Reference Entities
        private enum ReferenceTag
        {
            ProjectToReferencedLinearEntity3d = 1,
            ReferenceLinearEntity2d = 2
        };

        // Entry.
        private enum EntryTag
        {
            StartSlope = 2,
            EndSlope = 3,
            StartDistance = 4,
            EndDistance = 5,
            DeltaZ = 6
        };


        /// <summary>
        /// Both ends default to the entire element until a distance definition is set.
        /// </summary>
        Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod = new Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        

        Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod = new Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        #endregion


        #region Construction methods
        /// <summary>
        /// Constructor
        /// </summary>
        protected RuledSurfaceByProjectingLinEnt3dSlopeRule()
        {
            // Do nothing.
        }

        /// <summary>
        /// Instantiate the object
        /// </summary>
        /// <returns></returns>
        internal static RuledSurfaceByProjectingLinEnt3dSlopeRule Create()
        {
            return new RuledSurfaceByProjectingLinEnt3dSlopeRule();
        }

        /// <summary>
        /// Constructs rule for an untracked ruled surface entity.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="projectToReferenceLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="startSlopeValue"></param>
        /// <param name="endSlopeValue"></param>
        /// <param name="deltaz"></param>
        /// <param name="distanceDefinition"></param>
        public RuledSurfaceByProjectingLinEnt3dSlopeRule
            (
                CivilModel civilModel,
                LinearEntity2dInPlan projectToReferenceLinearEntity3d,
                LinearEntity2dInPlan referenceLinearEntity2d,
                SlopeEntry startSlopeValue,
                SlopeEntry endSlopeValue,
                DeltaZEntry deltaz,
                DistanceDefinition distanceDefinition
            )
            : base(civilModel)
        {
            // Add Reference.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ProjectToReferencedLinearEntity3d, projectToReferenceLinearEntity3d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2d);

            // Add Entry
            AddEntry((uint)EntryTag.StartSlope, startSlopeValue);
            AddEntry((uint)EntryTag.EndSlope, endSlopeValue);
            AddEntry((uint)EntryTag.DeltaZ, deltaz);

            // A null definition is treated as a default DistanceDefinition.
            if (distanceDefinition == null)
            {
                // A default definition goes through the same path, so any stale distance entries
                // are handled the same way.
                SetDistanceDefinition(new DistanceDefinition());
            }
            else
            {
                SetDistanceDefinition(distanceDefinition);
            }

            // Construction target.
            RuledSurfaceEntity result = ConstructTarget();

            if (result != null)
            {
                SetOwnedTargetEntity(result);
            }
        }

        #endregion

        #region Entities

        /// <summary>
        /// Start Distance Method 
        /// </summary>
        public Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
            set { m_startDistanceMethod = value; }
        }

        /// <summary>
        /// End Distance Method
        /// </summary>
        public Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
        {
            get { return m_endDistanceMethod; }
            set { m_endDistanceMethod = value; }
        }

        /// <summary>
        /// Gets the StartDistance.
        /// </summary>
        public DistanceAlongEntry StartDistance
        {
            get
            {
                // These indexes match the EntryTag values: 4 is StartDistance, 5 is EndDistance, 2
                // is StartSlope, 3 is EndSlope and 6 is DeltaZ.
                return GetEntry(4) as DistanceAlongEntry;
            }
        }

        /// <summary>
        /// Gets the End Distance.
        /// </summary>
        public DistanceAlongEntry EndDistance
        {
            get
            {
                return GetEntry(5) as DistanceAlongEntry;
            }
        }

        /// <summary>
        /// Gets the Start slope.
        /// </summary>
        public SlopeEntry StartSlope
        {
            get
            {
                return GetEntry(2) as SlopeEntry;
            }
        }

        /// <summary>
        /// Gets the end slope.
        /// </summary>
        public SlopeEntry EndSlope
        {
            get
            {
                return GetEntry(3) as SlopeEntry;
            }
        }

        /// <summary>
        /// Gets the Delta Z Entry
        /// </summary>
        public DeltaZEntry DeltaZ
        {
            get
            {
                return GetEntry(6) as DeltaZEntry;
            }
        }

        /// <summary>
        /// Gets the projecting linear entity3d.
        /// </summary>
        public LinearEntity3d ToProjectReferenceLinearEntity3d
        {
            get
            {
                // This returns the plan entity's active 3d entity, or null when the reference is
                // absent.
                LinearEntity2dInPlan linearEntity2dInPlan = GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ProjectToReferencedLinearEntity3d);
                if (linearEntity2dInPlan != null)
                {
                    return linearEntity2dInPlan.ActiveLinearEntity3d;
                }
                else
                {
                    return null;
                }
                
            }
        }

        /// <summary>
        /// This gives the same reference as the property above, but as the plan entity itself, so
        /// that its full point collection and compound element can be reached.
        /// </summary>
        private LinearEntity2dInPlan ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {  
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ProjectToReferencedLinearEntity3d); 
            }
        }

        /// <summary>
        /// Gets the reference linear entity2d.
        /// </summary>
        public LinearEntity2dInPlan ReferenceLinearEntity2d
        {
            get
            {
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntity2d);
            }
        }

        #endregion

        #region Distance Definition 

        /// <summary>
        /// Sets the distance definition.
        /// </summary>
        /// <param name="distanceDefinition">The distance definition.</param>
        public void SetDistanceDefinition(DistanceDefinition distanceDefinition)
        {
            // When both ends cover the entire element, the distance entries are removed, so
            // StartDistance and EndDistance read back as null.
            if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.EntireElement && distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement)
            {
                if (StartDistance != null)
                {
                    RemoveEntry((uint)EntryTag.StartDistance, StartDistance);
                }
                if (EndDistance != null)
                {
                    RemoveEntry((uint)EntryTag.EndDistance, EndDistance);
                }
            }
            else
            {
                // The rule stores shallow copies of the given distances, not the caller's entries.
                // An existing entry is replaced and a missing one is added.
                if (EndDistance == null)
                {
                    AddEntry((uint)EntryTag.EndDistance, distanceDefinition.EndDistance.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.EndDistance, EndDistance, distanceDefinition.EndDistance.ShallowCopy());
                }

                if (StartDistance == null)
                {
                    AddEntry((uint)EntryTag.StartDistance, distanceDefinition.StartDistance.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.StartDistance, StartDistance, distanceDefinition.StartDistance.ShallowCopy());
                }
            }
            // The methods are stored after the entries, because ConstructTarget decides whether to
            // use the distances from these values.
            StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
            EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
        }
        #endregion

        #region Construct Target

        internal virtual RuledSurfaceEntity ConstructTarget()
        {
            // Cannot construct the target if there is no projecting entity
            if (ToProjectReferenceLinearEntity3d == null)
            {
                return null;
            }

            // Cannot construct the target if the projecting entity is not valid
            if (ToProjectReferenceLinearEntity3d.State != State.Valid)
            {
                return null;
            }

            // The base geometry is mandatory.
            LinearPointCollection toProject = null;

            // In case the type is linear entity and parent is a linear placed on 2d we want to get the full resolution of the linear
            if (ToProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan != null) 
            {
                toProject = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveLinearPointCollection; 
            }
            else
            {
                // Get LinearPointCollection geometry 
                toProject = ToProjectReferenceLinearEntity3d.BaseGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
            }

            // Must have two control points..
            if (toProject == null || toProject.Count < 2)
            {
                return null;
            }

            // The range is only trimmed when both ends use a given distance. With any other mix of
            // methods, the whole collection is projected.
            if (StartDistanceMethod.Value == DistanceDefinitionMethod.GivenDistance && EndDistanceMethod.Value == DistanceDefinitionMethod.GivenDistance)
            {
                // Both ends are taken on the reference line at zero offset, so they are plan
                // stations on that line.
                var start = ReferenceLinearEntity2d.BaseGeometry.GetPointAtDistanceOffset(StartDistance.Value, 0.0).Coordinates;
                var end = ReferenceLinearEntity2d.BaseGeometry.GetPointAtDistanceOffset(EndDistance.Value, 0.0).Coordinates;
                
                var lpcStart = toProject.LinearElement.ProjectPointOnPerpendicular(start);
                var lpcEnd = toProject.LinearElement.ProjectPointOnPerpendicular(end);
                // Projected points are inserted first so that the range set next starts and ends
                // on real vertices rather than between them.
                toProject.InsertPoint(lpcStart.Coordinates, true);
                toProject.InsertPoint(lpcEnd.Coordinates, true);
                // This limits the collection to the part between the two projected stations,
                // measured by their parameters on the projected element.
                toProject.SetRangeByParam(lpcStart.Parameter, lpcEnd.Parameter);

            }

            // Projection of one on the other
            LinearPointProjectionResult result = ReferenceLinearEntity2d.BaseGeometry.GetLinearPointCollectionBySelection(PointSelectionOption.GivenDistanceRange).Project(toProject, ProjectionBackOption.ToProjectionAtDistanceBeginning);

            if (result == null)
            {
                return null;
            }
            int count = 0;

            // The enumerator is taken over the reference-side points. These same points have their
            // heights pushed to the parent compound element before the loop runs.
            var pointsOnThis = result.PointOnThis.GetEnumerator();

            //Keep CompoundElement Sync 
            if (ToProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan != null)
            {
                // we need to update the profile by updating its leaf element
                ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.SetPointsZ(result.PointOnThis);
            }

            while (pointsOnThis.MoveNext())
            {
                LinearPoint pointOnThis = pointsOnThis.Current as LinearPoint;

                LinearPoint pointOnProjected;

                // When the projected points run opposite to the reference points, they are paired
                // from the end, so the first reference point meets the last projected point.
                if (result.PointOnProjectedReversed)
                {
                    pointOnProjected = result.PointOnProjected[(result.PointOnProjected.Count - count - 1)];
                }
                else
                {
                    pointOnProjected = result.PointOnProjected[count];
                }
          
                DPoint3d DPointOnThis = pointOnThis.Coordinates;
                DPoint3d DpointOnProjected = pointOnProjected.Coordinates;
                 
                // Top side
                var distXY = DPointOnThis.DistanceXY(DpointOnProjected);
                // The base height is read from the collection being projected, at the distance
                // along of the matching point on the reference line.
                double zValueOnThis = toProject.GetZAtDistance(pointOnThis.DistanceAlong);

                // The slope is interpolated linearly from StartSlope to EndSlope by the point's
                // distance along from the first projected point, divided by the span between the
                // first and last projected points.
                // For example, start 0.02, end 0.06, a point at 50 and a span of 0 to 100 give
                // 0.02 + 0.04 × 0.5 = 0.04.
                var slope = StartSlope.Value + (EndSlope.Value - StartSlope.Value) * ((pointOnProjected.DistanceAlong - result.PointOnProjected[0].DistanceAlong) / (result.PointOnProjected[result.PointOnProjected.Count-1].DistanceAlong - result.PointOnProjected[0].DistanceAlong));

                // The height is the base height plus the slope times the horizontal offset plus
                // the vertical offset. For example, a base of 10.0, a slope of 0.04, an offset of
                // 5.0 and a DeltaZ of 0.5 give 10.0 + 0.2 + 0.5 = 10.7.
                zValueOnThis =  zValueOnThis + slope * distXY + DeltaZ.Value;
                
                // The height is written at the index of the projected point paired with the
                // current reference point.
                result.PointOnProjected.SetZForPoint(result.PointOnProjectedReversed ? (result.PointOnProjected.Count - count - 1) : count, zValueOnThis);
                count++;
            }

            // The parent plan entity is cast to LinearEntity2d, so it is null when the projected
            // entity has no plan parent.
            return new RuledSurfaceEntity(ToProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan as LinearEntity2d, result.PointOnProjected, ReferenceLinearEntity2d as LinearEntity2d, result.PointOnThis);
        }

        /// <summary>
        /// Get the refered entity tracking interest.
        /// </summary>
        /// <param name="entity">The reference linear 2d entity.</param>
        /// <returns></returns>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Entity is the reference linear entity 2d.
            if (ReferenceLinearEntity2d == entity)
                return GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;

            return base.GetLinear2dReferenceInterest(entity);
        }

        /// <summary>
        /// Get the ruled surface owned by this rule.
        /// </summary>
        public RuledSurfaceEntity TargetRuledSurfaceEntity
        {
            get { return TargetEntity as RuledSurfaceEntity; }
        }
        /// <summary>
        /// Evaluate the target.
        /// </summary>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // On re-evaluation the target is rebuilt and applied as not owned, which matters only
            // when no target exists yet.
            RuledSurfaceEntity result = ConstructTarget();
            if (result == null)
            {
                return;
            }
            SetTargetEntity(result, false);
        }

        protected override void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // Without an object tracker, there is nowhere to persist the rebuilt target.
            if (null == objectSpace) { return; }

            objectSpace.PersistChanges(TargetRuledSurfaceEntity);
        }

        /// <summary>
        /// Sets the target entity.
        /// </summary>
        /// <param name="target">The target entity.</param>
        /// <param name="owned">if set to <c>true</c> [owned].</param>
        public virtual void SetTargetEntity(RuledSurfaceEntity target, bool owned)
        {
            // An existing target keeps its identity. Only its two point collections are swapped
            // for the newly built ones, so the owned flag is ignored in that case.
            if (TargetRuledSurfaceEntity != null)
            {
                TargetRuledSurfaceEntity.FromPointCollectionEntity.PointCollection = target.FromPointCollectionEntity.PointCollection;
                TargetRuledSurfaceEntity.ToPointCollectionEntity.PointCollection = target.ToPointCollectionEntity.PointCollection;

                return;
            }

            // A first target is either owned or only referenced, depending on the owned flag.
            if (owned)
            {
                SetOwnedTargetEntity(target);

                return;
            }

            SetTargetEntity(target);

            return;
        }
        #endregion

        #region Target Entity

        /// <summary>
        /// This has not been implemented yet.
        /// </summary>
        public override GeometricEntity TargetGeometricEntity
        {
            // No geometric entity is exposed for this rule. The ruled surface is read through
            // TargetRuledSurfaceEntity.
            get { return null; }
        }

        private enum TargetTags
        {
            TargetGeometry = 1
        };

        /// <summary>
        /// The target entity tag.
        /// </summary>
        protected override uint TargetEntityTag
        {
            // This equals TargetTags.TargetGeometry.
            get { return 1; }
        }
        #endregion

        #region Check Integrity

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Do nothing.
        }
        #endregion
    }

    #endregion
    #region ProfileByLinearPointCollectionEntityRule

    /// <summary>
    /// Define a rule where the profile is obtain from a linear entity.
    /// </summary>
    public class ProfileByLinearPointCollectionEntityRule : BaseProfileEntityRule
    {
        #region System Entities

        // Reference Entities
        new private enum ReferenceTag
        {
            /// <summary>
            /// The tag value 2 replaces the base class tag through the new modifier, so it must not
            /// clash with tags the base registers.
            /// </summary>
            ReferencePointCollection = 2
        };
        #endregion

        #region API

        #region Construction methods
        /// <summary>
        /// Constructor
        /// </summary>
        protected ProfileByLinearPointCollectionEntityRule()
        {
            // Do nothing.
        }

        /// <summary>
        /// Instantiate the object
        /// </summary>
        /// <returns></returns>
        internal static ProfileByLinearPointCollectionEntityRule Create()
        {
            return new ProfileByLinearPointCollectionEntityRule();
        }

        /// <summary>
        /// Construct the entity using the factory.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="refPointCollectionEntity"></param>
        /// <param name="factory"></param>
        public ProfileByLinearPointCollectionEntityRule(CivilModel civilModel, LinearPointCollectionEntity refPointCollectionEntity, BaseProfileEntityFactory factory) : base(civilModel)
        {
            // Add Reference.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencePointCollection, refPointCollectionEntity);

            // The geometry is created right after the reference is registered, because
            // ConstructTarget reads it.
            CreateGeometry(factory, true);
        }

        #endregion

        #region Reference point collection

        /// <summary>
        /// Gets the reference point collection.
        /// </summary>
        public LinearPointCollectionEntity ReferencePointCollection
        {
            get
            {
                return GetReferenceEntity<LinearPointCollectionEntity>((uint)ReferenceTag.ReferencePointCollection);
            }
        }
        #endregion

        #endregion

        #region Profile 
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            // A missing reference gives no profile rather than an exception. CheckIntegrity logs
            // the same condition.
            if (ReferencePointCollection == null)
            {
                return null;
            }

            // The profile is taken straight from the referenced point collection. The closed-plan
            // flag and profile range are not used here.
            ProfileElement result = ReferencePointCollection.PointCollection.Profile;
            return result;
        }
        #endregion

        #region Check Interity

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (ReferencePointCollection == null)
            {
                // The log entry is flagged true and names this rule as its source.
                report.AddLog(true, this, " : Missing ReferencePointCollection.");
            }
        }
        #endregion
    }
    #endregion
}
