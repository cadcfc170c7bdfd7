using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Model;
using System;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Object containing offset definition.
    /// </summary>
    public class OffsetDefinition
        {
        /// <summary>
        /// OffsetDefinitionMethod decides which of the offset fields below are read. The setters
        /// never clear the others, so stale values can remain.
        /// </summary>
        private OffsetDefinitionMethod m_offsetDefinitionMethod;
        private Objects.OptionEntry<OffsetSide> m_offsetSide;
        private OffsetEntry m_unsignedSingleOffset;
        private OffsetEntry m_startOffset;
        private OffsetEntry m_endOffset;
        private OffsetEntry m_singleOffset;
        private RatioEntry m_ratio;
        /// <summary>
        /// Constructor called by serialization
        /// </summary>
        public OffsetDefinition()
            {
            }

        /// <summary>
        /// This method defines a variable offset by a start and end offset.
        /// </summary>
        /// <param name="startOffset">Start Offset.</param>
        /// <param name="endOffset">End Offset.</param>
        public OffsetDefinition(OffsetEntry startOffset, OffsetEntry endOffset)
            {
            m_startOffset = startOffset;
            m_endOffset = endOffset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.VariableOffset;
            }

        /// <summary>
        /// This method defines a single unsigned offset from centerline.
        /// </summary>
        /// <param name="singleOffset">Single offset</param>
        /// <param name="offsetSide">Side from which offset is measured.</param>
        public OffsetDefinition(OffsetEntry singleOffset, Objects.OptionEntry<OffsetSide> offsetSide)
            {
            m_unsignedSingleOffset = singleOffset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.UnsignedSingleOffset;
            m_offsetSide = offsetSide;
            }

        /// <summary>
        /// This method defines an offset starting at start offset and varying by a specified ratio.
        /// </summary>
        /// <param name="offset">Start Offset.</param>
        /// <param name="ratio">Ratio.</param>
        public OffsetDefinition(OffsetEntry offset, RatioEntry ratio)
            {
            // This leaves the end offset unset. The start-and-end ratio constructor below uses the
            // same method value, so readers must handle a null EndOffset.
            m_startOffset = offset;
            m_ratio = ratio;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.OffsetAndRatio;
            }

        /// <summary>
        /// This method defines an offset from a start offset to an end offset, varying by a specified ratio.
        /// This means that between the start and end offsets, the ratio of the distances from the beginning of the segment is always the same.
        /// </summary>
        /// <param name="startOffset">Start Offset.</param>
        /// <param name="endOffset">End Offset.</param>
        /// <param name="ratio">Ratio.</param>
        public OffsetDefinition(OffsetEntry startOffset, OffsetEntry endOffset, RatioEntry ratio)
            {
            m_startOffset = startOffset;
            m_endOffset = endOffset;
            m_ratio = ratio;
            // This uses the same method as the single-start ratio form. Only a non-null EndOffset
            // tells the two apart.
            m_offsetDefinitionMethod = OffsetDefinitionMethod.OffsetAndRatio;
            }

        /// <summary>
        /// This method defines a single offset from centerline.
        /// </summary>
        /// <param name="offset">Offset.</param>
        public OffsetDefinition(OffsetEntry offset)
            {
            m_singleOffset = offset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.SingleOffset;
            }

        /// <summary>
        /// Start Offset.
        /// </summary>
        internal OffsetEntry StartOffset
            {
            get { return m_startOffset; }
            }

        /// <summary>
        /// Offset.
        /// </summary>
        internal OffsetEntry SingleOffset
            {
            get { return m_singleOffset; }
            }

        /// <summary>
        /// Unsigned Offset.
        /// </summary>
        internal OffsetEntry UnsignedSingleOffset
            {
            get { return m_unsignedSingleOffset; }
            }

        /// <summary>
        /// Side from which unsigned offset is measured.
        /// </summary>
        internal Objects.OptionEntry<OffsetSide> UnsignedSingleOffsetSide
            {
            get { return m_offsetSide; }
            }

        /// <summary>
        /// End Offset.
        /// </summary>
        internal OffsetEntry EndOffset
            {
            get { return m_endOffset; }
            }

        /// <summary>
        /// Ratio.
        /// </summary>
        internal RatioEntry Ratio
            {
            get { return m_ratio; }
            }

        /// <summary>
        /// Offset Method.
        /// </summary>
        internal OffsetDefinitionMethod OffsetMethod
            {
            get { return m_offsetDefinitionMethod; }
            }

        /// <summary>
        /// This method defines a variable offset by a start and end offset.
        /// </summary>
        /// <param name="startOffset">Start Offset.</param>
        /// <param name="endOffset">End Offset.</param>
        public void SetVariableOffsetByStartAndEndOffset(OffsetEntry startOffset, OffsetEntry endOffset)
            {
            m_startOffset = startOffset;
            m_endOffset = endOffset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.VariableOffset;
            }

        /// <summary>
        /// This method defines a single offset from centerline.
        /// </summary>
        /// <param name="offset">Offset.</param>
        public void SetSingleOffset(OffsetEntry offset)
            {
            m_singleOffset = offset;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.SingleOffset;
            }

        /// <summary>
        /// This method defines a single unsigned offset from centerline.
        /// </summary>
        /// <param name="offset">Offset.</param>
        /// <param name="offsetSide">Side from which offset is measured.</param>
        public void SetUnsignedSingleOffset(OffsetEntry offset, Objects.OptionEntry<OffsetSide> offsetSide)
            {
            m_unsignedSingleOffset = offset;
            m_offsetSide = offsetSide;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.UnsignedSingleOffset;
            }

        /// <summary>
        /// This method defines an offset from a start offset to an end offset, varying by a specified ratio.
        /// This means that between the start and end offsets, the ratio of the two distances from the beginning of the segment is always the same.
        /// </summary>
        /// <param name="startOffset">Offset at the beginning of the segment.</param>
        /// <param name="endOffset">Offset at the end of the segment.</param>
        /// <param name="ratio">Ratio</param>
        public void SetStartOffsetAndRatio(OffsetEntry startOffset, OffsetEntry endOffset, RatioEntry ratio)
            {
            m_startOffset = startOffset;
            m_endOffset = endOffset;
            m_ratio = ratio;
            m_offsetDefinitionMethod = OffsetDefinitionMethod.OffsetAndRatio;
            }

        /// <summary>
        /// Sets the ratio.
        /// </summary>
        /// <param name="ratio">Ratio.</param>
        public void SetRatio(RatioEntry ratio)
            {
            // Only the ratio changes here. The offset method and the offsets are left as they
            // were.
            m_ratio = ratio;
            }
        }

    /// <summary>
    /// Object containing definition of transitions.
    /// </summary>
    public class TransitionDefinition
        {
        private TransitionDefinitionMethod m_backMethod;
        private TransitionDefinitionMethod m_aheadMethod;
        private TransitionDefinitionType m_type;
        private Entry m_backEntry;
        private Entry m_aheadEntry;
        private Entry m_interElementEntry;
        private RadiusEntry m_radiusentry;
        private bool m_aheadTransition;
        private SpiralType m_spiralType;
        private SpiralType m_aheadSpiralType;
        /// <summary>
        /// Constructor.
        /// </summary>
        public TransitionDefinition()
            {
            // Other constructors leave whichever method they don't set at the enum default.
            m_backMethod = TransitionDefinitionMethod.None;
            m_aheadMethod = TransitionDefinitionMethod.None;
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="method">TransitionDefinitionMethod type.</param>
        /// <param name="entry">Entry value.</param>
        public TransitionDefinition(TransitionDefinitionMethod method, Entry entry)
            {
            m_backEntry = entry;
            m_backMethod = method;
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="method">TransitionDefinitionMethod type.</param>
        /// <param name="entry">Entry value.</param>
        /// <param name="spiralType">Type of spiral</param>
        public TransitionDefinition(TransitionDefinitionMethod method, Entry entry, SpiralType spiralType)
            {
            m_backEntry = entry;
            m_backMethod = method;
            m_spiralType = spiralType;
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="method">TransitionDefinitionMethod type.</param>
        /// <param name="entry">Entry value.</param>
        /// <param name="isAhead">True indicates AheadTransition; otherwise BackTransition</param>
        public TransitionDefinition(TransitionDefinitionMethod method, Entry entry, bool isAhead)
            {
            m_aheadTransition = isAhead;
            if (isAhead)
                {
                m_aheadEntry = entry;
                m_aheadMethod = method;
                }
            else
                {
                m_backEntry = entry;
                m_backMethod = method;
                }
            }

        /// <summary>
        /// Constructor for a double spiral transition.
        /// </summary>
        /// <param name="backSpiralmethod">Back spiral transition method.</param>
        /// <param name="backEntry">Back spiral entry.</param>
        /// <param name="intEntry">Intraelement entry.</param>
        /// <param name="aheadSpiralmethod">Ahead spiral transition method.</param>
        /// <param name="aheadEntry">Ahead spiral entry.</param>
        /// <param name="isAhead">True indicates AheadTransition; otherwise BackTransition</param>
        public TransitionDefinition(TransitionDefinitionMethod backSpiralmethod, Entry backEntry, Entry intEntry, TransitionDefinitionMethod aheadSpiralmethod, Entry aheadEntry, bool isAhead)
            {
            m_type = TransitionDefinitionType.DoubleSpiral;
            m_backEntry = backEntry;
            m_aheadEntry = aheadEntry;
            m_interElementEntry = intEntry;
            m_backMethod = backSpiralmethod;
            m_aheadMethod = aheadSpiralmethod;
            m_aheadTransition = isAhead;
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="backSimpleTransition">Back spiral definition.</param>
        /// <param name="lengthEntry">LengthEntry spiral definition.</param>
        /// <param name="aheadSimpleTransition">Ahead spiral definition</param>
        /// <param name="isAhead">True indicates AheadTransition; otherwise BackTransition</param>
        public TransitionDefinition(TransitionDefinition backSimpleTransition, Entry lengthEntry, TransitionDefinition aheadSimpleTransition, bool isAhead)
            {
            m_backEntry = backSimpleTransition.Entry;
            m_aheadEntry = aheadSimpleTransition.Entry;
            m_interElementEntry = lengthEntry;
            m_backMethod = backSimpleTransition.DefinitionMethod;
            m_aheadMethod = aheadSimpleTransition.DefinitionMethod;
            // Without an intermediate length entry, the pair of transitions is treated as a simple
            // transition. Any non-null entry makes it a double spiral.
            if (m_interElementEntry == null)
                {
                m_type = TransitionDefinitionType.Simple;
                }
            else
                {
                m_type = TransitionDefinitionType.DoubleSpiral;
                }
            m_aheadTransition = isAhead;
            // The spiral types are copied from the two source definitions, so the Back and Ahead
            // transitions rebuilt later keep them.
            m_spiralType = backSimpleTransition.m_spiralType;
            m_aheadSpiralType = aheadSimpleTransition.m_spiralType;
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="method">CurveMethod.</param>
        /// <param name="entry">Entry value.</param>
        /// <param name="radiusEntry">Radius.</param>
        public TransitionDefinition(TransitionDefinitionMethod method, Entry entry, RadiusEntry radiusEntry)
            {
            m_backEntry = entry;
            m_radiusentry = radiusEntry;
            m_backMethod = method;
            }

        /// <summary>
        /// Set Spiral Type property
        /// </summary>
        /// <param name="spiralType">Type of spiral</param>
        public void SetSpiralType(SpiralType spiralType)
            {
            m_spiralType = spiralType;
            }

        /// <summary>
        /// Spiral Type property
        /// </summary>
        public SpiralType SpiralType
            {
            get { return m_spiralType; }
            private set { m_spiralType = value; }
            }

        /// <summary>
        /// Spiral Method.
        /// </summary>
        public TransitionDefinitionMethod DefinitionMethod
            {
            get
                {
                // A definition built as an ahead transition reports the ahead method.
                // DefinitionMethod, IsSpiral, the link type and the link values all follow this
                // flag. The Get* calculation methods always use the back method and entry.
                if (m_aheadTransition)
                    {
                    return m_aheadMethod;
                    }
                else
                    {
                    return m_backMethod;
                    }
                }
            }

        /// <summary>
        /// Ahead SpiralmMethod.
        /// </summary>
        public TransitionDefinitionMethod AheadSpiralDefinitionMethod
            {
            get { return m_aheadMethod; }
            }

        /// <summary>
        /// Back SpiralmMethod.
        /// </summary>
        public TransitionDefinitionMethod BackSpiralDefinitionMethod
            {
            get { return m_backMethod; }
            }

        /// <summary>
        /// Back Transition
        /// </summary>
        public TransitionDefinition BackTransition
            {
            get
                {
                // IsSpiral is decided from DefinitionMethod, which may be the ahead method, while
                // the copy is always built from the back method and entry.
                if (IsSpiral)
                    {
                    return new TransitionDefinition(m_backMethod, m_backEntry, SpiralType);
                    }
                else
                    {
                    return new TransitionDefinition(m_backMethod, m_backEntry, m_radiusentry);
                    }

                }
            }

        /// <summary>
        /// Ahead Transition
        /// </summary>
        public TransitionDefinition AheadTransition
            {
            get
                {
                // Only a double spiral has an ahead part. For any other definition, a new empty
                // definition with both methods set to None is returned, so IsDefined on it is
                // false.
                if (IsDoubleSpiral)
                    {
                    return new TransitionDefinition(AheadSpiralDefinitionMethod, m_aheadEntry, m_aheadSpiralType);
                    }
                else return new TransitionDefinition();
                }
            }

        /// <summary>
        /// Entry
        /// </summary>
        public Entry BackEntry
            {
            get { return m_backEntry; }
            }

        /// <summary>
        /// Entry
        /// </summary>
        public Entry Entry
            {
            get
                {
                // This follows the same ahead/back choice as DefinitionMethod. CheckIntegrity
                // tests this Entry, not BackEntry.
                if (m_aheadTransition)
                    {
                    return m_aheadEntry;
                    }
                else
                    {
                    return m_backEntry;
                    }
                }
            }

        /// <summary>
        /// Ahead Entry
        /// </summary>
        public Entry AheadEntry
            {
            get { return m_aheadEntry; }
            }

        /// <summary>
        /// IntraElement Length Entry
        /// </summary>
        public Entry IntermediateElmentLengthEntry
            {
            get { return m_interElementEntry; }
            }

        /// <summary>
        /// Radius of transition curve
        /// </summary>
        public RadiusEntry RadiusEntry
            {
            get { return m_radiusentry; }
            }

        /// <summary>
        /// True if Double Spiral
        /// </summary>
        public bool IsDoubleSpiral
            {
            get { return m_type == TransitionDefinitionType.DoubleSpiral; }
            }

        /// <summary>
        /// True if is defined
        /// </summary>
        public bool IsDefined
            {
            get
                {
                // With both methods at None, the definition is not defined whatever its entries
                // hold.
                if (m_backMethod == TransitionDefinitionMethod.None && m_aheadMethod == TransitionDefinitionMethod.None)
                    return false;
                // A double spiral counts as defined without checking any value. A simple one needs
                // a nonzero back entry value; a zero or missing entry means undefined.
                if (m_type == TransitionDefinitionType.DoubleSpiral)
                    return true;
                else
                    return Math.Abs(GetEntryValue()) > 0;
                }
            }

        /// <summary>
        /// Transition link for this transition definition, resulting either in a TransitionLink, CantTransitionLink, or ComplexTransitionLink, whichever is properly suited.
        /// </summary>
        public BaseTransitionLink TransitionLink
            {
            get
                {
                // A double spiral returns the complex link. The ComplexTransitionLink getter in
                // turn falls back to this property for other types, and the two never recurse into
                // each other.
                if (m_type == TransitionDefinitionType.DoubleSpiral)
                    {
                    return ComplexTransitionLink;
                    }
                else
                    {
                    // The link type comes from DefinitionMethod. A None type leaves the link with
                    // no value, radius or spiral type set.
                    TransitionLink transitionLink = new TransitionLink(GetTransitionLinkType(), true);
                    if (transitionLink.Type != TransitionLinkType.None)
                        {
                        // Only the magnitude is stored. The sign of the entry is dropped here.
                        double transitionLinkValue = Math.Abs(GetEntryValue());
                        if (DefinitionMethod == TransitionDefinitionMethod.SpiralRL)
                            {
                            // A SpiralRL entry holds the product of radius and length, and the
                            // link stores it as a spiral parameter (the link type maps SpiralRL to
                            // SpiralParameter), so the square root is taken. For example, an RL of
                            // 40000 becomes a parameter of 200.
                            transitionLinkValue = Math.Sqrt(transitionLinkValue);
                            }
                        transitionLink.Value = transitionLinkValue;
                        // A curve link takes the radius when one is given. Every other link takes
                        // the spiral type, including a curve link without a RadiusEntry.
                        if (transitionLink.IsCurve && RadiusEntry != null)
                            {
                            transitionLink.Radius = RadiusEntry.Value;
                            }
                        else
                            {
                            transitionLink.SetSpiralType(SpiralType);
                            }
                        }
                    return transitionLink;
                    }
                }
            }

        internal TransitionLink BackDoubleTransitionLink
            {
            get
                {
                TransitionLink transitionLink = new TransitionLink(GetTransitionLinkType(), false);
                if (transitionLink.Type != TransitionLinkType.None)
                    {
                    double transitionLinkValue = Math.Abs(GetEntryValue());
                    if (DefinitionMethod == TransitionDefinitionMethod.SpiralRL)
                        {
                        transitionLinkValue = Math.Sqrt(transitionLinkValue);
                        }
                    transitionLink.Value = transitionLinkValue;
                    if (transitionLink.IsCurve && RadiusEntry != null)
                        {
                        transitionLink.Radius = RadiusEntry.Value;
                        }
                    // Unlike TransitionLink, this sets the spiral type on curve links as well.
                    transitionLink.SetSpiralType(SpiralType);
                    }
                return transitionLink;
                }
            }

        internal TransitionLink SimpleTransitionLink
            {
            get
                {
                return BackDoubleTransitionLink;
                }
            }

        internal TransitionLink AheadDoubleTransitionLink
            {
            get
                {
                TransitionLink transitionLink = new TransitionLink(AheadTransition.GetTransitionLinkType(), false);
                if (transitionLink.Type != TransitionLinkType.None)
                    {
                    // The value, the link type and the SpiralRL square root all follow the ahead
                    // entry and ahead method.
                    double transitionLinkValue = Math.Abs(GetAheadEntryValue());
                    if (AheadSpiralDefinitionMethod == TransitionDefinitionMethod.SpiralRL)
                        {
                        transitionLinkValue = Math.Sqrt(transitionLinkValue);
                        }
                    transitionLink.Value = transitionLinkValue;
                    if (transitionLink.IsCurve && RadiusEntry != null)
                        {
                        transitionLink.Radius = RadiusEntry.Value;
                        }
                    // The ahead part keeps its own spiral type, separate from the back part.
                    transitionLink.SetSpiralType(m_aheadSpiralType);
                    }
                return transitionLink;
                }
            }

        /// <summary>
        /// Transition link for this transition definition.
        /// </summary>
        public BaseTransitionLink ComplexTransitionLink
            {
            get
                {
                if (m_type == TransitionDefinitionType.DoubleSpiral)
                    {
                    ComplexTransitionLink complexTransitionLink;
                    // For an ahead transition, the ahead part is passed first and the back part
                    // second. Otherwise the back part comes first.
                    if (m_aheadTransition)
                        {
                        complexTransitionLink = new ComplexTransitionLink(AheadDoubleTransitionLink, BackDoubleTransitionLink);
                        }
                    else
                        {
                        complexTransitionLink = new ComplexTransitionLink(BackDoubleTransitionLink, AheadDoubleTransitionLink);
                        }
                    if (m_interElementEntry != null)
                        {
                        // The intermediate entry must be a DistanceEntry here. The 'as' cast gives
                        // null for any other Entry type, and reading Value then throws.
                        complexTransitionLink.IntermediateElementLength = (m_interElementEntry as DistanceEntry).Value;
                        }
                    return complexTransitionLink;
                    }
                else return TransitionLink;
                }
            }

        private TransitionLinkType GetTransitionLinkType()
            {
            TransitionLinkType transitionLinkType = TransitionLinkType.None;
            // SpiralRL maps to the SpiralParameter link type, so callers that build a link from an
            // RL value must take its square root first.
            switch (DefinitionMethod)
                {
                case TransitionDefinitionMethod.None:
                    transitionLinkType = TransitionLinkType.None;
                    break;
                case TransitionDefinitionMethod.SpiralParameter:
                case TransitionDefinitionMethod.SpiralRL:
                    transitionLinkType = TransitionLinkType.SpiralParameter;
                    break;
                case TransitionDefinitionMethod.SpiralLength:
                    transitionLinkType = TransitionLinkType.SpiralLength;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    transitionLinkType = TransitionLinkType.SpiralDeflection;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    transitionLinkType = TransitionLinkType.SpiralDeltaR;
                    break;
                case TransitionDefinitionMethod.CurveDeflection:
                    transitionLinkType = TransitionLinkType.CurveDeflection;
                    break;
                case TransitionDefinitionMethod.CurveLength:
                    transitionLinkType = TransitionLinkType.CurveLength;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    transitionLinkType = TransitionLinkType.CurveDeltaR;
                    break;
                }
            return transitionLinkType;
            }

        /// <summary>
        /// Calculates the spiral parameter between 0 and the target radius.
        /// Is valid for simple and double spiral, but in double spiral it will always be calculated with first spiral from 0 radius to targetRadius
        /// </summary>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral parameter.</returns>
        public double GetSpiralParameter(double targetRadius)
            {
            double spiralParameter;
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.SpiralParameter:
                    spiralParameter = (m_backEntry as DoubleEntry).Value;
                    break;
                case TransitionDefinitionMethod.SpiralLength:
                    double spiralLength = (m_backEntry as DistanceEntry).Value;
                    // This is the spiral parameter from a zero radius: A = sqrt(R * L). For
                    // example, R = 400 and L = 100 give A = 200. A product that is zero or
                    // negative returns 0 instead of passing a negative value to Math.Sqrt, which
                    // would give NaN.
                    spiralParameter = targetRadius * spiralLength > 0 ? Math.Sqrt(targetRadius * spiralLength) : 0;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    // The length is derived from the deflection first, then A = sqrt(R * L).
                    spiralParameter = Math.Sqrt(targetRadius * GetSpiralLength(targetRadius));
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    spiralParameter = Math.Sqrt(targetRadius * GetSpiralLength(targetRadius));
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    spiralParameter = Math.Sqrt((m_backEntry as DoubleEntry).Value);
                    break;
                default:
                    spiralParameter = 0;
                    break;
                }
            return spiralParameter;
            }

        /// <summary>
        /// Calculates the spiral parameter between the start and target radius.
        /// </summary>
        /// <param name="startRadius">Start radius.</param>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral parameter.</returns>
        public double GetSpiralParameter(double startRadius, double targetRadius)
            {
            // With no back method, the parameter is 0, and SimpleTransitionLink below is never
            // built.
            if (m_backMethod == TransitionDefinitionMethod.None)
                return 0;

            TransitionLink transitionLink = SimpleTransitionLink;
            double spiralParameter;
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.SpiralParameter:
                    spiralParameter = (m_backEntry as DoubleEntry).Value;
                    break;
                case TransitionDefinitionMethod.SpiralLength:
                    double spiralLength = (m_backEntry as DistanceEntry).Value;
                    if (targetRadius * spiralLength > 0)
                        {
                        // A start radius within 0.001 of zero counts as starting from a straight.
                        // The zero-start formula is then used, and the division by (startRadius -
                        // targetRadius) is skipped.
                        if (BCMath.DoublesNearEqual(startRadius, 0.0, 0.001))
                            {
                            spiralParameter = Math.Sqrt(targetRadius * spiralLength);
                            }
                        else
                            {
                            // For a spiral between two nonzero radii, A² = L * R1 * R2 / |R1 -
                            // R2|. For example, R1 = 1000, R2 = 500 and L = 100 give A² = 100000,
                            // so A ≈ 316.2. Math.Abs lets the spiral run toward either the larger
                            // or the smaller radius.
                            spiralParameter = Math.Sqrt(Math.Abs(startRadius * targetRadius * spiralLength / (startRadius - targetRadius)));
                            }
                        }
                    else
                        {
                        spiralParameter = 0;
                        }
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    // The deflection method derives the length first and then uses the same
                    // two-radius formula as the length method. Unlike the length case, this has no
                    // guard for a nonpositive product.
                    spiralLength = GetSpiralLength(startRadius, targetRadius);
                    if (BCMath.DoublesNearEqual(startRadius, 0.0, 0.001))
                        {
                        spiralParameter = Math.Sqrt(targetRadius * spiralLength);
                        }
                    else
                        {
                        spiralParameter = Math.Sqrt(Math.Abs(startRadius * targetRadius * spiralLength / (startRadius - targetRadius)));
                        }
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    // DeltaR is delegated to the link, which carries the absolute back entry
                    // value.
                    spiralParameter = transitionLink.GetSpiralParameter(startRadius, targetRadius);
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    spiralParameter = Math.Sqrt((m_backEntry as DoubleEntry).Value);
                    break;
                default:
                    spiralParameter = 0;
                    break;
                }
            return spiralParameter;
            }


        /// <summary>
        /// Calculates the length of the spiral ending with the target radius.
        /// Is valid for simple and double spirals, but in double spirals is only calculated with the second spiral.
        /// </summary>
        /// <param name="targetRadius">Target Radius.</param>
        /// <returns>The spiral length.</returns>
        public double GetSpiralLength(double targetRadius)
            {
            // When the entry is already a length, it is returned as entered, whatever the target
            // radius. Other methods derive the length from the link, starting from radius 0.
            if (m_backMethod == TransitionDefinitionMethod.SpiralLength)
                return (m_backEntry as DistanceEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralLength(0, targetRadius);
            }

        /// <summary>
        /// Calculates the length of the spiral between the start and target radius.
        /// </summary>
        /// <param name="startRadius">start radius for calculation.</param>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral length.</returns>
        public double GetSpiralLength(double startRadius, double targetRadius)
            {
            // For the length method, the entered length is returned unchanged, whatever the two
            // radii are.
            if (m_backMethod == TransitionDefinitionMethod.SpiralLength)
                return (m_backEntry as DistanceEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralLength(startRadius, targetRadius);
            }

        /// <summary>
        /// Calculates the spiral deflection ending with the target radius.
        /// Is valid for simple and double spirals, but in double spirals is only calculated with the second spiral.
        /// </summary>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral  deflection.</returns>
        public double GetSpiralDeflection(double targetRadius)
            {
            // The entered deflection is returned as stored. Unlike the link path, it is not made
            // absolute.
            if (m_backMethod == TransitionDefinitionMethod.SpiralDeflection)
                return (m_backEntry as AngleEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralDeflection(targetRadius);
            }

        /// <summary>
        /// Calculates the spiral deflection between the start and target radius.
        /// </summary>
        /// <param name="startRadius">Start radius.</param>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral deflection.</returns>
        public double GetSpiralDeflection(double startRadius, double targetRadius)
            {
            if (m_backMethod == TransitionDefinitionMethod.SpiralDeflection)
                return (m_backEntry as AngleEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralDeflection(startRadius, targetRadius);
            }

        /// <summary>
        /// Calculates the spiral RL ending with the target radius.
        /// Is valid for simple and double spirals, but in double spirals is only calculated with the second spiral.
        /// </summary>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral RL.</returns>
        public double GetSpiralRL(double targetRadius)
            {
            // The entered RL is returned directly. The link path works from the square-rooted
            // parameter.
            if (m_backMethod == TransitionDefinitionMethod.SpiralRL)
                return (m_backEntry as DoubleEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralRL(0, targetRadius);
            }

        /// <summary>
        /// Calculates the spiral RL between the start and target radius.
        /// </summary>
        /// <param name="startRadius">Start radius.</param>
        /// <param name="targetRadius">Target Radius.</param>
        /// <returns>The spiral RL.</returns>
        public double GetSpiralRL(double startRadius, double targetRadius)
            {
            if (m_backMethod == TransitionDefinitionMethod.SpiralRL)
                return (m_backEntry as DoubleEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralRL(startRadius, targetRadius);
            }

        /// <summary>
        /// Calculates the spiral delta R ending with the target radius.
        /// Is valid for simple and double spirals, but in double spirals is only calculated with the second spiral.
        /// </summary>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral delta R.</returns>
        public double GetSpiralDeltaR(double targetRadius)
            {
            // The entered deltaR is returned as stored, whatever the target radius.
            if (m_backMethod == TransitionDefinitionMethod.SpiralDeltaR)
                return (m_backEntry as DistanceEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralDeltaR(0, targetRadius);
            }

        /// <summary>
        /// Calculates the spiral delta R between the start and target radius.
        /// </summary>
        /// <param name="startRadius">Start radius.</param>
        /// <param name="targetRadius">Target radius.</param>
        /// <returns>The spiral delta R.</returns>
        public double GetSpiralDeltaR(double startRadius, double targetRadius)
            {
            if (m_backMethod == TransitionDefinitionMethod.SpiralDeltaR)
                return (m_backEntry as DistanceEntry).Value;
            else
                return SimpleTransitionLink.GetSpiralDeltaR(startRadius, targetRadius);
            }

        /// <summary>
        /// Gets the curve length
        /// </summary>
        public double GetCurveLength()
            {
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.CurveDeflection:
                    double curveDeflection = (m_backEntry as AngleEntry).Value;
                    // Arc length is deflection times radius. For example, 0.2 * 500 = 100.
                    // RadiusEntry must be set for the curve methods, or this throws.
                    return curveDeflection * RadiusEntry.Value;
                case TransitionDefinitionMethod.CurveLength:
                    double curveLength = (m_backEntry as DistanceEntry).Value;
                    return curveLength;
                case TransitionDefinitionMethod.CurveDeltaR:
                    return GetCurveLength(0.0);
                default:
                    return 0;
                }
            }

        /// <summary>
        /// Gets the curve length.
        /// </summary>
        /// <param name="radiusForDeltaR">Radius to use for calculation with Delta R</param>
        /// <returns>The curve length.</returns>
        public double GetCurveLength(double radiusForDeltaR)
            {
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.CurveDeflection:
                    double curveDeflection = (m_backEntry as AngleEntry).Value;
                    return curveDeflection * RadiusEntry.Value;
                case TransitionDefinitionMethod.CurveLength:
                    double curveLength = (m_backEntry as DistanceEntry).Value;
                    return curveLength;
                case TransitionDefinitionMethod.CurveDeltaR:
                    double curveDeltaR = (m_backEntry as DistanceEntry).Value;
                    // A zero deltaR means zero length. Returning early also avoids 0/0 when the
                    // radius equals radiusForDeltaR.
                    if (curveDeltaR == 0.0)
                        return 0;
                    double radius = RadiusEntry.Value;
                    // This solves deltaR = (R - r) * (1 - cos θ) for θ. For example, R = 500, r =
                    // 0 and deltaR = 10 give θ = acos(490 / 500) ≈ 0.2003, so the length is about
                    // 100.1. The acos argument must stay within [-1, 1], which means deltaR must
                    // not be more than twice (R - r).
                    double angle = Math.Acos(((radius - radiusForDeltaR) - curveDeltaR) / (radius - radiusForDeltaR));
                    double deflection = angle;
                    return radius * deflection;
                default:
                    return 0;
                }
            }

        /// <summary>
        /// Gets the curve deflection.
        /// </summary>
        public double GetCurveDeflection()
            {
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.CurveDeflection:
                    double curveDeflection = (m_backEntry as AngleEntry).Value;
                    return curveDeflection;
                case TransitionDefinitionMethod.CurveLength:
                    double curveLength = (m_backEntry as DistanceEntry).Value;
                    // Deflection is length over radius. For example, 100 / 500 = 0.2. A zero
                    // radius here divides by zero.
                    return curveLength / RadiusEntry.Value;
                case TransitionDefinitionMethod.CurveDeltaR:
                    return GetCurveDeflection(0.0);
                default:
                    return 0;
                }
            }

        /// <summary>
        /// Gets the curve deflection.
        /// </summary>
        /// <param name="radiusForDeltaR">Radius to use for calculation with Delta R</param>
        /// <returns>The curve deflection.</returns>
        public double GetCurveDeflection(double radiusForDeltaR)
            {
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.CurveDeflection:
                    double curveDeflection = (m_backEntry as AngleEntry).Value;
                    return curveDeflection;
                case TransitionDefinitionMethod.CurveLength:
                    double curveLength = (m_backEntry as DistanceEntry).Value;
                    return curveLength / RadiusEntry.Value;
                case TransitionDefinitionMethod.CurveDeltaR:
                    double curveDeltaR = (m_backEntry as DistanceEntry).Value;
                    // A zero deltaR means zero deflection. Returning early also avoids 0/0 when
                    // the radius equals radiusForDeltaR.
                    if (curveDeltaR == 0.0)
                        return 0;
                    double radius = RadiusEntry.Value;
                    // This is the inverse of deltaR = (R - r) * (1 - cos θ). For example, R = 500,
                    // r = 0 and deltaR = 10 give about 0.2003.
                    return Math.Acos(((radius - radiusForDeltaR) - curveDeltaR) / (radius - radiusForDeltaR));
                default:
                    return 0;
                }
            }

        /// <summary>
        /// Gets the curve delta R.
        /// </summary>
        public double GetCurveDeltaR()
            {
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.CurveDeflection:
                case TransitionDefinitionMethod.CurveLength:
                    return GetCurveDeltaR(0.0);
                case TransitionDefinitionMethod.CurveDeltaR:
                    double curveDeltaR = (m_backEntry as DistanceEntry).Value;
                    return curveDeltaR;
                default:
                    return 0;
                }
            }

        /// <summary>
        /// Gets the curve delta R.
        /// </summary>
        /// <param name="radiusForDeltaR">Radius to use for calculation with Delta R</param>
        /// <returns>The curve delta R.</returns>
        public double GetCurveDeltaR(double radiusForDeltaR)
            {
            switch (m_backMethod)
                {
                case TransitionDefinitionMethod.CurveDeflection:
                    double curveDeflection = (m_backEntry as AngleEntry).Value;
                    if (curveDeflection == 0)
                        return 0;
                    double radius = RadiusEntry.Value;
                    double deflection = curveDeflection;
                    // For example, R = 500, r = 0 and a deflection of 0.2 give 500 * (1 - cos 0.2)
                    // ≈ 9.97.
                    return (radius - radiusForDeltaR) * (1 - Math.Cos(deflection));
                case TransitionDefinitionMethod.CurveLength:
                    double curveLength = (m_backEntry as DistanceEntry).Value;
                    if (curveLength == 0)
                        return 0;
                    radius = RadiusEntry.Value;
                    // The length is turned into a deflection (θ = L / R) before the deltaR formula
                    // is applied. For example, L = 100 and R = 500 give θ = 0.2.
                    deflection = curveLength / radius;
                    return (radius - radiusForDeltaR) * (1 - Math.Cos(deflection));
                case TransitionDefinitionMethod.CurveDeltaR:
                    double curveDeltaR = (m_backEntry as DistanceEntry).Value;
                    return curveDeltaR;
                default:
                    return 0;
                }
            }

        /// <summary>
        /// True is Transition is a spiral
        /// </summary>
        public bool IsSpiral
            {
            // This tests DefinitionMethod, so an ahead transition is judged by its ahead method.
            get { return (DefinitionMethod == TransitionDefinitionMethod.SpiralDeflection ||
                         DefinitionMethod == TransitionDefinitionMethod.SpiralDeltaR ||
                         DefinitionMethod == TransitionDefinitionMethod.SpiralLength ||
                         DefinitionMethod == TransitionDefinitionMethod.SpiralParameter ||
                         DefinitionMethod == TransitionDefinitionMethod.SpiralRL); }
            }

        /// <summary>
        /// The type tests run in this order, and the first match wins. A null or unrecognised entry
        /// gives 0, which IsDefined treats as undefined.
        /// </summary>
        internal double GetEntryValue()
            {
            if (m_backEntry is AngleEntry)
                {
                return (m_backEntry as AngleEntry).Value;
                }
            else if (m_backEntry is DistanceEntry)
                {
                return (m_backEntry as DistanceEntry).Value;
                }
            else if (m_backEntry is DoubleEntry)
                {
                return (m_backEntry as DoubleEntry).Value;
                }
            else if (m_backEntry is RadiusEntry)
                {
                return (m_backEntry as RadiusEntry).Value;
                }
            return 0;
            }

        /// <summary>
        /// Same dispatch as GetEntryValue, but for the ahead entry. A null entry gives 0.
        /// </summary>
        internal double GetAheadEntryValue()
            {
            if (m_aheadEntry is AngleEntry)
                {
                return (m_aheadEntry as AngleEntry).Value;
                }
            else if (m_aheadEntry is DistanceEntry)
                {
                return (m_aheadEntry as DistanceEntry).Value;
                }
            else if (m_aheadEntry is DoubleEntry)
                {
                return (m_aheadEntry as DoubleEntry).Value;
                }
            else if (m_aheadEntry is RadiusEntry)
                {
                return (m_aheadEntry as RadiusEntry).Value;
                }
            return 0;
            }

        internal void CheckIntegrity(Objects.ModelIntegrityReport report, BaseGeometricRule rule)
            {
            if (DefinitionMethod == TransitionDefinitionMethod.None)
                {
                // The "Entry not required" and "Missing Entry" messages check the entry chosen by
                // DefinitionMethod, not BackEntry.
                if (Entry != null)
                    report.AddLog(true, this, " : Entry not required.");
                }
            else
                {
                if (Entry == null)
                    report.AddLog(true, this, " : Missing Entry.");
                }

            // All three curve methods need a radius to convert between length, deflection and
            // deltaR.
            if (DefinitionMethod == TransitionDefinitionMethod.CurveDeflection ||
                DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR ||
                DefinitionMethod == TransitionDefinitionMethod.CurveLength)
                {
                if (RadiusEntry == null)
                    report.AddLog(true, this, " : Missing RadiusEntry.");
                }

            // A double spiral needs the intermediate length to place its two spirals.
            if (IsDoubleSpiral)
                {
                if (IntermediateElmentLengthEntry == null)
                    report.AddLog(true, this, " : Missing IntermediateElmentLengthEntry.");
                }

            if (report == null)
                throw new Exception("The method or operation is not implemented.");
            }
        }

    /// <summary>
    /// Object containing definition of segments.
    /// </summary>
    public class SegmentDefinition
        {
        private Bentley.Logging.ILogger m_logger;
        /// <summary>
        /// Both ends default to Point. The serialization constructor therefore yields a
        /// point-to-point segment with no entries.
        /// </summary>
        private SegmentDefinitionMethod m_startMethod = SegmentDefinitionMethod.Point;
        private Entry m_startPositionEntry;
        private SegmentDefinitionMethod m_endMethod = SegmentDefinitionMethod.Point;
        private Entry m_endPositionEntry;
        private LinearEntity2d m_startElement;
        private LinearEntity2d m_endElement;

        /// <summary>
        /// Constructor called by serialization
        /// </summary>
        public SegmentDefinition()
            {
            }

        /// <summary>
        /// This method defines a straight segment by two points.
        /// </summary>
        /// <param name="startPosition">PointEntry defining the beginning of the segment.</param>
        /// <param name="endPosition">PointEntry defining the end of the segments.</param>
        public SegmentDefinition(PointEntry startPosition, PointEntry endPosition)
            {
            // Both ends are defined by points.
            m_endMethod = m_startMethod = SegmentDefinitionMethod.Point;
            m_startPositionEntry = startPosition;
            m_endPositionEntry = endPosition;
            }

        /// <summary>
        /// This method defines a straight segment by a point and a length.
        /// </summary>
        public SegmentDefinition(PointEntry startPosition, DistanceEntry length)
            {
            m_startMethod = SegmentDefinitionMethod.Point;
            m_startPositionEntry = startPosition;
            m_endMethod = SegmentDefinitionMethod.Distance;
            // The length is stored in the end position slot, with the end method Distance.
            // EndPoint then returns null.
            m_endPositionEntry = length;
            }

        /// <summary>
        /// This method defines a straight segment by a start and an end element.
        /// </summary>
        public SegmentDefinition(SegmentDefinitionMethod startMethod, LinearEntity2d startElement, SegmentDefinitionMethod endMethod, LinearEntity2d endElement)
            {
            // An element-defined segment keeps no position entries. StartPoint and EndPoint return
            // null for it.
            m_startMethod = startMethod;
            m_startElement = startElement;
            m_endMethod = endMethod;
            m_endElement = endElement;
            }

        /// <summary>
        /// StartPositionMethod.
        /// </summary>
        internal SegmentDefinitionMethod StartPositionMethod
            {
            get { return m_startMethod; }
            }

        /// <summary>
        /// StartPoint PointEntry.
        /// </summary>
        internal Entry StartPositionEntry
            {
            get { return m_startPositionEntry; }
            }

        internal PointEntry StartPoint
            {
            // This returns null when the start is defined by a distance or by an element.
            get { return m_startPositionEntry as PointEntry; }
            }

        /// <summary>
        /// EndPoint Method.
        /// </summary>
        internal SegmentDefinitionMethod EndPositionMethod
            {
            get { return m_endMethod; }
            }

        /// <summary>
        /// EndPoint PointEntry.
        /// </summary>
        internal Entry EndPositionEntry
            {
            get { return m_endPositionEntry; }
            }

        internal PointEntry EndPoint
            {
            get { return m_endPositionEntry as PointEntry; }
            }

        internal SignedDistanceEntry Distance
            {
            // This returns null unless the end entry is a SignedDistanceEntry.
            get { return m_endPositionEntry as SignedDistanceEntry; }
            }

        /// <summary>
        /// Start Geometric Element.
        /// </summary>
        internal LinearEntity2d StartElement
            {
            get { return m_startElement; }
            }

        /// <summary>
        /// End Geometric Element.
        /// </summary>
        internal LinearEntity2d EndElement
            {
            get { return m_endElement; }
            }

        private Bentley.Logging.ILogger Log
            {
            get
                {
                // The logger is created on first use and reused afterwards. It is named after the
                // runtime type, so subclasses log under their own name.
                if (m_logger == null)
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                return m_logger;
                }
            }

        /// <summary>
        /// Set start position definition by point
        /// </summary>
        /// <param name="point">Point Entry.</param>
        public void SetStartPositionByPoint(PointEntry point)
            {
            m_startPositionEntry = point;
            m_startMethod = SegmentDefinitionMethod.Point;
            }

        /// <summary>
        /// Set end position definition by point
        /// </summary>
        /// <param name="point">Point Entry.</param>
        public void SetEndPositionByPoint(PointEntry point)
            {
            m_endPositionEntry = point;
            m_endMethod = SegmentDefinitionMethod.Point;
            }

        /// <summary>
        /// Set start position definition by distance
        /// </summary>
        /// <param name="distance">Distance entry.</param>
        public void SetStartPositionByDistance(SignedDistanceEntry distance)
            {
            // The start position slot holds either a point or a distance, and the start method
            // records which one is in use.
            m_startPositionEntry = distance;
            m_startMethod = SegmentDefinitionMethod.Distance;
            }

        /// <summary>
        /// Set end position definition by distance
        /// </summary>
        /// <param name="distance">Distance entry.</param>
        public void SetEndPositionByDistance(SignedDistanceEntry distance)
            {
            m_endPositionEntry = distance;
            m_endMethod = SegmentDefinitionMethod.Distance;
            }
        }
    }
