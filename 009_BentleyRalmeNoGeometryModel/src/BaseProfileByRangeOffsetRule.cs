/*
 * Abstract rule base that stores a reference 2D linear entity, a DeltaZ entry and optional start
 * and end distance entries in numbered slots, and derives a trimmed reference element from them.
 * The start and end methods decide whether the distance entries exist: SetDistanceDefinition adds,
 * replaces or removes the entries and then records the methods. StartCutDistance and
 * EndCutDistance turn EntireElement into 0 and the reference length. IsNeedsCutting decides
 * whether ReferenceLinearElementAdjusted trims the reference with those cuts. The effective
 * distances swap the entries when the start cut lies past the end cut.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class BaseProfileByRangeOffsetRule : BaseProfileByProjectingFeaturizedEntityRule
    {
        /// <summary>
        /// Entry slots: 1 holds DeltaZ, 2 holds the start distance and 3 holds the end distance.
        /// These match the literal numbers passed to AddEntry, GetEntry, RemoveEntry and
        /// ReplaceEntry.
        /// </summary>
        private enum EntryTag
        {
            DeltaZ = 1,
            StartDistance = 2,
            EndDistance = 3
        }

        /// <summary>
        /// Slot 1 for references holds the reference LinearEntity2d read by
        /// ReferenceLinearEntity2d.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencedLinearEntity2d = 1
        }

        /// <summary>
        /// Both methods default to EntireElement, so a rule that has no distance definition uses
        /// the whole reference element.
        /// </summary>
        private OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);

        private OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);

        private OptionEntry<OffsetSide> m_offsetSide = new OptionEntry<OffsetSide>(OffsetSide.Left);

        /// <summary>
        /// Sets no reference and no entries. CheckIntegrity logs whichever of these is still
        /// missing.
        /// </summary>
        protected BaseProfileByRangeOffsetRule()
        {
        }

        /// <summary>
        /// Construct a new rule that evaluates to a project of a referenced linear entity either along a horizontal plane, or along a plane inclined by following the given vertical profile.<br />
        /// This rule will convert the radii and spirals to LinearPointCollection geometry to project the linear geometry
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity"></param>
        /// <param name="deltaz">The delta height of the projected element from the referenced entity</param>
        /// <param name="distanceDefinition">An option for define start and end distance for this rule. This option is not for vertical rule because the crossfall rule has the start and end crossfall values</param>
        public BaseProfileByRangeOffsetRule(CivilModel civilModel, LinearEntity2d referenceLinearEntity, DeltaZEntry deltaz, DistanceDefinition distanceDefinition)
            : base(civilModel)
        {
            // When the given entity has a base entity, that base is stored instead, so
            // ReferenceLinearEntity2d can differ from the argument. The argument is dereferenced
            // here, so it must not be null.
            if (referenceLinearEntity.BaseLinearEntity2d == null)
            {
                AddMandatoryReferenceEntity(1, referenceLinearEntity);
            }
            else
            {
                AddMandatoryReferenceEntity(1, referenceLinearEntity.BaseLinearEntity2d);
            }
            // A null deltaz becomes a zero offset, so DeltaZ is always set after this constructor.
            if (deltaz == null)
            {
                DeltaZEntry entry = new DeltaZEntry(0.0);
                AddEntry(1, entry);
            }
            else
            {
                AddEntry(1, deltaz);
            }
            // A null definition becomes a default DistanceDefinition, so the method fields are
            // always written.
            if (distanceDefinition == null)
            {
                SetDistanceDefinition(new DistanceDefinition());
            }
            else
            {
                SetDistanceDefinition(distanceDefinition);
            }
        }

        /// <summary>
        /// Unlike the other constructor, this one stores the entity as given without resolving its
        /// base entity, and it adds no DeltaZ entry.
        /// </summary>
        public BaseProfileByRangeOffsetRule(CivilModel civilModel, LinearEntity2d referenceLinearEntity)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity(1, referenceLinearEntity);
            SetDistanceDefinition(new DistanceDefinition());
        }

        /// <summary>
        /// Gets the deltaz.
        /// </summary>
        public DeltaZEntry DeltaZ => (DeltaZEntry)GetEntry(1);

        /// <summary>
        /// Gets the LinearEntity2d being profiled for an intervalled element, or the LinearEntity2d being fully extended. This may or may not have a base linear entity2d depending on the configuration
        /// </summary>
        public LinearEntity2d ReferenceLinearEntity2d => GetReferenceEntity<LinearEntity2d>(1);

        public OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
        {
            get
            {
                return m_startDistanceMethod;
            }
            set
            {
                m_startDistanceMethod = value;
            }
        }

        public OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
        {
            get
            {
                return m_endDistanceMethod;
            }
            set
            {
                m_endDistanceMethod = value;
            }
        }

        public DistanceAlongEntry StartDistance => (DistanceAlongEntry)GetEntry(2);

        public DistanceAlongEntry EndDistance => (DistanceAlongEntry)GetEntry(3);

        public double StartCutDistance
        {
            get
            {
                // EntireElement means cut from 0. Any other method reads the StartDistance entry,
                // which must then be present.
                if (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                {
                    return 0.0;
                }
                return StartDistance.Value;
            }
        }

        public double EndCutDistance
        {
            get
            {
                // EntireElement means cut at the end of the reference: for a reference 250 long
                // the result is 250. With no reference geometry the result is 0.
                if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                {
                    if (ReferenceGeometry != null)
                    {
                        return ReferenceGeometry.Length;
                    }
                    return 0.0;
                }
                return EndDistance.Value;
            }
        }

        public bool IsNeedsCutting
        {
            get
            {
                // Example: a GivenDistance start of 10 returns true. If the start is not
                // GivenDistance and the end is GivenDistance at 300 on a 250-long reference, the
                // result is false.
                if (StartDistanceMethod.Value != 0 || EndDistanceMethod.Value != 0)
                {
                    if (StartDistanceMethod.Value == DistanceDefinitionMethod.GivenDistance && StartDistance.Value >= 0.0)
                    {
                        return true;
                    }
                    if (EndDistanceMethod.Value == DistanceDefinitionMethod.GivenDistance && EndDistance.Value <= ReferenceGeometry.Length)
                    {
                        return true;
                    }
                    return false;
                }
                return false;
            }
        }

        public DistanceAlongEntry EffectiveStartDistance
        {
            get
            {
                // Example: a start cut of 80 and an end cut of 20 return the EndDistance entry
                // here and StartDistance below. A tie keeps the stored order. The returned entries
                // may be null.
                if (!(StartCutDistance > EndCutDistance))
                {
                    return StartDistance;
                }
                return EndDistance;
            }
        }

        public DistanceAlongEntry EffectiveEndDistance
        {
            get
            {
                if (!(StartCutDistance > EndCutDistance))
                {
                    return EndDistance;
                }
                return StartDistance;
            }
        }

        public LinearElement ReferenceGeometry
        {
            get
            {
                // When the reference has a base entity, that base's interval-extended geometry is
                // used instead of the reference's own.
                if (ReferenceLinearEntity2d != null)
                {
                    if (ReferenceLinearEntity2d.BaseLinearEntity2d == null)
                    {
                        return ReferenceLinearEntity2d.BaseIntervalExtendedGeometry;
                    }
                    return ReferenceLinearEntity2d.BaseLinearEntity2d.BaseIntervalExtendedGeometry;
                }
                return null;
            }
        }

        public DistanceDefinition GetDistanceDefinition()
        {
            // Passes the stored entries themselves, not copies. Under EntireElement these entries
            // may be null.
            return new DistanceDefinition(StartDistanceMethod.Value, StartDistance, EndDistanceMethod.Value, EndDistance);
        }

        public void SetDistanceDefinition(DistanceDefinition distanceDefinition)
        {
            //add and remove distances based on method selection. If no method - remove the distances totally.
            if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.EntireElement && distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement)
            {
                // When both methods are EntireElement, every stored distance entry is removed, so
                // GetEntry finds nothing in slots 2 and 3.
                if (StartDistance != null)
                {
                    RemoveEntry(2, StartDistance);
                }
                if (EndDistance != null)
                {
                    RemoveEntry(3, EndDistance);
                }
            }
            else
            {
                // The end slot is handled before the start slot. The entry is added as a shallow
                // copy when it is absent and the method is non-zero, removed under EntireElement,
                // and replaced with a shallow copy when the stored entry differs by != from the
                // given one.
                if (EndDistance == null && distanceDefinition.EndDistanceMethod != 0)
                {
                    AddEntry(3, distanceDefinition.EndDistance.ShallowCopy());
                }
                else if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.EntireElement)
                {
                    if (EndDistance != null)
                    {
                        RemoveEntry(3, EndDistance);
                    }
                }
                else if (EndDistance != distanceDefinition.EndDistance)
                {
                    ReplaceEntry(3, EndDistance, distanceDefinition.EndDistance.ShallowCopy());
                }
                // The start slot follows the same add, remove and replace order as the end slot
                // above.
                if (StartDistance == null && distanceDefinition.StartDistanceMethod != 0)
                {
                    AddEntry(2, distanceDefinition.StartDistance.ShallowCopy());
                }
                else if (distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement)
                {
                    if (StartDistance != null)
                    {
                        RemoveEntry(2, StartDistance);
                    }
                }
                else if (StartDistance != distanceDefinition.StartDistance)
                {
                    ReplaceEntry(2, StartDistance, distanceDefinition.StartDistance.ShallowCopy());
                }
            }
            // The methods are written into the existing option entries rather than new ones, so
            // anyone holding StartDistanceMethod or EndDistanceMethod sees the change.
            StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
            EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
        }

        /// <summary>
        /// only for subclassers -- the distance in is specified in UOR, and the returned geometry will be in uoR.
        /// </summary>
        protected LinearElement ReferenceLinearElementAdjusted
        {
            get
            {
                LinearElement linearElement = ReferenceGeometry;
                if (linearElement == null)
                {
                    return null;
                }
                // Trims with StartCutDistance and EndCutDistance in their stored order, not with
                // the effective distances used by subclasses.
                if (IsNeedsCutting)
                {
                    return linearElement.GetPartialByDistances(StartCutDistance, EndCutDistance);
                }
                return linearElement;
            }
        }

        protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // The rule's own reference entity asks for interval geometry, and every other entity
            // is passed to the base class.
            if (ReferenceLinearEntity2d == entity)
            {
                return Linear2dReferenceInterest.IntervalGeometry;
            }
            return base.GetLinear2dReferenceInterest(entity);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Logged with the severe flag, unlike the DeltaZ check below. The base class
            // CheckIntegrity is not called from here.
            if (ReferenceLinearEntity2d == null)
            {
                report.AddLog(true, this, " : Missing ReferenceLinearEntity2d.");
            }
            if (DeltaZ == null)
            {
                // This log is written as not severe, so a missing DeltaZ is recorded but does
                // not fail the integrity check.
                report.AddLog(false, this, " : Missing DeltaZ.");
            }
        }
    }
}
