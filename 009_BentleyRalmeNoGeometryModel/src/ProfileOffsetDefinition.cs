/*
 * Carries one offset definition into the rule's SetOffsetDefinition: start and end offsets, an
 * unsigned magnitude with a side, a start offset with a ratio, or a single offset.
 * SetOffsetDefinition picks entries by OffsetMethod. Each constructor and setter sets the method
 * together with its entries but leaves the other fields as they were. After a switch the old
 * entries remain; the rule ignores them, except Ratio, which it copies for single, unsigned and
 * variable offsets whenever it is non-null.
 */
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileOffsetDefinition
    {
        OffsetDefinitionMethod m_offsetDefinitionMethod;

        OptionEntry<OffsetSide> m_offsetSide;

        DeltaZEntry m_unsignedSingleOffset;

        DeltaZEntry m_startOffset;

        DeltaZEntry m_endOffset;

        DeltaZEntry m_singleOffset;

        RatioEntry m_ratio;

        /// <summary>
        /// Leaves every entry null and the method at its enum default until a setter runs.
        /// SetOffsetDefinition dereferences the entries its method needs.
        /// </summary>
        public ProfileOffsetDefinition() { }

        public ProfileOffsetDefinition(DeltaZEntry startOffset, DeltaZEntry endOffset)
        {
            m_startOffset = startOffset;
            m_endOffset = endOffset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.VariableOffset;
        }

        /// <summary>
        /// The offset is stored as unsigned: the rule uses its absolute value and takes the sign
        /// from the side.
        /// </summary>
        public ProfileOffsetDefinition(DeltaZEntry singleOffset, OptionEntry<OffsetSide> offsetSide)
        {
            m_unsignedSingleOffset = singleOffset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.UnsignedSingleOffset;
            m_offsetSide = offsetSide;
        }

        /// <summary>
        /// The rule derives the end offset from this ratio and dereferences it, so it must be
        /// supplied.
        /// </summary>
        public ProfileOffsetDefinition(DeltaZEntry offset, RatioEntry ratio)
        {
            m_startOffset = offset;
            m_ratio = ratio;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.OffsetAndRatio;
        }

        public ProfileOffsetDefinition(DeltaZEntry offset)
        {
            m_singleOffset = offset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.SingleOffset;
        }

        internal DeltaZEntry StartOffset { get { return m_startOffset; } }

        internal DeltaZEntry SingleOffset { get { return m_singleOffset; } }
        internal DeltaZEntry UnsignedSingleOffset { get { return m_unsignedSingleOffset; } }
        internal OptionEntry<OffsetSide> UnsignedSingleOffsetSide {get{ return m_offsetSide;} }

        internal DeltaZEntry EndOffset { get { return m_endOffset; } }

        internal RatioEntry Ratio { get { return m_ratio; } }

        internal OffsetDefinitionMethod OffsetMethod { get { return m_offsetDefinitionMethod; } }

        public void SetVariableOffsetByStartAndEndOffset(
            DeltaZEntry startOffset,
            DeltaZEntry endOffset)
        {
            m_startOffset = startOffset;
            m_endOffset = endOffset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.VariableOffset;
        }

        public void SetSingleOffset(DeltaZEntry offset)
        {
            m_singleOffset = offset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.SingleOffset;
        }

        public void SetUnsignedSingleOffset(DeltaZEntry offset, OptionEntry<OffsetSide> offsetSide)
        {
            m_unsignedSingleOffset = offset;
            m_offsetSide = offsetSide;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.UnsignedSingleOffset;
        }

        public void SetStartOffsetAndRatio(DeltaZEntry offset, RatioEntry ratio)
        {
            m_startOffset = offset;
            m_ratio = ratio;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.OffsetAndRatio;
        }

        /// <summary>
        /// Changes only the ratio, not the method. The rule copies a non-null ratio for the other
        /// methods and requires one for OffsetAndRatio.
        /// </summary>
        public void SetRatio(RatioEntry ratio)
        {
            m_ratio = ratio;
        }

    }



}
