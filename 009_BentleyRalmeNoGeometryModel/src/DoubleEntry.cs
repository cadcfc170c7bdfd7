/*
 * Wraps a DoubleParameter in a model entry and defines an abstract rule that owns tagged
 * constrained points in plan space. DoubleEntry reads and writes its value through the referenced
 * DoubleParameter, and it can be copied either sharing that parameter or with a fresh one.
 * BaseConstrainedPointOwnerRule keeps constrained point rules in a property list and attaches an
 * integer tag to each one through a ModelRelationshipInfo. Its lookup, removal and swap helpers
 * find points by that tag. The points, and the geometry they sit on, are added to the rule's
 * referenced entities, reference switching and target changes.
 */
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.ObjectConverter;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.Attributes;

namespace Bentley.RalmeNo.GeometryModel
{
    [System.ComponentModel.Browsable(false)]
    public class DoubleEntry : BaseDoubleEntry
    {
        /// <summary>
        /// Registers a factory for this class with the schema, so the model can create instances
        /// through the protected parameterless constructor.
        /// </summary>
        internal static void Register(ECObjects.Schema.IECSchema schema)
        {
            ModelRelationshipInfoInstance.AddClass(schema, () => { return new DoubleEntry(); });
        }
        protected DoubleEntry()
        {
        }

        internal static DoubleEntry Create()
        {
            return new DoubleEntry();
        }

        /// <summary>
        /// Wraps the value in a new DoubleParameter and passes true as the hold flag, like the
        /// DoubleParameter overload below.
        /// </summary>
        internal DoubleEntry(double doubleValue)
            : base(new DoubleParameter(doubleValue), true)
        {
        }

        internal DoubleEntry(DoubleParameter parameter)
            : base(parameter, true)
        {
        }

        internal DoubleEntry(DoubleParameter parameter, bool holdParameter)
            : base(parameter, holdParameter)
        {
        }

        [UIMethod(DisplayName = "Create", Category = CategoryConstants.Creation), Description("Create.")]
        [BrowsableForType(typeof(CreationContainer))]
        public static DoubleEntry CreateForUI(double initialValue)
        {
            return new DoubleEntry(initialValue);
        }

        /// <summary>
        /// Casts ReferencedObject to DoubleParameter on both get and set, so reading or writing
        /// Value reads or changes the shared parameter object.
        /// </summary>
        public override double Value
        {
            get
            {
                return (ReferencedObject as DoubleParameter).Double;
            }
            set
            {
                (ReferencedObject as DoubleParameter).Double = value;
            }
        }

        public DoubleParameter Parameter
        {
            get
            {
                return ReferencedObject as DoubleParameter;
            }
        }

        /// <summary>
        /// Passes true to Copy, so the copy points to this entry's own DoubleParameter and keeps
        /// its IsEntityHeld flag; a change through either entry shows in both.
        /// </summary>
        public override Entry ShallowCopy()
        {
            return Copy(true);
        }

        /// <summary>
        /// Passes false to Copy, so the copy gets a new DoubleParameter that starts with the same
        /// number and is held by the new entry; later changes do not carry across.
        /// </summary>
        public override Entry DeepCopy()
        {
            return Copy(false);
        }

        private Entry Copy(bool preserveParameter)
        {
            if (!preserveParameter)
            {
                return new DoubleEntry(Parameter.Double);
            }
            else
            {
                return new DoubleEntry(Parameter, IsEntityHeld);
            }
        }

        /// <summary>
        /// For cloning purpose
        /// </summary>
        /// <param name="parameter"></param>
        internal void SetParameter(DoubleParameter parameter)
        {
            SetReferencedObject(parameter);
        }
    }

    /// <summary>
    /// A base class used for a rule that owns a constrained point entity.
    /// </summary>
    public abstract class BaseConstrainedPointOwnerRule : GeometricEntityReferencingRule
    {
        #region private members

        internal const string BaseConstrainedPointOwnerRule_ContrainedPointTag = "ContrainedPointTag";

        /// <summary>
        /// Set once by the constructors and only read after that, through OwnerIsMandatory.
        /// </summary>
        private Boolean m_ownerIsMandatory = true;
        /// <summary>
        /// Mapping the constrained point entity and its tag
        /// </summary>
        IListWithProperties m_constraintPointList = new ArrayListWithProperties();

        internal bool OwnerIsMandatory
        {
            get { return m_ownerIsMandatory; }
        }

        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public BaseConstrainedPointOwnerRule(bool ownerIsMandatory)
        {
            m_ownerIsMandatory = ownerIsMandatory;
        }

        /// <summary>
        /// Tag value that makes SetConstrainedPointRule add the rule without any tag property, so
        /// tag lookups never find it.
        /// </summary>
        public const int IGNORE_CONSTARINEDPOINTRULE_TAG = Int32.MaxValue;

        public BaseConstrainedPointOwnerRule()
            : this(true)
        { }

        public BaseConstrainedPointOwnerRule(Model.CivilModel civilModel, bool ownerIsMandatory)
            : base(civilModel)
        {
            m_ownerIsMandatory = ownerIsMandatory;
        }
        public BaseConstrainedPointOwnerRule(Model.CivilModel civilModel) : this(civilModel, true) { }

        /// <summary>
        /// Creates a constrained point on the given plan geometry under the given tag.
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="refGeom"></param>
        /// <param name="pt3d"></param>
        /// <param name="parameter"></param>
        protected void AddConstrainedPoint(Int32 tag, LinearEntity2dInPlan refGeom, DPoint3d pt3d, DistanceAlongParameter parameter)
        {
            if (refGeom == null) return;
            PlanSpace planSpace = CivilModel.GetDataSetModel<GeometricModel>().PlanSpace;
            if (planSpace == null) return;

            planSpace.CreateConstrainedPointEntity2d(tag, this, refGeom, pt3d, false, parameter);
        }

        /// <summary>
        /// Switch constrained points that are referenced by this construction.
        /// Assuming that Switch References will work on the base element of the constructed point (since that's the only element in this case that this object ready will reference).
        /// </summary>
        /// <param name="switchReferencesDelegate"></param>
        public override void SwitchReferences(EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate)
        {
            base.SwitchReferences(switchReferencesDelegate);

            foreach (var constrainedpoint in GetConstrainedPoints())
            {
                switchReferencesDelegate(new InternalReferenceReplacer(constrainedpoint));
            }
        }

        private class InternalReferenceReplacer : EnhancedRule.ReferenceReplacer
        {
            private ConstrainedPointEntity2d m_contrainedPoint;
            public InternalReferenceReplacer(ConstrainedPointEntity2d point)
            {
                m_contrainedPoint = point;
            }

            /// <summary>
            /// The as cast makes BaseElement null when newEntity is not a LinearEntity2d.
            /// </summary>
            public override void Replace(Entity newEntity)
            {
                m_contrainedPoint.BaseElement = newEntity as LinearEntity2d;
            }

            public override Entity EntityToReplace
            {
                get
                {
                    return m_contrainedPoint.BaseElement;
                }
            }
        }

        /// <summary>
        /// Stores the rule of a constrained point under the given tag.
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="rule"></param>
        internal void SetConstrainedPointRule(int tag, ConstrainedPointEntity2dRule rule)
        {
            if (tag != IGNORE_CONSTARINEDPOINTRULE_TAG)
            {

                RemoveConstrainedPointByTag(tag);

                ModelRelationshipInfo mri = new ModelRelationshipInfo();

                mri.AddProperty(BaseConstrainedPointOwnerRule_ContrainedPointTag, tag);

                m_constraintPointList.AddAndSetProperties(rule, mri);
            }
            else
            {
                m_constraintPointList.Add(rule);
            }
        }

        /// <summary>
        /// Scans in list order and removes only the first entry whose tag property is an Int32
        /// equal to tag. Untagged entries and entries without relationship info are skipped; no
        /// match leaves the list unchanged.
        /// </summary>
        protected void RemoveConstrainedPointByTag(Int32 tag)
        {
            for (int ii = 0; ii < m_constraintPointList.Count; ii++)
            {
                ModelRelationshipInfo r = m_constraintPointList.GetModelRelationshipAt(ii);

                if (r != null)
                {
                    object v = r.GetProperty(BaseConstrainedPointOwnerRule_ContrainedPointTag);

                    if (v is Int32)
                    if ((Int32)v == tag)
                    {
                        m_constraintPointList.RemoveAt(ii);

                        return;
                    }
                }
            }
        }


        /// <summary>
        /// Swaps the constrained points held under the two tags.
        /// </summary>
        /// <param name="tag1"></param>
        /// <param name="tag2"></param>
        protected void SwitchConstrainedPoints(Int32 tag1, Int32 tag2)
        {
            ConstrainedPointEntity2d constrainedPoint1 = GetContrainedPoint(tag1);
            ConstrainedPointEntity2d constrainedPoint2 = GetContrainedPoint(tag2);
            RemoveConstrainedPointByTag(tag1);
            RemoveConstrainedPointByTag(tag2);

            SetConstrainedPoint(tag1, constrainedPoint2);
            SetConstrainedPoint(tag2, constrainedPoint1);
        }

        /// <summary>
        /// Stores the point's rule rather than the point; GetContrainedPoint gets the point back
        /// through rule.ConstrainedPoint.
        /// </summary>
        internal void SetConstrainedPoint(int tag, ConstrainedPointEntity2d point)
        {
            SetConstrainedPointRule(tag, point.Rule);
        }

        /// <summary>
        /// Retrieves the constrained point held under the given tag
        /// </summary>
        /// <param name="tag"></param>
        /// <returns></returns>
        protected ConstrainedPointEntity2d GetContrainedPoint(Int32 tag)
        {
            ConstrainedPointEntity2dRule rule = GetContrainedPointRule(tag);

            if (rule != null)
                return rule.ConstrainedPoint;
            else
                return null;
        }

        /// <summary>
        /// Linear scan that returns the first rule whose tag property matches, or null when no
        /// entry carries that tag.
        /// </summary>
        private ConstrainedPointEntity2dRule GetContrainedPointRule(Int32 tag)
        {
            foreach (Object pointRule in m_constraintPointList)
            {
                ModelRelationshipInfo mri = m_constraintPointList.GetModelRelationshipFromObject(pointRule);

                if (mri != null)
                {
                    object res = mri.GetProperty(BaseConstrainedPointOwnerRule_ContrainedPointTag);
                    if (res is Int32)
                    {
                        if ((Int32)res == tag)
                            return pointRule as ConstrainedPointEntity2dRule;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// The setter replaces the whole list, so the tags stored in its relationship info replace
        /// the current ones as well.
        /// </summary>
        public IListWithProperties ContrainedPointsList
        {
            get
            {
                return m_constraintPointList;
            }
            set
            {
                m_constraintPointList = value;
            }
        }

        /// <summary>
        /// Updates the parametric value of the specified ConstrainedPoint
        /// </summary>
        /// <param name="ConstrainedPointTag"></param>
        /// <param name="distanceAlong"></param>
        protected void UpdateConstrainedPointByTag(Int32 ConstrainedPointTag, Double distanceAlong)
        {
            GetContrainedPoint(ConstrainedPointTag).SetDistanceAlong(distanceAlong);
        }

        /// <summary>
        /// Returns all the constrained points owned by this rule
        /// </summary>
        /// <returns></returns>
        public virtual IEnumerable<ConstrainedPointEntity2d> GetConstrainedPoints()
        {
            foreach (Object pointRule in m_constraintPointList)
            {
                yield return (pointRule as ConstrainedPointEntity2dRule).ConstrainedPoint;
            }
        }

        #region Referenced entities

        /// <summary>
        /// Yields the base element of each constrained point, which is the geometry the point is
        /// placed on.
        /// </summary>
        IEnumerable<GeometricEntity> ReferencedEntityThorughConstrainedPoint
        {
            get
            {
                if (GetConstrainedPoints() != null)
                    foreach (ConstrainedPointEntity2d cp in GetConstrainedPoints())
                    {
                        yield return cp.BaseElement;
                    }
            }
        }

        /// <summary>
        /// Gives the iterator below access to the base class's referenced entities.
        /// </summary>
        private IEnumerable<Entity> BaseInternalReferencedEntities
        {
            get
            {
                return base.InternalReferencedEntities;
            }
        }

        /// <summary>
        /// A reference is mandatory if the base says so or if the entity is the base element of any
        /// constrained point. The constrained points themselves are not tested here.
        /// </summary>
        protected override bool IsReferenceMandatoryInternal(Entity referencedEntity)
        {
            if (base.IsReferenceMandatoryInternal(referencedEntity))
            {
                return true;
            }
            foreach (GeometricEntity ge in ReferencedEntityThorughConstrainedPoint)
            {
                if (ge == referencedEntity)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Yields the constrained points' base elements first, then the points themselves, then the
        /// base class's entities, so one entity can be yielded more than once.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (GeometricEntity ge in ReferencedEntityThorughConstrainedPoint)
                {
                    yield return ge;
                }
                if (GetConstrainedPoints() != null)
                    foreach (ConstrainedPointEntity2d cp in GetConstrainedPoints())
                    {
                        yield return cp;
                    }
                foreach (Entity e in BaseInternalReferencedEntities)
                {
                    yield return e;
                }
            }
        }

        #endregion

        /// <summary>
        /// Determines if a target should be updated given a set of changes to the objectSpace
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="changeEvents"></param>
        /// <returns></returns>
        protected virtual TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace,
            IEnumerable<ObjectChangeInfo> changeEvents)
        {
            foreach (ObjectChangeInfo ci in changeEvents)
            {
                if (!((ci.ObjectType == typeof(ConstrainedPointEntity2d)) ||
                      ci.ObjectType.IsSubclassOf(typeof(ConstrainedPointEntity2d))))
                {
                    return TargetEvaluationStatus.Accepted;
                }
            }

            return TargetEvaluationStatus.Rejected;
        }

        private IEnumerable<RuleImpactOnTarget> BaseGetTargetChangesInternal()
        {
            return base.GetTargetChangesInternal();
        }

        /// <summary>
        /// After the base class's impacts, adds one Deleted impact for each owned constrained
        /// point.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            foreach (var c in BaseGetTargetChangesInternal())
                yield return c;

            foreach (ConstrainedPointEntity2d p in GetConstrainedPoints())
                yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Deleted,
                    p, false, true);
        }
    }
}
