/*
 * Builds a two-point profile line for a rule that references a plan linear entity and owns an
 * origin and a through point entry. When the line is built, both points' X values are rewritten to
 * base-relative distances for the start and for the extended end of the reference, while their Y
 * values are kept. The origin comes from this rule's own entry or, when that is absent, from the
 * start position of a ProfileLineSegmentRule on the through point's entity that points back at
 * this rule. Reversal mirrors both X values about the section's base length and then hands on to
 * the base class.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;
using Bentley.EC.Persistence;
using Bentley.GeometryNET;
using Bentley.ECObjects.Schema;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class ProfileLineByConstantElevationRule : ProfileLineRule
        {
        #region Constructors
        protected ProfileLineByConstantElevationRule()
            {
            }

        /// <summary>
        /// Parameterless factory for the protected constructor; it adds no entries or references
        /// and does not call ConstructTargets.
        /// </summary>
        internal static ProfileLineByConstantElevationRule Create()
            {
            return new ProfileLineByConstantElevationRule();
            }

        public ProfileLineByConstantElevationRule(CivilModel civilModel, 
                                                  LinearEntity2d referenceLinearEntity,
                                                  PointEntry originPoint,
                                                  PointEntry throughPoint) :
        base(civilModel)
            {
            // When the given entity is derived from a base entity, the base is stored instead, so
            // ReferenceLinearEntity2d returns the underlying entity.
            if (referenceLinearEntity.BaseLinearEntity2d == null)
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, referenceLinearEntity);
            else
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, referenceLinearEntity.BaseLinearEntity2d);

            // Shallow copies of the entries are stored rather than the caller's objects;
            // ConstructLine later overwrites the coordinates of their point elements.
            AddEntry((uint)EntryTag.OriginPoint, originPoint.ShallowCopy());
            AddEntry((uint)EntryTag.ThroughPoint, throughPoint.ShallowCopy());

            // Runs last, once the reference and both entries are registered.
            ConstructTargets();
            }
        #endregion

        #region Public properties

        ///
        /// Source linear entity in 2d, reference in plan geometry.
        ///
        public LinearEntity2d ReferenceLinearEntity2d
            {
            get { return GetReferenceEntity<LinearEntity2d>((uint) ReferenceTag.ReferencedLinearEntity2d); }
            }

        public PointEntry OriginPoint
            {
            get
                {
                // See if we own the entry
                PointEntry pEntry = (PointEntry)GetEntry((uint)EntryTag.OriginPoint);
                // An owned origin entry always takes precedence over one borrowed from a segment
                // rule.
                if (pEntry != null)
                    return pEntry;

                // Otherwise use the start position of the segment rule on the through point's entity that builds this line
                PointEntry val = this.ThroughPoint;
                if (val != null)
                    {
                    Entity myownerEntity = val.ReferencedObject; 
                    if (myownerEntity != null)
			        {
                        // Scans every rule that references the through point's entity for a
                        // ProfileLineSegmentRule whose profile line rule has this rule's instance
                        // id. The first match supplies its start position entry. Null is returned
                        // if nothing matches or there is no through point.
                        foreach (IRule otherRule in myownerEntity.AllRuleReferences)
                             {
                             ProfileLineSegmentRule otherRuleAsSegmentProvider = otherRule as ProfileLineSegmentRule;
                             if (otherRuleAsSegmentProvider != null)
                                 {
                                 var otherLine = otherRuleAsSegmentProvider.ProfileLineRule;
                                 if (otherLine.InstanceId == this.InstanceId)
                                     return otherRuleAsSegmentProvider.StartPositionEntry as PointEntry;
                                 }
                             }
			         }
                    }

                return null;
                }
            }

        public PointEntry ThroughPoint
            {
            get { return GetEntry((uint) EntryTag.ThroughPoint) as PointEntry; }
            }
        #endregion
        /// <summary>
        /// Static, so the logger created on first use is shared by every instance; its name is the
        /// runtime type of the instance that first asked for it.
        /// </summary>
        private static ILogger m_logger;
        private ILogger Log
            {
            get
                {
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                return m_logger;
                }
            }
        internal override PointEntity2d OriginPointEntity
            {
            get
                {
                // Goes through OriginPoint, so it also works when the origin is borrowed from a
                // segment rule.
                return OriginPoint.PointElement;
                }
            }
        protected override ProfileLine ConstructLine()
            {
            Log.debug("Start ConstructLine.");

            // An undefined coordinate on either point yields no line rather than one with
            // undefined ends.
            if (OriginPoint.PointElement.Coordinates.IsPointUndefined() || 
                ThroughPoint.PointElement.Coordinates.IsPointUndefined())
                return null;

            // Translate distance in plan back to distance in profile grade and adjust points to be in the right profile grade coordinate system
            OriginPoint.PointElement.Coordinates =
                new DPoint3d(ReferenceLinearEntity2d.AdjustDistanceAlongThisToDistanceAlongBase(0.0), OriginPoint.PointElement.Coordinates.Y);

            // The through point goes to the adjusted distance of the full extended base length.
            // For example, an extended base interval of length 250 passes 250 through
            // AdjustDistanceAlongThisToDistanceAlongBase, while the origin passes 0. Both writes
            // change the entries' point elements, so the new X values persist after this call.
            ThroughPoint.PointElement.Coordinates =
                new DPoint3d(ReferenceLinearEntity2d.AdjustDistanceAlongThisToDistanceAlongBase(ReferenceLinearEntity2d.BaseIntervalExtendedGeometry.Length),
                             ThroughPoint.PointElement.Coordinates.Y);

            // Construct line with updated geoemtry
            return new ProfileLine(OriginPoint.PointElement.Coordinates,
                                   ThroughPoint.PointElement.Coordinates);
            }

        /// <summary>
        /// Reports both owned point elements as modified, so that an edit to either entry brings
        /// the line up to date.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
            {
            // ignore the first created/target change, they are covered by the grade changes

            // changes to our entries require an update.
            yield return new RuleImpactOnTarget(ChangeSetElementState.Modified, OriginPoint.PointElement, false, false);
            yield return new RuleImpactOnTarget(ChangeSetElementState.Modified, ThroughPoint.PointElement, false, false);
 
            // ignore the delete changes, they are covered by the grade changes
            }

        /// <summary>
        /// A target is refused if the base class refuses it, or if it is this rule's own
        /// TargetGrade.
        /// </summary>
        protected override bool VetoTarget(Entity target)
            {
            if (base.VetoTarget(target))
                return true;

            return (target == TargetGrade);
         
            }
        /// <summary>
        /// Exposes the base class's referenced entities to the iterator override below.
        /// </summary>
        private IEnumerable<Entity> BaseInternalReferencedEntities
            {
            get
                {
                return base.InternalReferencedEntities;
                }
            }

        /// <summary>
        /// Passes through every entity from the base list in order, except the origin and through
        /// point elements, so the rule does not report its own point elements as referenced
        /// entities.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
            {
            get
                {
                foreach(Entity entity in BaseInternalReferencedEntities)
                    {
                    if (entity == OriginPoint.PointElement ||
                        entity == ThroughPoint.PointElement)
                        continue;
                    yield return entity;
                    }
                yield break;
                }
            }

        /// <summary>
        /// Mirrors both points along the section's base length L: X becomes L - X and Y is
        /// unchanged. With L = 100, an origin at X = 30 moves to 70 and a through point at 90 moves
        /// to 10, so the line's direction flips. The origin entity's space must be a SectionSpace
        /// for the LinearDefinition lookup.
        /// </summary>
        public override void ReverseRule(object element)
            {
            GeometricSpace space = OriginPointEntity.GeometricSpace;

            LinearGeometry.LinearElement linearGeomentity = (space as SectionSpace).LinearDefinition.BaseGeometry;

            double referenceDistance = linearGeomentity.Length; // For LongSectionSpace overriden to be among the station bounds. Otherwise baseSpace double.MaxValue

            DPoint3d newLocation = OriginPoint.PointElement.Coordinates;
            OriginPoint.PointElement.Coordinates = new DPoint3d(referenceDistance - newLocation.X, newLocation.Y);
            newLocation = ThroughPoint.PointElement.Coordinates;
            ThroughPoint.PointElement.Coordinates = new DPoint3d(referenceDistance - newLocation.X, newLocation.Y);
 
            base.ReverseRule(element);
            }
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Nothing to do
            }

        /// <summary>
        /// Keys for the owned entries in the rule's entry store; ThroughPoint is implicitly 2.
        /// </summary>
        private enum EntryTag : uint
            {
            OriginPoint = 1,
            ThroughPoint,
            }

        private enum ReferenceTag : uint
            {
            ReferencedLinearEntity2d = 1,
            }
        };
    }
