/*
 * Wraps one variable-slope entry as an entity that holds no values itself. Each constructor stores
 * a back-reference to the owning VariableSlopeDefinitionEntity in one holder and builds a
 * DistanceAlongSlopeEntityRule from the supplied entries in a second holder. Every public entry
 * property reads the rule back out of its holder at call time and forwards to the matching rule
 * property. Which properties carry values depends on the constructor used. The two- and
 * four-argument forms fill the single reference distance, slope and offset. The eleven-argument
 * form fills the start, end, design speed and arc-length entries.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public sealed class DistanceAlongSlopeEntity : Entity
    {
        /// <summary>
        /// Holds the DistanceAlongSlopeEntityRule behind every entry property; the getters treat
        /// any other object found here as having no rule.
        /// </summary>
        private IObjectHolder m_distanceAlongSlopeEntryRuleHolder = new ObjectHolder();
        /// <summary>
        /// Holds the owning VariableSlopeDefinitionEntity, which passes itself in when its add
        /// overloads create entries.
        /// </summary>
        private IObjectHolder m_parentVariableSlopeDefinitionEntityHolder = new ObjectHolder();

        #region Constructors & Factory

        /// <summary>
        /// Reached through Create, which assigns nothing to either holder, so the getters depend
        /// entirely on what is later placed in the holders.
        /// </summary>
        private DistanceAlongSlopeEntity() { }

        internal static DistanceAlongSlopeEntity Create()
        {
            return new DistanceAlongSlopeEntity();
        }

        /// <summary>
        /// Span form: the rule constructor skips null arguments, so only the entries actually
        /// supplied become readable through the Start, End, DesignSpeed and ArcLength properties.
        /// </summary>
        public DistanceAlongSlopeEntity(VariableSlopeDefinitionEntity variableSlopeEntity, DistanceAlongEntry stDistanceAlong, SlopeEntry stSlope, DeltaZEntry stOffset, DistanceAlongEntry endDistanceAlong, SlopeEntry endSlope, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style, VelocityEntry designSpeed, DistanceEntry arcLength1, DistanceEntry arcLength2)
        {
            m_parentVariableSlopeDefinitionEntityHolder.ObjectReference = variableSlopeEntity;
            m_distanceAlongSlopeEntryRuleHolder.ObjectReference = new DistanceAlongSlopeEntityRule(stDistanceAlong, stSlope, stOffset, endDistanceAlong, endSlope, endOffset, style, designSpeed, arcLength1, arcLength2);
        }

        /// <summary>
        /// Single-point form: distance, slope and offset go under the rule's plain reference tags,
        /// so this path fills none of the Start or End properties.
        /// </summary>
        public DistanceAlongSlopeEntity(VariableSlopeDefinitionEntity variableSlopeEntity, DistanceAlongEntry distanceAlong, SlopeEntry slope, DeltaZEntry offset, OptionEntry<ComplexSlopeStyle> style)
        {
            m_parentVariableSlopeDefinitionEntityHolder.ObjectReference = variableSlopeEntity;
            m_distanceAlongSlopeEntryRuleHolder.ObjectReference = new DistanceAlongSlopeEntityRule(distanceAlong, slope, offset, style);
        }

        /// <summary>
        /// Minimal single-point form; because no style is passed, the rule keeps its default
        /// Constant slope style.
        /// </summary>
        public DistanceAlongSlopeEntity(VariableSlopeDefinitionEntity variableSlopeEntity, DistanceAlongEntry distanceAlong, SlopeEntry slope)
        {
            m_parentVariableSlopeDefinitionEntityHolder.ObjectReference = variableSlopeEntity;
            m_distanceAlongSlopeEntryRuleHolder.ObjectReference = new DistanceAlongSlopeEntityRule(distanceAlong, slope);
        }

        #endregion

        #region Internal Properties

        //DistanceAlongSlopeEntityRule
        internal IObjectHolder DistanceAlongSlopeEntityRuleHolder
        {
            get { return m_distanceAlongSlopeEntryRuleHolder; }
            // Replacing this holder redirects every public entry property below, because each one
            // reads the rule from the field on every call.
            set { m_distanceAlongSlopeEntryRuleHolder = value; }
        }
        #endregion

        #region Public properties
        /// <summary>
        /// Distance of a single-point entry, filled only by the two- and four-argument
        /// constructors.
        /// </summary>
        public DistanceAlongEntry ReferenceDistanceAlongEntry
        {
            get
            {
                // The as-cast turns a missing or foreign object into a null result instead of an
                // exception, and every getter below repeats this pattern.
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceDistance;
                return null;
            }
        }

        public SlopeEntry ReferenceSlopeEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceSlope;
                return null;
            }
        }

        public DeltaZEntry ReferenceOffsetEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceOffset;
                return null;
            }
        }

        /// <summary>
        /// VariableSlopeDefinitionEntity reads this start distance's Value when it orders new
        /// entries, so entities kept in its list need it set.
        /// </summary>
        public DistanceAlongEntry ReferenceStartDistanceAlongEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceStartDistance;
                return null;
            }
        }

        public SlopeEntry ReferenceStartSlopeEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceStartSlope;
                return null;
            }
        }

        public DeltaZEntry ReferenceStartOffsetEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceStartOffset;
                return null;
            }
        }

        public DistanceAlongEntry ReferenceEndDistanceAlongEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceEndDistance;
                return null;
            }
        }

        public SlopeEntry ReferenceEndSlopeEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceEndSlope;
                return null;
            }
        }

        public DeltaZEntry ReferenceEndOffsetEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceEndOffset;
                return null;
            }
        }

        /// <summary>
        /// Filled only when a non-null speed reaches the eleven-argument constructor; the parent's
        /// add overloads without a speed parameter pass null.
        /// </summary>
        public VelocityEntry ReferenceDesignSpeedEntry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceDesignSpeed;
                return null;
            }
        }

        /// <summary>
        /// Filled only through the parent's add overloads that take arc lengths; the others pass
        /// null, so the rule stores no entry for it.
        /// </summary>
        public DistanceEntry ReferenceArcLength1Entry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceArcLength1;
                return null;
            }
        }

        public DistanceEntry ReferenceArcLength2Entry
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.ReferenceArcLength2;
                return null;
            }
        }

        /// <summary>
        /// Returns the rule's style field, which starts as Constant; the four- and eleven-argument
        /// constructors overwrite it with whatever they receive, including null.
        /// </summary>
        public OptionEntry<ComplexSlopeStyle> SlopeStyle
        {
            get
            {
                var rule = this.m_distanceAlongSlopeEntryRuleHolder.ObjectReference as DistanceAlongSlopeEntityRule;
                if (rule != null)
                    return rule.SlopeStyle;
                return null;
            }
        }

        public VariableSlopeDefinitionEntity ParentVariableSlopeDefinitionEntity
        {
            // Reads through the internal holder property, so a holder swapped in by its setter is
            // what gets read; a reference of any other type yields null.
            get { return this.ParentVariableSlopeDefinitionEntityHolder.ObjectReference as VariableSlopeDefinitionEntity; }
        }

        #endregion

        #region internal Properties

        internal IObjectHolder ParentVariableSlopeDefinitionEntityHolder
        {
            get { return this.m_parentVariableSlopeDefinitionEntityHolder; }
            // Assigning a new holder changes the parent this entity reports but does not touch the
            // VariableSlopes list of the previous parent.
            set { this.m_parentVariableSlopeDefinitionEntityHolder = value; }
        }
        #endregion
    }
}
