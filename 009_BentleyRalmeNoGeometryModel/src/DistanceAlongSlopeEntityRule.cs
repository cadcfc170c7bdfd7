/*
 * Stores the inputs of one variable-slope entry as tagged entries of an EnhancedRule, so
 * DistanceAlongSlopeEntity can read them back by key. Each constructor registers its arguments
 * with AddEntry under a ReferenceTag value. Each getter retrieves that same key with GetEntry and
 * casts the result to the expected entry type. The slope style is kept in an ordinary field rather
 * than as a tagged entry. Evaluation accepts every change without computing anything, so within
 * the rule framework the class acts as a value container.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    public sealed class DistanceAlongSlopeEntityRule : EnhancedRule
    {
        /// <summary>
        /// Keys for AddEntry and GetEntry, grouped by tens: 10s for a single reference point, 20s
        /// for a span start, 30s for a span end and 40s for design speed and arc lengths. A getter
        /// and the constructor that fills it must use the same tag.
        /// </summary>
        private enum ReferenceTag
        {
            ReferenceDistanceEntry = 10,
            ReferenceSlopeEntry = 11,
            ReferenceOffsetEntry = 12,

            ReferenceStartDistanceEntry = 20,
            ReferenceStartSlopeEntry = 21,
            ReferenceStartOffsetEntry = 22,

            ReferenceEndDistanceEntry = 30,
            ReferenceEndSlopeEntry = 31,
            ReferenceEndOffsetEntry = 32,

            ReferenceDesignSpeedEntry = 40,
            ReferenceArcLength1Entry = 41,
            ReferenceArcLength2Entry = 42
        }

        /// <summary>
        /// The default of Constant survives in the two-argument constructor and in Create. The
        /// other constructors overwrite it with their style argument even when that argument is
        /// null.
        /// </summary>
        private OptionEntry<ComplexSlopeStyle> m_slopeStyle = new OptionEntry<ComplexSlopeStyle>(ComplexSlopeStyle.Constant);

        #region Constructors - Factory

        /// <summary>
        /// Create goes through this constructor, which adds no entries, so the resulting rule has
        /// no tagged entries.
        /// </summary>
        private DistanceAlongSlopeEntityRule() { }

        internal static DistanceAlongSlopeEntityRule Create()
        {
            return new DistanceAlongSlopeEntityRule();
        }

        /// <summary>
        /// Adds both entries without null checks, unlike the span constructor below.
        /// </summary>
        public DistanceAlongSlopeEntityRule(DistanceAlongEntry distance, SlopeEntry slope)
        {
            AddEntry((uint)ReferenceTag.ReferenceDistanceEntry, distance);
            AddEntry((uint)ReferenceTag.ReferenceSlopeEntry, slope);
        }

        public DistanceAlongSlopeEntityRule(DistanceAlongEntry distance, SlopeEntry slope, DeltaZEntry offset, OptionEntry<ComplexSlopeStyle> style)
        {
            AddEntry((uint)ReferenceTag.ReferenceDistanceEntry, distance);
            AddEntry((uint)ReferenceTag.ReferenceSlopeEntry, slope);
            AddEntry((uint)ReferenceTag.ReferenceOffsetEntry, offset);
            m_slopeStyle = style;
        }

        /// <summary>
        /// Adds only the arguments that are non-null. A span built with slopes but no offsets
        /// therefore has nothing stored under tags 22 and 32, and the same applies to speed and arc
        /// lengths.
        /// </summary>
        public DistanceAlongSlopeEntityRule(DistanceAlongEntry stDistance, SlopeEntry stSlope, DeltaZEntry stOffset, DistanceAlongEntry endDistance, SlopeEntry endSlope, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style, VelocityEntry designSpeed, DistanceEntry arcLength1, DistanceEntry arcLength2)
        {
            if (stDistance != null)
                AddEntry((uint)ReferenceTag.ReferenceStartDistanceEntry, stDistance);
            if (stSlope != null)
                AddEntry((uint)ReferenceTag.ReferenceStartSlopeEntry, stSlope);
            if (stOffset != null)
                AddEntry((uint)ReferenceTag.ReferenceStartOffsetEntry, stOffset);

            if (endDistance != null)
                AddEntry((uint)ReferenceTag.ReferenceEndDistanceEntry, endDistance);
            if (endSlope != null)
                AddEntry((uint)ReferenceTag.ReferenceEndSlopeEntry, endSlope);
            if (endOffset != null)
                AddEntry((uint)ReferenceTag.ReferenceEndOffsetEntry, endOffset);

            if (designSpeed != null)
                AddEntry((uint)ReferenceTag.ReferenceDesignSpeedEntry, designSpeed);
            if (arcLength1 != null)
                AddEntry((uint)ReferenceTag.ReferenceArcLength1Entry, arcLength1);
            if (arcLength2 != null)
                AddEntry((uint)ReferenceTag.ReferenceArcLength2Entry, arcLength2);

            m_slopeStyle = style;
        }

        #endregion

        #region Public properties

        public DistanceAlongEntry ReferenceDistance
        {
            // Uses a direct cast rather than as: a null entry passes through, but an entry of
            // another type stored under this tag throws InvalidCastException.
            get { return (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceDistanceEntry); }
        }

        public SlopeEntry ReferenceSlope
        {
            get { return (SlopeEntry)GetEntry((uint)ReferenceTag.ReferenceSlopeEntry); }
        }

        public DeltaZEntry ReferenceOffset
        {
            get { return (DeltaZEntry)GetEntry((uint)ReferenceTag.ReferenceOffsetEntry); }
        }


        /// <summary>
        /// This and the other Start and End getters read tags that only the span constructor adds.
        /// </summary>
        public DistanceAlongEntry ReferenceStartDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceStartDistanceEntry); }
        }

        public SlopeEntry ReferenceStartSlope
        {
            get { return (SlopeEntry)GetEntry((uint)ReferenceTag.ReferenceStartSlopeEntry); }
        }

        public DeltaZEntry ReferenceStartOffset
        {
            get { return (DeltaZEntry)GetEntry((uint)ReferenceTag.ReferenceStartOffsetEntry); }
        }


        public DistanceAlongEntry ReferenceEndDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceEndDistanceEntry); }
        }

        public SlopeEntry ReferenceEndSlope
        {
            get { return (SlopeEntry)GetEntry((uint)ReferenceTag.ReferenceEndSlopeEntry); }
        }

        public DeltaZEntry ReferenceEndOffset
        {
            get { return (DeltaZEntry)GetEntry((uint)ReferenceTag.ReferenceEndOffsetEntry); }
        }

        public VelocityEntry ReferenceDesignSpeed
        {
            get { return (VelocityEntry)GetEntry((uint)ReferenceTag.ReferenceDesignSpeedEntry); }
        }

        public DistanceEntry ReferenceArcLength1
        {
            get { return (DistanceEntry)GetEntry((uint)ReferenceTag.ReferenceArcLength1Entry); }
        }

        public DistanceEntry ReferenceArcLength2
        {
            get { return (DistanceEntry)GetEntry((uint)ReferenceTag.ReferenceArcLength2Entry); }
        }

        /// <summary>
        /// Unlike the tagged entries, the style can still be replaced after construction through
        /// this setter.
        /// </summary>
        public OptionEntry<ComplexSlopeStyle> SlopeStyle
        {
            get { return m_slopeStyle; }
            set { m_slopeStyle = value; }
        }

        #endregion

        #region Evaluation core
        /// <summary>
        /// Always reports Accepted and ignores the tracker, change events and cycle info, so
        /// changes to the stored entries cause no recalculation here.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        /// <summary>
        /// Adds nothing to the report, so this rule never flags an integrity problem.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
        #endregion
    }
}
