/*
 * Wraps a ProfileElement as a 2D linear entity inside a geometric space, usually a
 * LongSectionSpace or other SectionSpace. Two object holders link it to an Active3d rule and to a
 * complex-element rule entry. Those links decide its parent for embedding, whether it counts as
 * embedded, what CheckIntegrity reports and what Repair clears. The horizontal reference, which is
 * the plan linear definition of its long section space, supplies the prefix of its qualified name
 * and limits which item types it may carry.
 */
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Linear element entity within a <see cref="GeometricSpace"/>.
    /// </summary>
    public sealed class ProfileEntity : LinearEntity2d
    {
        /// <summary>
        /// Points to the Active3d rule built on this profile. DependingActiveLinearEntity2dInPlan,
        /// CheckIntegrity and Repair read it, and Repair empties it when that rule names a
        /// different profile.
        /// </summary>
        private IObjectHolder m_active3dByPlanProfileRuleHolder = new ObjectHolder();
        /// <summary>
        /// A defined reference here marks the entity as referenced by a complex profile and as
        /// embedded in something other than a component.
        /// </summary>
        private IObjectHolder m_complexLinElemToLinearEntity2dRuleEntry = new ObjectHolder();

        #region Construct
        // Required for serialization
        private ProfileEntity() : base(false) { }

        internal static ProfileEntity Create() { return new ProfileEntity(); }

        private ProfileEntity(ProfileElement linearElement)
            : base(linearElement, false)
        {  }

        /// <summary>
        /// Do not allow derivation from <see cref="LinearEntity2d"/> outside of this assembly. Not accessible.
        /// </summary>
        internal override void DoNotInheritFromLinearEntity2dInAnOutsideAssembly()
        {
        }

        /// <summary>
        /// Gets the profile geometry of this entity.
        /// </summary>
        public ProfileElement ProfileGeometry { get { return Geometry as ProfileElement; } }

        /// <summary>
        /// Gets the base profile geometry of this entity.
        /// </summary>
        public ProfileElement BaseProfileGeometry { get { return BaseGeometry as ProfileElement; } }
        /// <summary>
        /// Gets the base profile geometry extended with applied topographic limits defined by the profile's dependencies.
        /// </summary>
        public ProfileElement BaseProfileIntervalExtendedGeometry { get { return BaseIntervalExtendedGeometry as ProfileElement; } }

        /// <summary>
        /// Assigns a copy of the specified profile geometry, replacing the geometry of this entity.
        /// </summary>
        /// <param name="profileGeometry">The new profile geometry.</param>
        public void AssignGeometry(ProfileElement profileGeometry)
        {
            base.AssignGeometry(profileGeometry);
        }

        /// <summary>
        /// Passes the given instance to the base no-clone path, unlike AssignGeometry, whose
        /// summary promises a copy.
        /// </summary>
        internal void AssignGeometryNoClone(ProfileElement profileGeometry)
        {
            base.AssignGeometryNoClone(profileGeometry);
        }

        internal static ProfileEntity Create(ProfileElement profile)
        {
            return new ProfileEntity(profile);
        }

        /// <summary>
        /// Perform clone call  for profile entity.
        /// </summary>
        public override LinearEntity2d ShallowCopy()
        {
            // Only the geometry is cloned. GeometryClass, State and GeometricSpace are copied as
            // references, and the copy's two rule holders start as fresh empty ObjectHolders, so
            // it is linked to no Active3d or complex rule.
            return new ProfileEntity((ProfileGeometry.Clone() as ProfileElement))
            {
                GeometryClass = this.GeometryClass,
                State = this.State,
                GeometricSpace = this.GeometricSpace
            };
        }

        #endregion

        #region protected & Private

        protected override bool WillInheritNameOfEntityIRepresent
        {
            get
            {
                return false;
            }
        }

        private bool IsDefaultDTMProfile
        {
            get
            {
                // True only when the governing rule is a ProfileByDTMOffsetRule and that same
                // instance is the DTM rule of the entity's section space.
                ProfileByDTMOffsetRule usedByRule = GeometricRule as ProfileByDTMOffsetRule;
                return ((usedByRule != null) && ((this.GeometricSpace as SectionSpace).DTMRule == usedByRule));
            }
        }

        protected override bool IsEmbeddedInSomethingElseThanComponent
        {
            get
            {
                // Any one of three links makes the entity count as embedded: the base's own test,
                // a complex-element rule entry, or being the default DTM profile of its section.
                return base.IsEmbeddedInSomethingElseThanComponent || ComplexLinElemToLinearEntity2dRuleEntryHolder.IsReferenceDefined || 
                    IsDefaultDTMProfile;
            }
        }

        public override Type ApplicationFeatureDefinitionType
        {
            get { return typeof(LinearApplicationObjectSettings); }
        }

        internal IObjectHolder Active3dByPlanProfileRuleHolder
        {
            get { return m_active3dByPlanProfileRuleHolder; }
            set { m_active3dByPlanProfileRuleHolder = value; }
        }

        internal IObjectHolder ComplexLinElemToLinearEntity2dRuleEntryHolder
        {
            get { return m_complexLinElemToLinearEntity2dRuleEntry; }
            set { m_complexLinElemToLinearEntity2dRuleEntry = value; }
        }

        public bool IsReferencedByComplexProfile
        {
            get
            {
                return m_complexLinElemToLinearEntity2dRuleEntry.ObjectReference != null;
            }
        }
        
        public LinearEntity2dInPlan HorizontalReference
        {
            get
            {
                // Null whenever the entity's space is not a LongSectionSpace, and QualifiedName
                // and AllowItemType then skip their horizontal-reference logic.
                return (this.GeometricSpace as LongSectionSpace)?.LinearDefinition;
            }
        }

        private LinearEntity2dInPlan DependingActiveLinearEntity2dInPlan
        {
            get
            {
                // Yields the plan element of the Active3d rule stored in the holder, or null when
                // the holder holds no Active3d rule.
                Active3dRule active3dRule = m_active3dByPlanProfileRuleHolder.ObjectReference as Active3dRule;
                if (active3dRule != null)
                    return active3dRule.PlanElement;
                return null;
            }
        }

        protected override Model.Entity ParentForEmbedding
        {
            get
            {
                LinearEntity2dInPlan entity = DependingActiveLinearEntity2dInPlan;
                if (entity != null)
                {
                    // A plan entity generated from 3D is itself derived, so embedding goes to its
                    // active 3D entity instead.
                    if (!entity.IsGeneratedFrom3d)
                        return entity;
                    else
                        return entity.ActiveLinearEntity3d;
                }
                // With no Active3d rule the base decides the parent.
                return base.ParentForEmbedding;
            }
        }

        public override string QualifiedName
        {
            get
            {
 	            string name = base.QualifiedName;
                // Prefixing applies when the base name is empty, or when it equals the entity's
                // own Name exactly, with an ordinal comparison. For example, Name "PR1", base
                // result "PR1" and horizontal reference "AL1" give "AL1.PR1". With no horizontal
                // reference or an empty Name, the base result is returned unchanged.
                if (string.IsNullOrEmpty(name) || (!string.IsNullOrEmpty(this.Name) && (this.Name.CompareTo(name) == 0)))
                {
                    if ((HorizontalReference != null) && !string.IsNullOrEmpty(this.Name))
                    {
                        name = HorizontalReference.QualifiedName + "." + this.Name;
                    }
                }
                return name;
            }
        }

        protected override bool AllowItemType(IECInstance itemType)
        {
            // An item type is refused if its class already sits on the horizontal reference or on
            // that reference's active 3D entity, so the same class is not attached twice along
            // that chain.
            if (HorizontalReference != null)
            {
                if (HorizontalReference.ContainsItemTypeOfType(itemType.ClassDefinition))
                    return false;
                if (HorizontalReference.ActiveLinearEntity3d != null && HorizontalReference.ActiveLinearEntity3d.ContainsItemTypeOfType(itemType.ClassDefinition))
                    return false;
            }
            return true;
        }

        public SectionSpace SectionSpace
        {
            get
            {
                // Null when the space is not a SectionSpace.
                return GeometricSpace as SectionSpace;
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // A missing base geometry is logged through the report's AddLog with first argument
            // true.
            if (BaseGeometry == null)
                report.AddLog(true, this, DebugID + " : Missing or invalid geometry.");

            Active3dRule active3dRule = m_active3dByPlanProfileRuleHolder.ObjectReference as Active3dRule;
            if (active3dRule != null)
            {
                // The back link must agree with the rule: the rule's ActiveProfileEntity has to be
                // this entity.
                if (active3dRule.ActiveProfileEntity != this)
                    report.AddLog(true, this, DebugID + " : Profile is not target of its Active3d rule.");
            }
        }

        protected override Objects.ReparationStatus Repair()
        {
            // A base verdict of ToDelete wins at once, before this class looks at its own links.
            if (base.Repair() == ReparationStatus.ToDelete)
                return ReparationStatus.ToDelete;

            Active3dRule active3dRule = m_active3dByPlanProfileRuleHolder.ObjectReference as Active3dRule;
            if (active3dRule != null)
            {
                if (active3dRule.ActiveProfileEntity != this)
                {
                    // Dropping the stale Active3d link is the only local repair, and it reports
                    // Success. None means nothing was changed.
                    m_active3dByPlanProfileRuleHolder.ObjectReference = null;
                    return ReparationStatus.Success;
                }
            }

            return ReparationStatus.None;
        }
        #endregion

        /// <summary>
        /// Do not allow derivation from <see cref="LinearEntity"/> outside of this assembly. Not accessible.
        /// </summary>
        internal override void DoNotInheritFromLinearEntityInAnOutsideAssembly()
        {
        }
    }
}
