/*
 * Links a corridor ingredient to its corridor rule, to a rule that cuts a partial range out of a
 * referenced horizontal, and to its own element rule, each kept in an object holder. The
 * constructor builds the range rule as either a 3d or a 2d rule, depending on the horizontal's
 * type. The station, distance-entry and horizontal properties all read from whichever of those
 * rules is present, and the 3d rule is checked first. The factory methods create linear entities
 * in the stored geometric space. Copying, reference switching and integrity checks go through the
 * same holders.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using System.Diagnostics.CodeAnalysis;
using Bentley.RalmeNo.GeometryModel;

#nullable enable

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public abstract class BaseCorridorElement : Entity, ILinearEntity2dFactory, ILinearEntity3dFactory, ISyncId
    {
        /// <summary>
        /// Each holder keeps one object, and the typed properties below recover it by casting. A
        /// holder that holds nothing, or an object of another type, makes those properties return
        /// null.
        /// </summary>
        private IObjectHolder m_corridorRuleHolder = new ObjectHolder();
        private IObjectHolder m_partialHorizontalRuleHolder = new ObjectHolder();
        private IObjectHolder m_baseCorridorElementRuleHolder = new ObjectHolder();
        /// <summary>
        /// Only the four-argument constructor sets this, so both factory methods need an element
        /// built through it. CreateLinearEntity3d may later replace it with the model's 3D space.
        /// </summary>
        private GeometricSpace? m_factorySpace;
        /// <summary>
        /// Touch adds one to this counter, and TouchCount reads or overwrites it.
        /// </summary>
        private int m_touchCount;
        /// <summary>
        /// Stays Empty unless the constructor asks for a new id or one is assigned later through
        /// SyncId or SetSyncId.
        /// </summary>
        [DoNotCopy]
        private SyncId m_syncId = SyncId.Empty;

        /// <summary>
        /// Because this member is internal and abstract, a class in another assembly cannot
        /// override it, so it cannot be a concrete subclass.
        /// </summary>
        abstract internal void DoNotInheritFromBaseCorridorElementInAnOutsideAssembly();
        
        /// <summary>
        /// With false, the element keeps SyncId.Empty until one is assigned.
        /// </summary>
        protected internal BaseCorridorElement(bool assignNewSyncId)
        {
            if (assignNewSyncId)
                m_syncId = SyncId.NewSyncId();
        }

        /// <summary>
        /// Chains to this(true), so every element built here gets a fresh sync id. If the
        /// horizontal is neither a LinearEntity3d nor a LinearEntity2dInPlan, no range rule is
        /// created, and the station properties fall back to their defaults (0 and EntireElement).
        /// </summary>
        internal BaseCorridorElement(CivilModel civilModel, GeometricSpace geometricSpace, LinearEntity horizontalReference, DistanceDefinition distanceDefintion) : this(true)
        {
            //link the corridor and horizontal through a rule
            m_factorySpace = geometricSpace;
            if (horizontalReference is LinearEntity3d)
            {
                // The rule receives this element as an argument and is stored in the
                // partial-horizontal holder, where BaseRuleAsLinEnt3dRule will find it.
                LinEnt3dByLinEnt3dRangeRule le3dRule = new LinEnt3dByLinEnt3dRangeRule(civilModel, horizontalReference, distanceDefintion, this);
                m_partialHorizontalRuleHolder.ObjectReference = le3dRule;
                // The cut-out target entity is made embedded and classed as internal construction,
                // in the same way on both branches.
                le3dRule.TargetLinearEntity3d.SetAsEmbedded();
                le3dRule.TargetLinearEntity3d.GeometryClass = GeometryClass.InternalConstruction;
            }
            else if (horizontalReference is LinearEntity2dInPlan)
            {
                // The 2d counterpart also gets the geometric space, plus a trailing true flag. It
                // is found later through BaseRuleAsLinEnt2dRule.
                LinElemToLinElemStartEndDistanceRule rule = new LinElemToLinElemStartEndDistanceRule(civilModel, geometricSpace, horizontalReference, distanceDefintion, this, true);
                m_partialHorizontalRuleHolder.ObjectReference = rule;
                rule.TargetLinearEntity.SetAsEmbedded();
                rule.TargetLinearEntity.GeometryClass = GeometryClass.InternalConstruction;
            }
        }

        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }

        internal void Touch()
        {
            m_touchCount++;
        }

        /// <summary>
        /// Yields in a fixed order: the element itself, its element rule, then the partial
        /// horizontal and its rule when they exist. The ! on the element rule does not check for
        /// null; it only silences the nullable warning.
        /// </summary>
        IEnumerable<object> GetObjectsToCopyInternal()
        {
            yield return this;
            yield return this.BaseCorridorElementRule!;

            if (this.PartialHorizontal != null)
                yield return this.PartialHorizontal;

            if (this.PartialHorizontalRule != null)
                yield return this.PartialHorizontalRule;
        }

        /// <summary>
        /// Because this is an iterator, HasToBeCopied is read when enumeration starts, not when the
        /// method is called. A subclass returning false gets an empty sequence.
        /// </summary>
        internal IEnumerable<object> GetObjectsToCopy()
        {
            if (HasToBeCopied)
            {
                foreach (object result in GetObjectsToCopyInternal())
                {
                    yield return result;
                }
            }
        }

        protected virtual bool HasToBeCopied => true;

        /// <summary>
        /// Forwards the delegate only to the two rules that are set. The corridor rule holder and
        /// the partial horizontal entity are not passed to it here.
        /// </summary>
        internal virtual void SwitchReferences(SwitchReferenceDelegate switchReferencesDelegate)
        {
            if (this.BaseCorridorElementRule != null)
                this.BaseCorridorElementRule.SwitchReferences(switchReferencesDelegate);
            if (this.PartialHorizontalRule != null)
                this.PartialHorizontalRule.SwitchReferences(switchReferencesDelegate);
        }

        /// <summary>The linear ingredient for vertical elements. Used for splitting.</summary>
        public BaseGeometricRule? PartialHorizontalRule => m_partialHorizontalRuleHolder.ObjectReference as BaseGeometricRule;

        /// <summary>The start station of the vertical ingredient.</summary>
        /// <value> The station. </value>
        public double StartStation
        {
            get
            {
                // Precedence: an explicit 3d start distance, then an explicit 2d start distance,
                // then the 2d horizontal's mapping of distance 0, and otherwise 0. For example, a
                // 2d rule whose start method is EntireElement on a 2d horizontal returns
                // AdjustDistanceAlongThisToDistanceAlongBase(0).
                if (this.BaseRuleAsLinEnt3dRule != null &&
                    this.BaseRuleAsLinEnt3dRule.StartDistanceMethod.Value != DistanceDefinitionMethod.EntireElement)
                    return this.BaseRuleAsLinEnt3dRule.StartDistance!.Value;

                if (this.BaseRuleAsLinEnt2dRule != null &&
                    this.BaseRuleAsLinEnt2dRule.StartDistanceMethod.Value != DistanceDefinitionMethod.EntireElement)
                    return this.BaseRuleAsLinEnt2dRule.StartDistance!.Value;

                // Reached only when both rules are missing or use EntireElement. It applies only
                // when the referenced horizontal is a LinearEntity2d.
                if (this.Has2dHorizontal)
                    return this.BaseHorizontal2d!.AdjustDistanceAlongThisToDistanceAlongBase(0);

                return 0;
            }
        }

        /// <summary>
        /// Return the start station after any extension has been applied.
        /// </summary>
        public double AdjustedStartStation
        {
            get
            {
                // Only a 2d base horizontal maps the station onto its extended length. Any other
                // reference returns StartStation unchanged.
                if (this.BaseHorizontal is LinearEntity2d referenceLEFP)
                    return referenceLEFP.AdjustDistanceAlongBaseToDistanceAlongExtended(StartStation);
                return StartStation;
            }
        }

        /// <summary>The object defining the start station.</summary>
        public DistanceAlongEntry? StartDistanceEntry
        {
            get
            {
                // Returns the rule's entry even when the method is EntireElement, so the entry may
                // exist while StartStation ignores it.
                if (this.BaseRuleAsLinEnt3dRule != null)
                    return this.BaseRuleAsLinEnt3dRule.StartDistance;

                if (this.BaseRuleAsLinEnt2dRule != null)
                    return this.BaseRuleAsLinEnt2dRule.StartDistance;

                return null;
            }
        }

        /// <summary>The method for defining the start distance.</summary>
        public DistanceDefinitionMethod StartDistanceDefinitionMethod
        {
            get
            {
                if (this.BaseRuleAsLinEnt3dRule != null)
                    return this.BaseRuleAsLinEnt3dRule.StartDistanceMethod.Value;

                if (this.BaseRuleAsLinEnt2dRule != null)
                    return this.BaseRuleAsLinEnt2dRule.StartDistanceMethod.Value;

                // With no range rule, this reports EntireElement, which matches StartStation
                // falling back to the full element.
                return DistanceDefinitionMethod.EntireElement;
            }
        }

        /// <summary>The stop station of the vertical ingredient.</summary>
        public double StopStation
        {
            get
            {
                // EntireElement ends at the plan length of the referenced horizontal. For example,
                // a 250-long reference returns 250; otherwise the explicit end distance is
                // returned. With no rule, the result is 0.
                if (this.BaseRuleAsLinEnt3dRule != null)
                {
                    if (this.BaseRuleAsLinEnt3dRule.EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                        return this.BaseRuleAsLinEnt3dRule.ReferenceLinearEntity3d.PlanGeometry.Length;
                    return this.BaseRuleAsLinEnt3dRule.EndDistance!.Value;
                }
                if (this.BaseRuleAsLinEnt2dRule != null)
                {
                    if (this.BaseRuleAsLinEnt2dRule.EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                        return this.BaseRuleAsLinEnt2dRule.LinearElementReference.PlanGeometry.Length;
                    return this.BaseRuleAsLinEnt2dRule.EndDistance!.Value;
                }

                return 0;
            }
        }

        /// <summary>
        /// Return the stop station after any extension has been applied.
        /// </summary>
        public double AdjustedStopStation
        {
            get
            {
                // Same extension mapping as AdjustedStartStation, applied to StopStation.
                if (this.BaseHorizontal is LinearEntity2d elementReference)
                    return elementReference.AdjustDistanceAlongBaseToDistanceAlongExtended(StopStation);
                return StopStation;
            }
        }

        /// <summary>The object defining the end station.</summary>
        public DistanceAlongEntry? EndDistanceEntry
        {
            get
            {
                if (this.BaseRuleAsLinEnt3dRule != null)
                    return this.BaseRuleAsLinEnt3dRule.EndDistance;

                if (this.BaseRuleAsLinEnt2dRule != null)
                    return this.BaseRuleAsLinEnt2dRule.EndDistance;

                return null;
            }
        }

        /// <summary>The method for defining the verical end distance.</summary>
        public DistanceDefinitionMethod EndDistanceDefinitionMethod
        {
            get
            {
                if (this.BaseRuleAsLinEnt3dRule != null)
                    return this.BaseRuleAsLinEnt3dRule.EndDistanceMethod.Value;

                if (this.BaseRuleAsLinEnt2dRule != null)
                    return this.BaseRuleAsLinEnt2dRule.EndDistanceMethod.Value;

                return DistanceDefinitionMethod.EntireElement;
            }
            // Writes into whichever rule exists, 3d first. With no range rule, the value is
            // silently dropped.
            set
            {
                if (this.BaseRuleAsLinEnt3dRule != null)
                {
                    this.BaseRuleAsLinEnt3dRule.EndDistanceMethod.Value = value;
                    return;
                }
                if (this.BaseRuleAsLinEnt2dRule != null)
                {
                    this.BaseRuleAsLinEnt2dRule.EndDistanceMethod.Value = value;
                    return;
                }
            }
        }

        /// <summary>The corridor containing this ingredient</summary>
        public CorridorRule? CorridorRule => m_corridorRuleHolder.ObjectReference as CorridorRule;

        /// <summary>
        /// The corridor holder is cast three ways; which of CorridorRule, LinearTemplateRule and
        /// BaseCorridorRule is non-null depends on the runtime type of the held object.
        /// </summary>
        public LinearTemplateRule? LinearTemplateRule => m_corridorRuleHolder.ObjectReference as LinearTemplateRule;

        public BaseCorridorRule? BaseCorridorRule => m_corridorRuleHolder.ObjectReference as BaseCorridorRule;

        /// <summary>The part of a referenced horizontal that is being used in this instance</summary>
        public LinearEntity? PartialHorizontal
        {
            get
            {
                // The rule's target entity is the range cut out of the reference. It is embedded
                // and marked internal construction in the constructor.
                if (this.BaseRuleAsLinEnt3dRule != null)
                    return this.BaseRuleAsLinEnt3dRule.TargetLinearEntity3d;
                if (this.BaseRuleAsLinEnt2dRule != null)
                    return this.BaseRuleAsLinEnt2dRule.TargetLinearEntity;
                
                return null;
            }
        }

        public BaseCorridorElementRule? BaseCorridorElementRule
        {
            get { return m_baseCorridorElementRuleHolder.ObjectReference as BaseCorridorElementRule; }
            // Replaces the held object in the existing holder, not the holder itself.
            set { m_baseCorridorElementRuleHolder.ObjectReference = value; }
        }
        /// <summary>The horizontal referenced at before the partial horizontal applied</summary>
        public LinearEntity? BaseHorizontal
        {
            get
            {
                // Returns the full reference the range is cut from, as opposed to
                // PartialHorizontal.
                if (this.BaseRuleAsLinEnt3dRule != null)
                    return this.BaseRuleAsLinEnt3dRule.ReferenceLinearEntity3d;
                if (this.BaseRuleAsLinEnt2dRule != null)
                    return this.BaseRuleAsLinEnt2dRule.LinearElementReference;
                
                return null;
            }
        }

        /// <summary>Safely indicates if a 2dHorizontal will be used as reference.</summary>
        public bool Has2dHorizontal => this.BaseHorizontal2d != null;

        /// <summary>The 2d horizontal referenced by all the vertical that reference a horizontal</summary>
        public LinearEntity2d? BaseHorizontal2d => this.BaseHorizontal as LinearEntity2d;

        /// <summary>The generic rule used for partial horizontal without an end rule.</summary>
        public LinEnt3dByLinEnt3dRangeRule? BaseRuleAsLinEnt3dRule
        {
            // Each call re-reads the holder and casts again, so the result follows any change to
            // PartialHorizontalRuleHolder.
            get
            {
                if (PartialHorizontalRule != null)
                {
                    if (this.PartialHorizontalRule is LinEnt3dByLinEnt3dRangeRule linEnt3DByLinEnt3DRangeRule)
                        return linEnt3DByLinEnt3DRangeRule;
                }
                return null;
            }
        }

        /// <summary>The generic rule used for partial horizontal without an end rule.</summary>
        public LinElemToLinElemStartEndDistanceRule? BaseRuleAsLinEnt2dRule
        {
            get
            {
                if (PartialHorizontalRule != null)
                {
                    if (this.PartialHorizontalRule is LinElemToLinElemStartEndDistanceRule linElemToLinElemStartEndDistanceRule)
                        return linElemToLinElemStartEndDistanceRule;
                }
                return null;
            }
        }

        /// <summary>
        /// Sends the definition to the 3d rule when present, otherwise to the 2d rule. Without
        /// either rule, it does nothing.
        /// </summary>
        public void SetDistanceDefinition(DistanceDefinition def)
        {
            if (this.BaseRuleAsLinEnt3dRule != null)
            {
                this.BaseRuleAsLinEnt3dRule.SetDistanceDefinition(def);
                return;
            }
            if (this.BaseRuleAsLinEnt2dRule != null)
            {
                this.BaseRuleAsLinEnt2dRule.SetDistanceDefinition(def);
            }
        }

        /// <summary>
        /// An empty hook that subclasses can override to add context references during a copy.
        /// </summary>
        internal virtual void CreateCopyContextReferencesInternal(IObjectSpace objectSpace, CivilModel targetCivilModel, ContextMapping copiedMapping) { /*NOP*/ }

        //  ************ GeometricFactory ***********

        public LinearEntity2d CreateLinearEntity2d(LinearElement element)
        {
            // Needs m_factorySpace to be a PlanSpace. After CreateLinearEntity3d has switched it
            // to the 3D space, this cast yields null.
            return (m_factorySpace as PlanSpace)!.GetLinearEntity2dInPlanFactory().CreateLinearEntity2d(element);
        }


        public LinearEntity3d CreateLinearEntity3d(LinearElement element)
        {
            // The switch to the model's ThreeDSpace is stored, so every later call uses the 3D
            // space. Both trailing arguments are passed as true.
            if (m_factorySpace is PlanSpace)
            {
                m_factorySpace = m_factorySpace.GeometricModel.ThreeDSpace;
            }
            return (m_factorySpace as ThreeDSpace)!.GetLinearEntity3dFactory().CreateLinearEntity3d(element, true, true);
        }

        /// <summary>
        /// IMplementation
        /// </summary>
        internal IObjectHolder CorridorRuleHolder
        {
            get { return m_corridorRuleHolder; }
            set { m_corridorRuleHolder = value; }
        }

        /// <summary>
        /// IMplementation
        /// </summary>
        internal IObjectHolder PartialHorizontalRuleHolder
        {
            get { return m_partialHorizontalRuleHolder; }
            set { m_partialHorizontalRuleHolder = value; }
        }

        /// <summary>
        /// IMplementation
        /// </summary>
        internal IObjectHolder BaseCorridorElementRuleHolder
        {
            get { return m_baseCorridorElementRuleHolder; }
            set { m_baseCorridorElementRuleHolder = value; }
        }

        /// <summary>Sync Id assigned once, tested to detect duplicates.</summary>
        public SyncId SyncId
        {
            get
            {
                return m_syncId;
            }
            internal set
            {
                // The internal setter goes through VerifySyncIdIsNotNull. The public SetSyncId
                // uses VerifySyncIdToBeAssigned instead.
                SyncId.VerifySyncIdIsNotNull(value);
                m_syncId = value;
            }
        }

        /// <summary>
        /// SubAssemblies will get a sync Id automatically.
        /// This will be needed rarely for symmetrical end slopes.
        /// </summary>
        public void SetSyncId(SyncId syncId)
        {
            SyncId.VerifySyncIdToBeAssigned(syncId);
            m_syncId = syncId;
        }

        #region ModelIntegrityOverrides
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // An element whose corridor holder holds no BaseCorridorRule is reported as an orphan,
            // tagged with its DebugID.
            if (this.BaseCorridorRule == null)
                report.AddLog(true, this, base.DebugID + " : Orphan corridor ingredient.");
        }

        protected override ReparationStatus Repair()
        {
            // An orphan is reported as a failure and no repair is tried. Otherwise, None is
            // returned without changing anything.
            if (this.BaseCorridorRule == null)
                return ReparationStatus.Failure; //un-repairable
            return ReparationStatus.None;
        }
        #endregion
    }
}
