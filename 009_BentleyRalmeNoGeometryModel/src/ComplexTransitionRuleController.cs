/*
 * Keeps a set of editable entry holders in step with a complex transition rule and writes user
 * edits back to that rule. The rule carries a fillet radius or a through point, two tapers, and
 * back and ahead transitions that can be spirals, circular arcs or double spirals. SetEntries
 * reads the rule into holders, and InitializeNullEntries gives every holder still null a neutral
 * default. SetPassiveEntries then marks which holders are inputs for the selected methods, and
 * UpdatePassiveEntries recomputes the rest from the rule's definitions and geometry. The
 * constructor and UpdateEntries run these steps in that order, with the default-filling step in a
 * finally block. Public setters rebuild a taper or transition definition from the holders, hand it
 * to CurrentRule, and most of them then refresh the passive holders.
 */
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.Serialization;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.Logging;
using Bentley.RalmeNo.TMGraphicalFiltersModel;
using Bentley.RalmeNo.Formatting.Options;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Formatting.FormatSets;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Generic over the rule type so derived controllers can work with a narrower
    /// ComplexTransitionRule. CurrentRule, BackElement, AheadElement, the snaps and
    /// DefaultSpiralType are used throughout but are not declared in this class.
    /// </summary>
    public abstract class ComplexTransitionRuleController<TRule> : BackAndAheadElementsRuleController<TRule>
        where TRule : ComplexTransitionRule
    {
        #region private fields
        // Common
        private EntryHolder<RadiusEntry> m_radius;
        /// <summary>
        /// Alternative to the radius: the rule is driven either by m_radius or by this through
        /// point. It stays null after SetEntries when the rule has none, which is why both the
        /// ThruPoint getter and InitializeNullEntries call PointEntryHolder.CreateIfUndefined.
        /// </summary>
        private PointEntryHolder m_thruPoint;
        // Taper
        private OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> m_backTaperDefinitionMethod;
        /// <summary>
        /// Back taper values. Each taper method uses exactly two of length, offset and ratio
        /// (LengthOffset, LengthRatio, OffsetRatio), so SetEntries fills only the pair named by the
        /// method and InitializeNullEntries gives the third a zero value.
        /// </summary>
        private EntryHolder<DistanceEntry> m_backTaperLength;
        private EntryHolder<SignedDistanceEntry> m_backTaperOffset;
        private EntryHolder<RatioEntry> m_backTaperRatio;
        /// <summary>
        /// Mirrors the end-offset-relative-to-base-element option of the back taper definition;
        /// UpdatePassiveEntries rebuilds it from the rule's taper definition every time, whatever
        /// its passive flag.
        /// </summary>
        private BoolEntryHolder m_backTaperOffsetToBaseElement;

        /// <summary>
        /// The ahead taper fields follow the same pairing and the same defaults as the back taper
        /// fields above.
        /// </summary>
        private OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> m_aheadTaperDefinitionMethod;
        private EntryHolder<DistanceEntry> m_aheadTaperLength;
        private EntryHolder<SignedDistanceEntry> m_aheadTaperOffset;
        private EntryHolder<RatioEntry> m_aheadTaperRatio;
        private BoolEntryHolder m_aheadTaperOffsetToBaseElement;
        // Back Transition

        private OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> m_backTransitionDoubleSpiralGeometryType;
        /// <summary>
        /// Selected definition method for the back transition; SetPassiveEntries makes only the
        /// value holders matching it active. For a back double spiral it governs the first, back
        /// spiral.
        /// </summary>
        private OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> m_backTransitionDefinitionMethod;
        /// <summary>
        /// Taken from the rule in SetEntries only when the rule has a back definition method,
        /// otherwise defaulted. Definitions built in this class take their spiral type from
        /// GetBackSpiralType, not from this holder.
        /// </summary>
        private OptionEntryHolder<OptionEntry<SpiralType>> m_backTransitionSpiralType;

        /// <summary>
        /// Method for the second, ahead spiral of a back-side double spiral. When it is not
        /// spiral-based, GetBackTransitionDefinition falls back to the main back method for that
        /// spiral.
        /// </summary>
        private OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> m_backTransitionAheadSpiralDefinitionMethod;

        /// <summary>
        /// Taken from the rule alongside the ahead definition method, or defaulted when the rule
        /// has none.
        /// </summary>
        private OptionEntryHolder<OptionEntry<SpiralType>> m_aheadTransitionSpiralType;

        /// <summary>
        /// One holder per spiral method: the holder of the selected method carries the user's
        /// value, and the other four are recomputed from the rule's back definition by
        /// UpdatePassiveEntries using the fillet radius.
        /// </summary>
        private EntryHolder<DistanceEntry> m_backTransitionSpiralLength;
        private EntryHolder<DoubleEntry> m_backTransitionSpiralParameter;
        private EntryHolder<DoubleEntry> m_backTransitionSpiralRL;
        private EntryHolder<AngleEntry> m_backTransitionSpiralDeflection;
        private EntryHolder<DistanceEntry> m_backTransitionSpiralDeltaR;

        /// <summary>
        /// Radius of a back circular-arc transition; it is active for all three curve methods and
        /// is paired with the chosen curve value in each curve definition.
        /// </summary>
        private EntryHolder<RadiusEntry> m_backTransitionRadius;
        private EntryHolder<DistanceEntry> m_backTransitionCurveLength;
        private EntryHolder<AngleEntry> m_backTransitionCurveDeflection;
        private EntryHolder<DistanceEntry> m_backTransitionCurveDeltaR;

        /// <summary>
        /// Values of the ahead spiral inside a back double spiral, chosen by
        /// m_backTransitionAheadSpiralDefinitionMethod and read from the definition's AheadEntry in
        /// SetEntries and from its AheadTransition in UpdatePassiveEntries.
        /// </summary>
        private EntryHolder<DistanceEntry> m_backTransitionAheadSpiralLength;
        private EntryHolder<DoubleEntry> m_backTransitionAheadSpiralParameter;
        private EntryHolder<DoubleEntry> m_backTransitionAheadSpiralRL;
        private EntryHolder<AngleEntry> m_backTransitionAheadSpiralDeflection;
        private EntryHolder<DistanceEntry> m_backTransitionAheadSpiralDeltaR;

        /// <summary>
        /// Length of the element between the two spirals of a back double spiral, taken from
        /// IntermediateElmentLengthEntry and exposed as BackTransitionIntermediateElementLength.
        /// </summary>
        private EntryHolder<DistanceEntry> m_backTransitionTangentLength;

        // Ahead Transition

        private OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> m_aheadTransitionDoubleSpiralGeometryType;
        /// <summary>
        /// For an ahead double spiral this method governs the spiral in the AheadTransition
        /// position; the back spiral of that side has its own method holder.
        /// </summary>
        private OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> m_aheadTransitionDefinitionMethod;

        /// <summary>
        /// Method for the back spiral of an ahead-side double spiral, matched against BackEntry in
        /// SetEntries.
        /// </summary>
        private OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> m_aheadTransitionBackSpiralDefinitionMethod;

        /// <summary>
        /// Ahead transition value holders mirror the back ones: one holder per spiral method, with
        /// only the selected one active.
        /// </summary>
        private EntryHolder<DistanceEntry> m_aheadTransitionSpiralLength;
        private EntryHolder<DoubleEntry> m_aheadTransitionSpiralParameter;
        private EntryHolder<DoubleEntry> m_aheadTransitionSpiralRL;
        private EntryHolder<AngleEntry> m_aheadTransitionSpiralDeflection;
        private EntryHolder<DistanceEntry> m_aheadTransitionSpiralDeltaR;

        /// <summary>
        /// Radius paired with the ahead curve methods, active whenever the ahead method is a curve
        /// method.
        /// </summary>
        private EntryHolder<RadiusEntry> m_aheadTransitionRadius;
        private EntryHolder<DistanceEntry> m_aheadTransitionCurveLength;
        private EntryHolder<AngleEntry> m_aheadTransitionCurveDeflection;
        private EntryHolder<DistanceEntry> m_aheadTransitionCurveDeltaR;

        /// <summary>
        /// Values for the back spiral of an ahead double spiral, chosen by
        /// m_aheadTransitionBackSpiralDefinitionMethod and refreshed from the definition's
        /// BackTransition.
        /// </summary>
        private EntryHolder<DistanceEntry> m_aheadTransitionBackSpiralLength;
        private EntryHolder<DoubleEntry> m_aheadTransitionBackSpiralParameter;
        private EntryHolder<DoubleEntry> m_aheadTransitionBackSpiralRL;
        private EntryHolder<AngleEntry> m_aheadTransitionBackSpiralDeflection;
        private EntryHolder<DistanceEntry> m_aheadTransitionBackSpiralDeltaR;

        /// <summary>
        /// Intermediate element length of an ahead double spiral, exposed as
        /// AheadTransitionIntermediateElementLength.
        /// </summary>
        private EntryHolder<DistanceEntry> m_aheadTransitionTangentLength;

        // Common Geom Output
        private EntryHolder<DistanceEntry> m_totalLength;
        /// <summary>
        /// Guide outputs: never inputs, recomputed at the end of UpdatePassiveEntries from the
        /// rule's arc and the target fillet geometry, and reset to zero by each
        /// InitializeNullEntries call.
        /// </summary>
        private EntryHolder<AngleEntry> m_arcSweepAngle;
        private EntryHolder<DistanceEntry> m_arcTangent;
        private EntryHolder<DistanceEntry> m_totalTangent;
        private EntryHolder<AngleEntry> m_arcDeflection;
        private EntryHolder<AngleEntry> m_totalDeflection;
        private EntryHolder<DirectionEntry> m_startDirection;
        private EntryHolder<DirectionEntry> m_endDirection;

        // Common Options
        private OptionEntryHolder<OptionEntry<TransitionSector>> m_transitionSector;
        /// <summary>
        /// SetPassiveEntries always leaves the fillet method active, whereas the transition sector
        /// is always passive and changes only through SetSector.
        /// </summary>
        private OptionEntryHolder<OptionEntry<FilletMethod>> m_filletMethod;
        
        /// <summary>
        /// Ratios of each transition radius to the fillet radius, applied as fillet radius times
        /// DecimalRatio; they default to a NaturalRatioEntry of Ratio(1.0) when the rule carries
        /// none.
        /// </summary>
        private EntryHolder<NaturalRatioEntry> m_backRadiusRatio;
        private EntryHolder<NaturalRatioEntry> m_aheadRadiusRatio;
        #endregion

        #region constructors
        /// <summary>
        /// Only fills every holder with defaults, which copes with a null CurrentRule; passive
        /// flags are not set on this path.
        /// </summary>
        public ComplexTransitionRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// The base constructor receives the tracker, the rule and the default spiral type before
        /// any holder is read from the rule.
        /// </summary>
        public ComplexTransitionRuleController(
            IObjectTracker objectSpace,
            TRule filletRule,
            SpiralType defaultSpiralType
        )
            : base(objectSpace, filletRule, defaultSpiralType)
        {
            // The finally block guarantees every holder is non-null even if SetEntries throws
            // partway, for example on an entry cast that does not match the method; the exception
            // still propagates afterwards.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            // Runs only after the holders are complete, because SetPassiveEntries dereferences
            // every one of them and then reads the rule's definitions.
            SetPassiveEntries();
        }
        #endregion

        #region public methods
        /// <summary>
        /// Pushes the back ratio held in m_backRadiusRatio into the rule and recomputes the rule's
        /// back transition radius. The value is read from the holder, so the holder must already
        /// carry the edit before this call.
        /// </summary>
        public void SetBackRadiusRatioValue(NaturalRatioEntry val)
        {
            CurrentRule.SetBackRadiusRatio(m_backRadiusRatio.Entry);
            // Example: a fillet radius of 200 and a ratio whose DecimalRatio is 1.5 give a back
            // transition radius of 300.
            CurrentRule.BackTransitionRadius.Value = m_radius.Entry.Value * m_backRadiusRatio.Entry.Value.DecimalRatio;
            // Ends by handing the fillet radius entry to the rule, so the rule is radius-driven
            // afterwards; passive holders are not refreshed here.
            CurrentRule.SetRadius(m_radius.Entry);
        }

        /// <summary>
        /// Ahead counterpart of SetBackRadiusRatioValue, in the same order: ratio first, then the
        /// derived transition radius, then the fillet radius.
        /// </summary>
        public void SetAheadRadiusRatioValue(NaturalRatioEntry val)
        {
            CurrentRule.SetAheadRadiusRatio(m_aheadRadiusRatio.Entry);
            CurrentRule.AheadTransitionRadius.Value = m_radius.Entry.Value * m_aheadRadiusRatio.Entry.Value.DecimalRatio;
            CurrentRule.SetRadius(m_radius.Entry);
        }

        /// <summary>
        /// Back value setters share one pattern: wrap the value with its method and a spiral type,
        /// replace the rule's back definition, then refresh the passive holders so the other spiral
        /// values are recomputed.
        /// </summary>
        public void SetBackTransitionLengthValue( DistanceEntry val )
        {
            // GetBackSpiralType is read before the definition is replaced, so the new definition
            // keeps the spiral type of the geometry currently built for the back transition, or
            // DefaultSpiralType when that geometry is not a spiral.
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, val, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(definition);
            SetPassiveEntries();
        }

        /// <summary>
        /// The value is tagged SpiralParameter.
        /// </summary>
        public void SetBackTransitionLinkValue( DoubleEntry val )
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, val, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(definition);
            SetPassiveEntries();
        }

        /// <summary>
        /// The value is tagged SpiralRL and goes through the same replace-then-refresh path.
        /// </summary>
        public void SetBackTransitionRLValue( DoubleEntry val )
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, val, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(definition);
            SetPassiveEntries();
        }

        public void SetBackTransitionDeflectionValue( AngleEntry val )
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, val, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(definition);
            SetPassiveEntries();
        }

        public void SetBackTransitionDeltaRValue( DistanceEntry val )
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, val, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(definition);
            SetPassiveEntries();
        }

        /// <summary>
        /// Ahead value setters follow the same pattern, using GetAheadSpiralType and the rule's
        /// ahead definition.
        /// </summary>
        public void SetAheadTransitionLengthValue(DistanceEntry val)
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, val, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(definition);
            SetPassiveEntries();
        }

        /// <summary>
        /// Tagged SpiralParameter, like its back counterpart.
        /// </summary>
        public void SetAheadTransitionLinkValue(DoubleEntry val)
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, val, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(definition);
            SetPassiveEntries();
        }

        public void SetAheadTransitionRLValue(DoubleEntry val)
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, val, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(definition);
            SetPassiveEntries();
        }

        public void SetAheadTransitionDeflectionValue(AngleEntry val)
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, val, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(definition);
            SetPassiveEntries();
        }

        public void SetAheadTransitionDeltaRValue(DistanceEntry val)
        {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, val, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(definition);
            SetPassiveEntries();
        }
        #endregion

        #region public properties
        /// <summary>
        /// Properties return the current holder objects. UpdatePassiveEntries and UpdateEntries
        /// replace holders with new instances, so callers should read the property again after an
        /// update instead of keeping an earlier holder.
        /// </summary>
        public EntryHolder<NaturalRatioEntry> BackRadiusRatio => m_backRadiusRatio;
        public EntryHolder<NaturalRatioEntry> AheadRadiusRatio => m_aheadRadiusRatio;
        public EntryHolder<RadiusEntry> Radius => m_radius;
        public PointEntryHolder ThruPoint
        {
            get
            {
                // Asks PointEntryHolder.CreateIfUndefined to supply the holder when the field is
                // still null before returning it.
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
                return m_thruPoint;
            }
        }

        public OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> BackTaperDefinitionMethod => m_backTaperDefinitionMethod;
        /// <summary>
        /// Shortcut to the selected back taper method, read through the holder's entry.
        /// </summary>
        public TaperDefinitionMethod BackTaperDefinitionMethodValue => m_backTaperDefinitionMethod.Entry.Value;
        public EntryHolder<DistanceEntry> BackTaperLength => m_backTaperLength;
        public EntryHolder<SignedDistanceEntry> BackTaperOffset => m_backTaperOffset;
        public EntryHolder<RatioEntry> BackTaperRatio => m_backTaperRatio;
        public BoolEntryHolder BackTaperOffsetRelatedToBaseElement => m_backTaperOffsetToBaseElement;

        public OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> AheadTaperDefinitionMethod => m_aheadTaperDefinitionMethod;
        public TaperDefinitionMethod AheadTaperDefinitionMethodValue => m_aheadTaperDefinitionMethod.Entry.Value;
        public EntryHolder<DistanceEntry> AheadTaperLength => m_aheadTaperLength;
        public EntryHolder<SignedDistanceEntry> AheadTaperOffset => m_aheadTaperOffset;
        public EntryHolder<RatioEntry> AheadTaperRatio => m_aheadTaperRatio;
        public BoolEntryHolder AheadTaperOffsetRelatedToBaseElement => m_aheadTaperOffsetToBaseElement;

        /// <summary>
        /// The geometry type of each side is None, Spiral, CircularArc or DoubleSpiral after
        /// SetEntries, which never derives ArcRatio from the rule.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> BackComplexTransitionGeometryType => m_backTransitionDoubleSpiralGeometryType;
        public OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> AheadComplexTransitionGeometryType => m_aheadTransitionDoubleSpiralGeometryType;
        public OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> BackTransitionDefinitionMethod => m_backTransitionDefinitionMethod;

        /// <summary>
        /// Spiral type holders are visible only to derived controllers.
        /// </summary>
        protected OptionEntryHolder<OptionEntry<SpiralType>> _BackTransitionSpiralType => m_backTransitionSpiralType;

        protected OptionEntryHolder<OptionEntry<SpiralType>> _AheadTransitionSpiralType => m_aheadTransitionSpiralType;

        public OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> BackTransitionAheadSpiralDefinitionMethod => m_backTransitionAheadSpiralDefinitionMethod;
        public OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> AheadTransitionBackSpiralDefinitionMethod => m_aheadTransitionBackSpiralDefinitionMethod;

        /// <summary>
        /// Exposes the intermediate length of the back double spiral held in
        /// m_backTransitionTangentLength.
        /// </summary>
        public EntryHolder<DistanceEntry> BackTransitionIntermediateElementLength => m_backTransitionTangentLength;

        public EntryHolder<DistanceEntry> BackTransitionSpiralLength => m_backTransitionSpiralLength;
        public EntryHolder<DistanceEntry> BackTransitionAheadSpiralLength => m_backTransitionAheadSpiralLength;
        public EntryHolder<DoubleEntry> BackTransitionSpiralParameter => m_backTransitionSpiralParameter;
        public EntryHolder<DoubleEntry> BackTransitionAheadSpiralParameter => m_backTransitionAheadSpiralParameter;
        public EntryHolder<DoubleEntry> BackTransitionSpiralRL => m_backTransitionSpiralRL;
        public EntryHolder<DoubleEntry> BackTransitionAheadSpiralRL => m_backTransitionAheadSpiralRL;
        public EntryHolder<AngleEntry> BackTransitionSpiralDeflection => m_backTransitionSpiralDeflection;
        public EntryHolder<AngleEntry> BackTransitionAheadSpiralDeflection => m_backTransitionAheadSpiralDeflection;
        public EntryHolder<DistanceEntry> BackTransitionSpiralDeltaR => m_backTransitionSpiralDeltaR;
        public EntryHolder<DistanceEntry> BackTransitionAheadSpiralDeltaR => m_backTransitionAheadSpiralDeltaR;

        /// <summary>
        /// Shared by the three back curve methods; SetRadiusValue writes the rule's own back
        /// transition radius, not this holder.
        /// </summary>
        public EntryHolder<RadiusEntry> BackTransitionRadius => m_backTransitionRadius;
        public EntryHolder<DistanceEntry> BackTransitionCurveLength => m_backTransitionCurveLength;
        public EntryHolder<AngleEntry> BackTransitionCurveDeflection => m_backTransitionCurveDeflection;
        public EntryHolder<DistanceEntry> BackTransitionCurveDeltaR => m_backTransitionCurveDeltaR;

        public OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> AheadTransitionDefinitionMethod => m_aheadTransitionDefinitionMethod;
        public EntryHolder<DistanceEntry> AheadTransitionIntermediateElementLength => m_aheadTransitionTangentLength;

        public EntryHolder<DistanceEntry> AheadTransitionSpiralLength => m_aheadTransitionSpiralLength;
        public EntryHolder<DistanceEntry> AheadTransitionBackSpiralLength => m_aheadTransitionBackSpiralLength;
        public EntryHolder<DoubleEntry> AheadTransitionSpiralParameter => m_aheadTransitionSpiralParameter;
        public EntryHolder<DoubleEntry> AheadTransitionBackSpiralParameter => m_aheadTransitionBackSpiralParameter;
        public EntryHolder<DoubleEntry> AheadTransitionSpiralRL => m_aheadTransitionSpiralRL;
        public EntryHolder<DoubleEntry> AheadTransitionBackSpiralRL => m_aheadTransitionBackSpiralRL;
        public EntryHolder<AngleEntry> AheadTransitionSpiralDeflection => m_aheadTransitionSpiralDeflection;
        public EntryHolder<AngleEntry> AheadTransitionBackSpiralDeflection => m_aheadTransitionBackSpiralDeflection;
        public EntryHolder<DistanceEntry> AheadTransitionSpiralDeltaR => m_aheadTransitionSpiralDeltaR;
        public EntryHolder<DistanceEntry> AheadTransitionBackSpiralDeltaR => m_aheadTransitionBackSpiralDeltaR;

        public EntryHolder<RadiusEntry> AheadTransitionRadius => m_aheadTransitionRadius;
        public EntryHolder<DistanceEntry> AheadTransitionCurveLength => m_aheadTransitionCurveLength;
        public EntryHolder<AngleEntry> AheadTransitionCurveDeflection => m_aheadTransitionCurveDeflection;
        public EntryHolder<DistanceEntry> AheadTransitionCurveDeltaR => m_aheadTransitionCurveDeltaR;

        /// <summary>
        /// Read-only guide values, refreshed at the end of UpdatePassiveEntries.
        /// </summary>
        public EntryHolder<DistanceEntry> TotalLength => m_totalLength;
        public EntryHolder<AngleEntry> ArcSweepAngle => m_arcSweepAngle;
        public EntryHolder<DistanceEntry> ArcTangent => m_arcTangent;
        public EntryHolder<DistanceEntry> TotalTangent => m_totalTangent;
        public EntryHolder<AngleEntry> ArcDeflection => m_arcDeflection;
        public EntryHolder<AngleEntry> TotalDeflection => m_totalDeflection;
        public EntryHolder<DirectionEntry> StartDirection => m_startDirection;
        public EntryHolder<DirectionEntry> EndDirection => m_endDirection;


        /// <summary>
        /// The returned holder is passive; SetSector is the path that changes the sector.
        /// </summary>
        public OptionEntryHolder<OptionEntry<TransitionSector>> TransitionSector => m_transitionSector;
        public OptionEntryHolder<OptionEntry<FilletMethod>> FilletMethod => m_filletMethod;


        /// <summary>
        /// Decides from the base geometry of the ahead element whether that side may be built as a
        /// double spiral. No geometry allows it only when the ahead taper method is None; a
        /// circular arc always allows it; a linear complex allows it when the ahead snap is valid;
        /// any other geometry forbids it.
        /// </summary>
        public bool IsAheadDoubleSpiralAuthorized
        {
            get
            {
                if (null == this.AheadElement.BaseGeometry)
                {
                    return this.AheadTaperDefinitionMethod.Entry.Value == TaperDefinitionMethod.None;
                }
                else if (this.AheadElement.BaseGeometry is CircularArc)
                {
                    return true;
                }
                else if (this.AheadElement.BaseGeometry is LinearComplex)
                {
                    // For a complex element the decision rests on the snap, not on the geometry
                    // itself.
                    return this.AheadSnap.IsValid;
                }

                return false;
            }
        }

        /// <summary>
        /// Back twin of IsAheadDoubleSpiralAuthorized, using the back element, back taper method
        /// and back snap. GetBackTransitionDefinition consults it, so a DoubleSpiral geometry type
        /// is ignored when it is false.
        /// </summary>
        public bool IsBackDoubleSpiralAuthorized
        {
            get
            {
                if (null == this.BackElement.BaseGeometry)
                {
                    return this.BackTaperDefinitionMethod.Entry.Value == TaperDefinitionMethod.None;
                }
                else if (this.BackElement.BaseGeometry is CircularArc)
                {
                    return true;
                }
                else if (this.BackElement.BaseGeometry is LinearComplex)
                {
                    return this.BackSnap.IsValid;
                }

                return false;
            }
        }

        /// <summary>
        /// True for the five spiral methods; curve methods and None give false.
        /// </summary>
        public bool IsBackSpiral => this.IsSpiralBasedTransition(this.m_backTransitionDefinitionMethod.Entry.Value);

        public bool IsAheadSpiral => this.IsSpiralBasedTransition(this.m_aheadTransitionDefinitionMethod.Entry.Value);
        #endregion

        #region public methods
        /// <summary>
        /// Applies the fillet radius held in m_radius, so the holder must hold the new value before
        /// the call. A rule without a radius is switched to this radius entry, and each transition
        /// radius with a ratio in the rule is rescaled.
        /// </summary>
        public void SetRadiusValue(RadiusEntry val)
        {
            if (this.CurrentRule.Radius == null)
            {
                this.CurrentRule.SetRadius(m_radius.Entry);
            }

            // Only the rule's ratios are tested, while the multiplier comes from the controller's
            // ratio holders. Example: radius 500 and a back ratio whose DecimalRatio is 0.5 set
            // the back transition radius to 250.
            if (this.CurrentRule.BackRadiusRatio != null)
            {
                this.CurrentRule.BackTransitionRadius.Value = m_radius.Entry.Value * m_backRadiusRatio.Entry.Value.DecimalRatio;
            }

            if (this.CurrentRule.AheadRadiusRatio != null)
            {
                this.CurrentRule.AheadTransitionRadius.Value = m_radius.Entry.Value * m_aheadRadiusRatio.Entry.Value.DecimalRatio;
            }
        }

        /// <summary>
        /// Hands the through-point entry to the rule only when the rule has none; when it already
        /// has one, nothing is done here.
        /// </summary>
        public void SetThruPoint()
        {
            if (this.CurrentRule.ThruPoint == null)
            {
                this.CurrentRule.SetThroughPoint(m_thruPoint.Entry);
            }
        }

        /// <summary>
        /// Rebuilds the back taper from the current holder values for a method passed as an int
        /// cast of TaperDefinitionMethod. Example: LengthRatio pairs the length and ratio holders
        /// and leaves the offset out. Neither the method holder nor any passive flag is updated
        /// here.
        /// </summary>
        public void SetBackTaperDefinitionMethod(int value)
        {
            TaperDefinition definition = null;

            switch (value)
            {
                case (int)TaperDefinitionMethod.LengthOffset:
                    definition = new TaperDefinition(m_backTaperLength.Entry, m_backTaperOffset.Entry);
                    break;
                case (int)TaperDefinitionMethod.LengthRatio:
                    definition = new TaperDefinition(m_backTaperLength.Entry, m_backTaperRatio.Entry);
                    break;
                case (int)TaperDefinitionMethod.OffsetRatio:
                    definition = new TaperDefinition(m_backTaperOffset.Entry, m_backTaperRatio.Entry);
                    break;
                default:
                    // None and any value outside the three pairs give an empty TaperDefinition.
                    definition = new TaperDefinition();
                    break;
            }

            CurrentRule.SetBackTaperDefinition(definition);
        }

        /// <summary>
        /// Taper value setters rebuild the whole back taper from the rule's current method and the
        /// holders, so the edited value must already be in its holder; the passive holders are then
        /// recomputed from the new taper.
        /// </summary>
        public void SetBackTaperLengthValue( DistanceEntry val )
        {
            SetBackTaperDefinitionMethod((int)this.CurrentRule.BackTaperDefinitionMethod.Value);
            SetPassiveEntries();
        }

        public void SetBackTaperOffsetValue( SignedDistanceEntry val )
        {
            SetBackTaperDefinitionMethod((int)this.CurrentRule.BackTaperDefinitionMethod.Value);
            SetPassiveEntries();
        }

        public void SetBackTaperRatioValue( RatioEntry val )
        {
            SetBackTaperDefinitionMethod((int)this.CurrentRule.BackTaperDefinitionMethod.Value);
            SetPassiveEntries();
        }

        /// <summary>
        /// Updates the holder first, then round-trips the rule's back taper definition: fetch it,
        /// set the option, store it back. A null back taper definition from the rule throws here.
        /// No passive refresh follows.
        /// </summary>
        public void SetBackTaperEndOffsetOption(bool endOffsetAlongBaseElement)
        {
            this.BackTaperOffsetRelatedToBaseElement.Entry.Value = endOffsetAlongBaseElement;

            TaperDefinition backTaperDefinition = CurrentRule.GetBackTaperDefinition();
            backTaperDefinition.SetEndOffsetRelativeToBaseElemenOption(endOffsetAlongBaseElement);
            CurrentRule.SetBackTaperDefinition(backTaperDefinition);
        }

        /// <summary>
        /// Ahead counterpart, with the same order and the same need for a taper definition on the
        /// rule.
        /// </summary>
        public void SetAheadTaperEndOffsetOption(bool endOffsetAlongBaseElement)
        {
            this.AheadTaperOffsetRelatedToBaseElement.Entry.Value = endOffsetAlongBaseElement;

            TaperDefinition backTaperDefinition = CurrentRule.GetAheadTaperDefinition();
            backTaperDefinition.SetEndOffsetRelativeToBaseElemenOption(endOffsetAlongBaseElement);
            CurrentRule.SetAheadTaperDefinition(backTaperDefinition);
        }

        /// <summary>
        /// Ahead counterpart of SetBackTaperDefinitionMethod, reading the ahead length, offset and
        /// ratio holders.
        /// </summary>
        public void SetAheadTaperDefinitionMethod(int value)
        {
            TaperDefinition definition = null;

            switch (value)
            {
                case (int)TaperDefinitionMethod.LengthOffset:
                    definition = new TaperDefinition(m_aheadTaperLength.Entry, m_aheadTaperOffset.Entry);
                    break;
                case (int)TaperDefinitionMethod.LengthRatio:
                    definition = new TaperDefinition(m_aheadTaperLength.Entry, m_aheadTaperRatio.Entry);
                    break;
                case (int)TaperDefinitionMethod.OffsetRatio:
                    definition = new TaperDefinition(m_aheadTaperOffset.Entry, m_aheadTaperRatio.Entry);
                    break;
                default:
                    definition = new TaperDefinition();
                    break;
            }

            CurrentRule.SetAheadTaperDefinition(definition);
        }

        /// <summary>
        /// Maps a geometry type, passed as an int cast of ArcTransitionCurveAllowedGeometry, to a
        /// back definition. DoubleSpiral is built directly, Spiral selects SpiralLength,
        /// CircularArc and ArcRatio both select CurveLength, and anything else selects None. The
        /// geometry-type holder itself is not written here.
        /// </summary>
        public void SetBackTransitionGeometryType(int value)
        {
            ArcTransitionCurveAllowedGeometry geomType = (ArcTransitionCurveAllowedGeometry)value;

            if ( ArcTransitionCurveAllowedGeometry.DoubleSpiral == geomType )
            {
                // Both spirals start as SpiralLength from their length holders. In this
                // constructor the arguments run back spiral, intermediate length, ahead spiral,
                // and the final flag is false for the back side and true for the ahead side
                // throughout this class.
                CurrentRule.SetBackTransitionDefinition(
                    new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionSpiralLength.Entry, m_backTransitionTangentLength.Entry,
                            TransitionDefinitionMethod.SpiralLength, m_backTransitionAheadSpiralLength.Entry, false));
            }
            else if ( ArcTransitionCurveAllowedGeometry.Spiral == geomType )
            {
                SetBackTransitionDefinitionMethod( (int)TransitionDefinitionMethod.SpiralLength );
            }
            else if ( ArcTransitionCurveAllowedGeometry.CircularArc == geomType )
            {
                SetBackTransitionDefinitionMethod((int)TransitionDefinitionMethod.CurveLength);
            }
            else if (ArcTransitionCurveAllowedGeometry.ArcRatio == geomType)
            {
                SetBackTransitionDefinitionMethod((int)TransitionDefinitionMethod.CurveLength);
            }
            else
            {
                SetBackTransitionDefinitionMethod( (int)TransitionDefinitionMethod.None );
            }

            // Sets the rule's isSectorNeedReevaluation flag for every geometry type, the fallback
            // branch included.
            CurrentRule.isSectorNeedReevaluation = true;
        }

        public void SetAheadTransitionGeometryType(int value)
        {
            ArcTransitionCurveAllowedGeometry geomType = (ArcTransitionCurveAllowedGeometry)value;

            if (ArcTransitionCurveAllowedGeometry.DoubleSpiral == geomType)
            {
                CurrentRule.SetAheadTransitionDefinition(
                    new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_aheadTransitionSpiralLength.Entry, m_aheadTransitionTangentLength.Entry,
                            TransitionDefinitionMethod.SpiralLength, m_aheadTransitionBackSpiralLength.Entry, true));
            }
            else if (ArcTransitionCurveAllowedGeometry.Spiral == geomType)
            {
                SetAheadTransitionDefinitionMethod((int)TransitionDefinitionMethod.SpiralLength);
            }
            else if (ArcTransitionCurveAllowedGeometry.CircularArc == geomType)
            {
                SetAheadTransitionDefinitionMethod((int)TransitionDefinitionMethod.CurveLength);
            }
            else if (ArcTransitionCurveAllowedGeometry.ArcRatio == geomType)
            {
                SetAheadTransitionDefinitionMethod((int)TransitionDefinitionMethod.CurveLength);
            }
            else
            {
                SetAheadTransitionDefinitionMethod((int)TransitionDefinitionMethod.None);
            }

            CurrentRule.isSectorNeedReevaluation = true;
        }

        /// <summary>
        /// Builds a single back definition for the method, passed as an int, taking the value from
        /// the matching holder; curve methods also carry the back transition radius holder. Unknown
        /// values give an empty definition.
        /// </summary>
        public void SetBackTransitionDefinitionMethod(int value)
        {
            TransitionDefinition definition = null;

            switch (value)
            {
                case (int)TransitionDefinitionMethod.SpiralDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionSpiralDeflection.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionSpiralDeltaR.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionSpiralLength.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralParameter:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionSpiralParameter.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralRL:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionSpiralRL.Entry);
                    break;
                case (int)TransitionDefinitionMethod.CurveDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry);
                    break;
                case (int)TransitionDefinitionMethod.CurveDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
                    break;
                case (int)TransitionDefinitionMethod.CurveLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry);
                    break;
                default:
                    definition = new TransitionDefinition();
                    break;
            }

            // When the back side is already a double spiral, only its back spiral is replaced.
            // The ahead spiral and intermediate length are kept. The method holder is not touched
            // in this branch.
            if (CurrentRule.GetBackTransitionDefinition().IsDoubleSpiral)
            {
                this.CurrentRule.SetBackTransitionDefinition( new TransitionDefinition(definition,
                    CurrentRule.GetBackTransitionDefinition().IntermediateElmentLengthEntry, CurrentRule.GetBackTransitionDefinition().AheadTransition, false));
            }
            else
            {
                // The method holder is updated on this path only, to the method the new definition
                // reports.
                CurrentRule.SetBackTransitionDefinition(definition);
                m_backTransitionDefinitionMethod.Entry.Value = definition.DefinitionMethod;
            }
        }

        /// <summary>
        /// Sets the ahead spiral of the back double spiral. Only spiral methods map to a value
        /// holder; anything else gives an empty definition for that spiral. Neither its method
        /// holder nor the passive flags are updated here.
        /// </summary>
        public void SetBackTransitionAheadSpiralDefinitionMethod(int value)
        {
            TransitionDefinition definition = null;

            switch (value)
            {
                case (int)TransitionDefinitionMethod.SpiralDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionAheadSpiralDeflection.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionAheadSpiralDeltaR.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionAheadSpiralLength.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralParameter:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionAheadSpiralParameter.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralRL:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionAheadSpiralRL.Entry);
                    break;
                default:
                    definition = new TransitionDefinition();
                    break;
            }

            // Already double: keep the back spiral and the intermediate length, and swap in the
            // new ahead spiral.
            if (CurrentRule.GetBackTransitionDefinition().IsDoubleSpiral)
            {
                this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition(CurrentRule.GetBackTransitionDefinition().BackTransition,
                    CurrentRule.GetBackTransitionDefinition().IntermediateElmentLengthEntry,
                    definition, false));
            }
            else
            {
                // Not yet double: the current back definition becomes the back spiral and the
                // intermediate length comes from m_backTransitionTangentLength, giving the same
                // back, length, ahead form used for double spirals.
                this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition(CurrentRule.GetBackTransitionDefinition(),
                    m_backTransitionTangentLength.Entry, definition, false));
            }
        }

        /// <summary>
        /// Ahead-side mirror: the new spiral becomes the back spiral of the ahead double spiral.
        /// </summary>
        public void SetAheadTransitionBackSpiralDefinitionMethod(int value)
        {
            TransitionDefinition definition = null;

            switch (value)
            {
                case (int)TransitionDefinitionMethod.SpiralDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_aheadTransitionBackSpiralDeflection.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_aheadTransitionBackSpiralDeltaR.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_aheadTransitionBackSpiralLength.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralParameter:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_aheadTransitionBackSpiralParameter.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralRL:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_aheadTransitionBackSpiralRL.Entry);
                    break;
                default:
                    definition = new TransitionDefinition();
                    break;
            }

            // Already double: keep the intermediate length and the ahead spiral, and replace the
            // back spiral.
            if (CurrentRule.GetAheadTransitionDefinition().IsDoubleSpiral)
            {
                this.CurrentRule.SetAheadTransitionDefinition(new TransitionDefinition(definition,
                    CurrentRule.GetAheadTransitionDefinition().IntermediateElmentLengthEntry,
                    CurrentRule.GetAheadTransitionDefinition().AheadTransition, true));
            }
            else
            {
                // Not yet double: the current ahead definition becomes the ahead spiral, placed
                // after the new back spiral and the intermediate length from
                // m_aheadTransitionTangentLength.
                this.CurrentRule.SetAheadTransitionDefinition(new TransitionDefinition(definition,
                    m_aheadTransitionTangentLength.Entry, CurrentRule.GetAheadTransitionDefinition(), true));
            }
        }

        /// <summary>
        /// Stores the sector in the holder first and then copies that value to the rule, so both
        /// hold the same sector before the passive values are recomputed.
        /// </summary>
        public void SetSector(TransitionSector sector)
        {
            m_transitionSector.Entry.Value = sector;
            this.CurrentRule.TransitionSector.Value = this.m_transitionSector.Entry.Value;
            SetPassiveEntries();
        }

        /// <summary>
        /// Ahead counterpart of SetBackTransitionDefinitionMethod. For a double spiral the new
        /// definition replaces the AheadTransition and keeps the back spiral and intermediate
        /// length; otherwise it replaces the whole ahead definition and updates the method holder.
        /// </summary>
        public void SetAheadTransitionDefinitionMethod(int value)
        {
            TransitionDefinition definition = null;

            switch (value)
            {
                case (int)TransitionDefinitionMethod.SpiralDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_aheadTransitionSpiralDeflection.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_aheadTransitionSpiralDeltaR.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_aheadTransitionSpiralLength.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralParameter:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_aheadTransitionSpiralParameter.Entry);
                    break;
                case (int)TransitionDefinitionMethod.SpiralRL:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_aheadTransitionSpiralRL.Entry);
                    break;
                case (int)TransitionDefinitionMethod.CurveDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeflection, m_aheadTransitionCurveDeflection.Entry, m_aheadTransitionRadius.Entry);
                    break;
                case (int)TransitionDefinitionMethod.CurveDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeltaR, m_aheadTransitionCurveDeltaR.Entry, m_aheadTransitionRadius.Entry);
                    break;
                case (int)TransitionDefinitionMethod.CurveLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, m_aheadTransitionCurveLength.Entry, m_aheadTransitionRadius.Entry);
                    break;
                default:
                    definition = new TransitionDefinition();
                    break;
            }

            if (CurrentRule.GetAheadTransitionDefinition().IsDoubleSpiral)
            {
                this.CurrentRule.SetAheadTransitionDefinition(new TransitionDefinition(CurrentRule.GetAheadTransitionDefinition().BackTransition,
                    CurrentRule.GetAheadTransitionDefinition().IntermediateElmentLengthEntry,
                    definition, true));
            }
            else
            {
                CurrentRule.SetAheadTransitionDefinition(definition);
                m_aheadTransitionDefinitionMethod.Entry.Value = definition.DefinitionMethod;
            }
        }
        #endregion

        /// <summary>
        /// Compares the radius holder's passive flag with the rule's through point to decide what
        /// drives the rule. An active radius while the rule has a through point gives the rule the
        /// radius entry. A passive radius while the rule has no through point gives the rule the
        /// through-point entry. Every other combination changes nothing.
        /// </summary>
        public void UpdateSwitchableEntries()
        {
            bool hasReset = false;
            bool hadThroughPoint = false;
            
            if (!Radius.IsPassive)
            {
                if (this.CurrentRule.ThruPoint != null)
                {
                    hasReset = true;
                }
            }
            else
            {
                if (this.CurrentRule.ThruPoint == null)
                {
                    hadThroughPoint = true;
                }
            }

            if (hasReset || hadThroughPoint) // Have to change Radius or ThruPoint
            {
                // When the rule still holds a radius, the holder first gets a new RadiusEntry
                // object carrying the same value before any switch.
                if (this.CurrentRule.Radius != null)
                {
                    m_radius.Entry = new RadiusEntry(m_radius.Entry.Value, 0);
                }

                if (hasReset)
                {
                    this.CurrentRule.SetRadius(this.Radius.Entry);
                }

                if (hadThroughPoint)
                {
                    // Uses the ThruPoint property, which creates the holder if it is still
                    // missing.
                    this.CurrentRule.SetThroughPoint(this.ThruPoint.Entry);
                }
            }
        }

        #region internal methods   

        /// <summary>
        /// Returns the spiral type of the geometry the rule currently has for the back transition.
        /// It falls back to DefaultSpiralType when there is no rule, no geometry, or a geometry
        /// that is not a Spiral.
        /// </summary>
        private SpiralType GetBackSpiralType()
        {
            if (null != this.CurrentRule)
            {
                LinearElement elt = this.CurrentRule.GetBackTransitionGeometry();
                if (null != elt)
                {
                    Spiral spiral = elt as Spiral;
                    if (null != spiral)
                    {
                        return spiral.SpiralType;
                    }
                }
            }

            return this.DefaultSpiralType;
        }

        /// <summary>
        /// Ahead counterpart, reading the rule's ahead transition geometry.
        /// </summary>
        private SpiralType GetAheadSpiralType()
        {
            if (null != this.CurrentRule)
            {
                LinearElement elt = this.CurrentRule.GetAheadTransitionGeometry();
                if (null != elt)
                {
                    Spiral spiral = elt as Spiral;
                    if (null != spiral)
                    {
                        return spiral.SpiralType;
                    }
                }
            }

            return this.DefaultSpiralType;
        }

        /// <summary>
        /// Reads the rule into the holders. Method and option holders wrap the rule's own entries,
        /// while value holders get ShallowCopy results of the definition entries, and only for the
        /// entries the current method uses; the rest stay null for InitializeNullEntries.
        /// </summary>
        private void SetEntries()
        {
            // Start at None so a side with no definition, or with a method outside the switches
            // below, shows None.
            ArcTransitionCurveAllowedGeometry backComplexTransition = ArcTransitionCurveAllowedGeometry.None;
            ArcTransitionCurveAllowedGeometry aheadComplexTransition = ArcTransitionCurveAllowedGeometry.None;


            TaperDefinition backTaperDefinition = CurrentRule.GetBackTaperDefinition();
            TaperDefinition aheadTaperDefinition = CurrentRule.GetAheadTaperDefinition();

            TransitionDefinition backTransitionDefinition = CurrentRule.GetBackTransitionDefinition();
            TransitionDefinition aheadTransitionDefinition = CurrentRule.GetAheadTransitionDefinition();

            m_transitionSector = new OptionEntryHolder<OptionEntry<TransitionSector>>(CurrentRule.TransitionSector);
            m_filletMethod = new OptionEntryHolder<OptionEntry<FilletMethod>>(CurrentRule.FilletType);

            // m_radius is nulled when the rule has no radius so that InitializeNullEntries
            // rebuilds it from CurrentRule.GetRadius() instead.
            if (this.CurrentRule.Radius != null)
            {
                m_radius = new EntryHolder<RadiusEntry>(CurrentRule.Radius);
            }
            else
            {
                m_radius = null;
            }

            // m_thruPoint is only built when the rule has a through point; otherwise it keeps
            // whatever it held, which is null after NullEntries in UpdateEntries.
            if (this.CurrentRule.ThruPoint != null)
            {
                m_thruPoint = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.ThruPoint, this);
            }

            if ( null != CurrentRule.BackTaperDefinitionMethod )
            {
                m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(CurrentRule.BackTaperDefinitionMethod);
            }
            else
            {
                // A rule without a back taper method is treated as None, so the taper switch below
                // matches no case.
                m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));
            }

            // The casts follow the method: for LengthOffset, Entry1 must be a DistanceEntry and
            // Entry2 a SignedDistanceEntry, and so on. A non-null entry of another type throws
            // InvalidCastException, and the constructor's finally block then fills defaults.
            if ( null != backTaperDefinition)
            {
                switch ( m_backTaperDefinitionMethod.Entry.Value )
                {
                    case TaperDefinitionMethod.LengthOffset:
                        m_backTaperLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTaperDefinition.Entry1).ShallowCopy());
                        m_backTaperOffset = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)((SignedDistanceEntry)backTaperDefinition.Entry2).ShallowCopy());
                        break;
                    case TaperDefinitionMethod.LengthRatio:
                        m_backTaperLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTaperDefinition.Entry1).ShallowCopy());
                        m_backTaperRatio = new EntryHolder<RatioEntry>((RatioEntry)((RatioEntry)backTaperDefinition.Entry2).ShallowCopy());
                        break;
                    case TaperDefinitionMethod.OffsetRatio:
                        m_backTaperOffset = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)((SignedDistanceEntry)backTaperDefinition.Entry1).ShallowCopy());
                        m_backTaperRatio = new EntryHolder<RatioEntry>((RatioEntry)((RatioEntry)backTaperDefinition.Entry2).ShallowCopy());
                        break;
                }

                // Set whenever a back taper definition exists, even when its method matched no
                // case.
                m_backTaperOffsetToBaseElement = new BoolEntryHolder(new BoolEntry(backTaperDefinition.GetEndOffsetRelativeToBaseElemenOption()));
            }

            if ( null != CurrentRule.AheadTaperDefinitionMethod )
            {
                m_aheadTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(CurrentRule.AheadTaperDefinitionMethod);
            }
            else
            {
                m_aheadTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));
            }

            if ( null != aheadTaperDefinition )
            {
                switch ( m_aheadTaperDefinitionMethod.Entry.Value )
                {
                    case TaperDefinitionMethod.LengthOffset:
                        m_aheadTaperLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTaperDefinition.Entry1).ShallowCopy());
                        m_aheadTaperOffset = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)((SignedDistanceEntry)aheadTaperDefinition.Entry2).ShallowCopy());
                        break;
                    case TaperDefinitionMethod.LengthRatio:
                        m_aheadTaperLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTaperDefinition.Entry1).ShallowCopy());
                        m_aheadTaperRatio = new EntryHolder<RatioEntry>((RatioEntry)((RatioEntry)aheadTaperDefinition.Entry2).ShallowCopy());
                        break;
                    case TaperDefinitionMethod.OffsetRatio:
                        m_aheadTaperOffset = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)((SignedDistanceEntry)aheadTaperDefinition.Entry1).ShallowCopy());
                        m_aheadTaperRatio = new EntryHolder<RatioEntry>((RatioEntry)((RatioEntry)aheadTaperDefinition.Entry2).ShallowCopy());
                        break;
                }

                m_aheadTaperOffsetToBaseElement = new BoolEntryHolder(new BoolEntry(aheadTaperDefinition.GetEndOffsetRelativeToBaseElemenOption()));
            }

            // The spiral type holder is only taken from the rule when a back definition method
            // exists.
            if ( null != CurrentRule.BackTransitionDefinitionMethod )
            {
                m_backTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.BackTransitionDefinitionMethod);
                m_backTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(CurrentRule.BackTransitionSpiralType);
            }
            else
            {
                m_backTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }

            // Geometry type follows the method: a spiral method gives Spiral, a curve method gives
            // CircularArc.
            if ( null != backTransitionDefinition )
            {
                switch ( m_backTransitionDefinitionMethod.Entry.Value )
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        m_backTransitionSpiralLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        m_backTransitionSpiralParameter = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionDefinition.Entry).ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        m_backTransitionSpiralRL = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionDefinition.Entry).ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        m_backTransitionSpiralDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)backTransitionDefinition.Entry).ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        m_backTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    // Curve methods also copy the definition's radius entry, since a circular-arc
                    // transition needs both its chosen value and its radius.
                    case TransitionDefinitionMethod.CurveLength:
                        m_backTransitionCurveLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy());
                        m_backTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)backTransitionDefinition.RadiusEntry.ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.CircularArc;
                        break;
                    case TransitionDefinitionMethod.CurveDeflection:
                        m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)backTransitionDefinition.Entry).ShallowCopy());
                        m_backTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)backTransitionDefinition.RadiusEntry.ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.CircularArc;
                        break;
                    case TransitionDefinitionMethod.CurveDeltaR:
                        m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefinition.Entry).ShallowCopy());
                        m_backTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)backTransitionDefinition.RadiusEntry.ShallowCopy());
                        backComplexTransition = ArcTransitionCurveAllowedGeometry.CircularArc;
                        break;
                }

                // A double spiral overrides the type chosen above and also reads the second spiral
                // and the intermediate length. Example: SpiralLength with a SpiralRL ahead spiral
                // fills m_backTransitionSpiralLength, m_backTransitionAheadSpiralRL and
                // m_backTransitionTangentLength and sets DoubleSpiral.
                if (backTransitionDefinition.IsDoubleSpiral)
                {
                    backComplexTransition = ArcTransitionCurveAllowedGeometry.DoubleSpiral;

                    switch (backTransitionDefinition.AheadSpiralDefinitionMethod)
                    {
                        case TransitionDefinitionMethod.SpiralLength:
                            m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefinition.AheadEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralParameter:
                            m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionDefinition.AheadEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralRL:
                            m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionDefinition.AheadEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralDeflection:
                            m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)backTransitionDefinition.AheadEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralDeltaR:
                            m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefinition.AheadEntry).ShallowCopy());
                            break;
                    }

                    m_backTransitionTangentLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefinition.IntermediateElmentLengthEntry).ShallowCopy());
                }
            }


            // Always assigned, even when the rule has no back definition, in which case the type
            // stays None.
            m_backTransitionDoubleSpiralGeometryType = new OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>>(new OptionEntry<ArcTransitionCurveAllowedGeometry>(backComplexTransition));

            if ( null != CurrentRule.AheadTransitionDefinitionMethod )
            {
                m_aheadTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.AheadTransitionDefinitionMethod);
                m_aheadTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(CurrentRule.AheadTransitionSpiralType);
            }
            else
            {
                m_aheadTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }

            // Ahead side: the main method reads Entry, and for a double spiral
            // BackSpiralDefinitionMethod reads BackEntry as its back spiral.
            if (null != aheadTransitionDefinition)
            {
                switch (m_aheadTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        m_aheadTransitionSpiralLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        m_aheadTransitionSpiralParameter = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        m_aheadTransitionSpiralRL = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        m_aheadTransitionSpiralDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        m_aheadTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.Spiral;
                        break;
                    case TransitionDefinitionMethod.CurveLength:
                        m_aheadTransitionCurveLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        m_aheadTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)aheadTransitionDefinition.RadiusEntry.ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.CircularArc;
                        break;
                    case TransitionDefinitionMethod.CurveDeflection:
                        m_aheadTransitionCurveDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        m_aheadTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)aheadTransitionDefinition.RadiusEntry.ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.CircularArc;
                        break;
                    case TransitionDefinitionMethod.CurveDeltaR:
                        m_aheadTransitionCurveDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTransitionDefinition.Entry).ShallowCopy());
                        m_aheadTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)aheadTransitionDefinition.RadiusEntry.ShallowCopy());
                        aheadComplexTransition = ArcTransitionCurveAllowedGeometry.CircularArc;
                        break;
                }

                if (aheadTransitionDefinition.IsDoubleSpiral)
                {
                    aheadComplexTransition = ArcTransitionCurveAllowedGeometry.DoubleSpiral;

                    switch (aheadTransitionDefinition.BackSpiralDefinitionMethod)
                    {
                        case TransitionDefinitionMethod.SpiralLength:
                            m_aheadTransitionBackSpiralLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTransitionDefinition.BackEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralParameter:
                            m_aheadTransitionBackSpiralParameter = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)aheadTransitionDefinition.BackEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralRL:
                            m_aheadTransitionBackSpiralRL = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)aheadTransitionDefinition.BackEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralDeflection:
                            m_aheadTransitionBackSpiralDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)aheadTransitionDefinition.BackEntry).ShallowCopy());
                            break;
                        case TransitionDefinitionMethod.SpiralDeltaR:
                            m_aheadTransitionBackSpiralDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTransitionDefinition.BackEntry).ShallowCopy());
                            break;
                    }

                    m_aheadTransitionTangentLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)aheadTransitionDefinition.IntermediateElmentLengthEntry).ShallowCopy());
                }
            }

            m_aheadTransitionDoubleSpiralGeometryType = new OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>>(new OptionEntry<ArcTransitionCurveAllowedGeometry>(aheadComplexTransition));

            // The two extra-spiral method holders wrap the rule's entries when present and
            // otherwise start as None, which makes GetBackTransitionDefinition and
            // GetAheadTransitionDefinition fall back to the main method.
            if ( null != CurrentRule.AheadTransitionBackSpiralDefinitionMethod )
            {
                m_aheadTransitionBackSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.AheadTransitionBackSpiralDefinitionMethod);
            }
            else
            {
                m_aheadTransitionBackSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }

            if ( null != CurrentRule.BackTransitionAheadSpiralDefinitionMethod)
            {
                m_backTransitionAheadSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.BackTransitionAheadSpiralDefinitionMethod);
            }
            else
            {
                m_backTransitionAheadSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }

            // Ratio holders are only taken from the rule when it has them; otherwise
            // InitializeNullEntries supplies Ratio(1.0).
            if (CurrentRule.BackRadiusRatio != null)
            {
                m_backRadiusRatio = new EntryHolder<NaturalRatioEntry>(CurrentRule.BackRadiusRatio);
            }

            if (CurrentRule.AheadRadiusRatio != null)
            {
                m_aheadRadiusRatio = new EntryHolder<NaturalRatioEntry>(CurrentRule.AheadRadiusRatio);
            }
        }

        /// <summary>
        /// Fills every holder that is still null with a neutral default and always resets the guide
        /// outputs. Existing holders are kept, so a full rebuild needs NullEntries before it, as
        /// UpdateEntries does.
        /// </summary>
        private void InitializeNullEntries()
        {
            if ( null != CurrentRule )
            {
                TwoDSpace ofs = CurrentRule.TargetTwoDSpace;
            }

            if ( null == m_radius )
            {
                // Without a rule the radius starts at 0.0; with one it is the rule's GetRadius()
                // value.
                m_radius = new EntryHolder<RadiusEntry>(null != CurrentRule ? new RadiusEntry(CurrentRule.GetRadius()) : new RadiusEntry(0.0));
            }

            // Leaves an existing through-point holder alone.
            PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);

            // Taper
            if ( null == m_backTaperDefinitionMethod )
            {
                // Taper methods default to None and taper values to zero, with the offset-to-base
                // option false.
                m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));
            }
            if ( null == m_backTaperLength )
            {
                m_backTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if ( null == m_backTaperOffset )
            {
                m_backTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));
            }
            if ( null == m_backTaperRatio )
            {
                m_backTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Ratio(0.0)));
            }
            if (m_backTaperOffsetToBaseElement == null)
            {
                m_backTaperOffsetToBaseElement = new BoolEntryHolder(new BoolEntry(false));
            }

            if (null == m_aheadTaperDefinitionMethod)
            {
                m_aheadTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));
            }
            if (null == m_aheadTaperLength)
            {
                m_aheadTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (null == m_aheadTaperOffset)
            {
                m_aheadTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));
            }
            if (null == m_aheadTaperRatio)
            {
                m_aheadTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Ratio(0.0)));
            }
            if (m_aheadTaperOffsetToBaseElement == null)
            {
                m_aheadTaperOffsetToBaseElement = new BoolEntryHolder(new BoolEntry(false));
            }

            //Transition
            if (null == m_backTransitionDoubleSpiralGeometryType)
            {
                // Spiral applies only when SetEntries did not run or stopped early; after a
                // complete SetEntries the type is already set, None included.
                m_backTransitionDoubleSpiralGeometryType = new OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>>(new OptionEntry<ArcTransitionCurveAllowedGeometry>(ArcTransitionCurveAllowedGeometry.Spiral));
            }

            if ( null == m_backTransitionDefinitionMethod )
            {
                // Defaults to SpiralLength, whereas SetEntries uses None when the rule has no
                // method; after a full SetEntries this default is not reached.
                m_backTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.SpiralLength));
            }

            if ( null == m_backTransitionSpiralType )
            {
                // Spiral type holders default to the enum's default value.
                m_backTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(new OptionEntry<SpiralType>(default(SpiralType)));
            }

            if ( null == m_backTransitionSpiralLength )
            {
                m_backTransitionSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_backTransitionAheadSpiralLength )
            {
                m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if ( null == m_backTransitionSpiralParameter )
            {
                m_backTransitionSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if ( null == m_backTransitionAheadSpiralParameter )
            {
                m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if ( null == m_backTransitionSpiralRL )
            {
                m_backTransitionSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if ( null == m_backTransitionAheadSpiralRL )
            {
                m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if ( null == m_backTransitionSpiralDeflection )
            {
                m_backTransitionSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }

            if ( null == m_backTransitionAheadSpiralDeflection )
            {
                m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }

            if ( null == m_backTransitionSpiralDeltaR )
            {
                m_backTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if ( null == m_backTransitionAheadSpiralDeltaR )
            {
                m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if ( null == m_backTransitionTangentLength )
            {
                m_backTransitionTangentLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if ( null == m_backTransitionRadius )
            {
                m_backTransitionRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }

            if ( null == m_backTransitionCurveLength )
            {
                m_backTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if ( null == m_backTransitionCurveDeflection )
            {
                m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }

            if ( null == m_backTransitionCurveDeltaR )
            {
                m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_aheadTransitionDoubleSpiralGeometryType)
            {
                m_aheadTransitionDoubleSpiralGeometryType = new OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>>(new OptionEntry<ArcTransitionCurveAllowedGeometry>(ArcTransitionCurveAllowedGeometry.Spiral));
            }

            if (null == m_aheadTransitionDefinitionMethod)
            {
                m_aheadTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.SpiralLength));
            }

            if (null == m_aheadTransitionSpiralType)
            {
                m_aheadTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(new OptionEntry<SpiralType>(default(SpiralType)));
            }

            if (null == m_aheadTransitionSpiralLength)
            {
                m_aheadTransitionSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_aheadTransitionBackSpiralLength)
            {
                m_aheadTransitionBackSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_aheadTransitionSpiralParameter)
            {
                m_aheadTransitionSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if (null == m_aheadTransitionBackSpiralParameter)
            {
                m_aheadTransitionBackSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if (null == m_aheadTransitionSpiralRL)
            {
                m_aheadTransitionSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if (null == m_aheadTransitionBackSpiralRL)
            {
                m_aheadTransitionBackSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }

            if (null == m_aheadTransitionSpiralDeflection)
            {
                m_aheadTransitionSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }

            if (null == m_aheadTransitionBackSpiralDeflection)
            {
                m_aheadTransitionBackSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }

            if (null == m_aheadTransitionSpiralDeltaR)
            {
                m_aheadTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_aheadTransitionBackSpiralDeltaR)
            {
                m_aheadTransitionBackSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_aheadTransitionTangentLength)
            {
                m_aheadTransitionTangentLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_aheadTransitionRadius)
            {
                m_aheadTransitionRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }

            if (null == m_aheadTransitionCurveLength)
            {
                m_aheadTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_aheadTransitionCurveDeflection)
            {
                m_aheadTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }

            if (null == m_aheadTransitionCurveDeltaR)
            {
                m_aheadTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            //Output
            if (null == m_transitionSector)
            {
                // The sector defaults to the enum's default value.
                m_transitionSector = new OptionEntryHolder<OptionEntry<TransitionSector>>(new OptionEntry<TransitionSector>(default(TransitionSector)));
            }

            if (null == m_filletMethod)
            {
                // Fully qualified because this class has a FilletMethod property that hides the
                // enum name.
                m_filletMethod = new OptionEntryHolder<OptionEntry<FilletMethod>>(new OptionEntry<FilletMethod>(global::Bentley.RalmeNo.GeometryModel.FilletMethod.Curve));
            }

            if ( null == m_backTransitionAheadSpiralDefinitionMethod)
            {
                // Extra-spiral methods default to None, so no holder of that spiral becomes active
                // in SetPassiveEntries.
                m_backTransitionAheadSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }

            if (null == m_aheadTransitionBackSpiralDefinitionMethod)
            {
                m_aheadTransitionBackSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }

            if (null == m_backRadiusRatio)
            {
                // A Ratio of 1.0 is the default for both radius ratios.
                m_backRadiusRatio = new EntryHolder<NaturalRatioEntry>(new NaturalRatioEntry(new Ratio(1.0)));
            }

            if (null == m_aheadRadiusRatio)
            {
                m_aheadRadiusRatio = new EntryHolder<NaturalRatioEntry>(new NaturalRatioEntry(new Ratio(1.0)));
            }

            // Guide outputs are reset unconditionally, not only when null, so values from an
            // earlier rule do not survive a rebuild; UpdatePassiveEntries then refills the ones it
            // can compute.
            m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_arcSweepAngle = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            m_arcTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_arcDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
            m_endDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
        }

        /// <summary>
        /// Clears the holders that SetEntries may assign, so a field that SetEntries skips for the
        /// new rule, such as a taper pair, the through point or a ratio, falls to its default
        /// instead of keeping the previous rule's holder. Guide outputs are not listed because
        /// InitializeNullEntries resets them anyway.
        /// </summary>
        private void NullEntries()
        {
            m_radius = null;
            m_thruPoint = null;
            m_backTaperDefinitionMethod = null;
            m_backTaperLength = null;
            m_backTaperOffset = null;
            m_backTaperRatio = null;
            m_backTaperOffsetToBaseElement = null;

            m_aheadTaperDefinitionMethod = null;
            m_aheadTaperLength = null;
            m_aheadTaperOffset = null;
            m_aheadTaperRatio = null;
            m_aheadTaperOffsetToBaseElement = null;

            m_backTransitionDoubleSpiralGeometryType = null;
            m_backTransitionDefinitionMethod = null;
            m_backTransitionSpiralLength = null;
            m_backTransitionSpiralParameter = null;
            m_backTransitionSpiralRL = null;
            m_backTransitionSpiralDeflection = null;
            m_backTransitionSpiralDeltaR = null;

            m_backTransitionAheadSpiralLength = null;
            m_backTransitionAheadSpiralParameter = null;
            m_backTransitionAheadSpiralRL = null;
            m_backTransitionAheadSpiralDeflection = null;
            m_backTransitionAheadSpiralDeltaR = null;
            m_backTransitionTangentLength = null;
            m_backTransitionRadius = null;
            m_backTransitionCurveLength = null;
            m_backTransitionCurveDeflection = null;
            m_backTransitionCurveDeltaR = null;

            m_aheadTransitionDoubleSpiralGeometryType = null;
            m_aheadTransitionDefinitionMethod = null;
            m_aheadTransitionSpiralLength = null;
            m_aheadTransitionSpiralParameter = null;
            m_aheadTransitionSpiralRL = null;
            m_aheadTransitionSpiralDeflection = null;
            m_aheadTransitionSpiralDeltaR = null;

            m_aheadTransitionBackSpiralLength = null;
            m_aheadTransitionBackSpiralParameter = null;
            m_aheadTransitionBackSpiralRL = null;
            m_aheadTransitionBackSpiralDeflection = null;
            m_aheadTransitionBackSpiralDeltaR = null;
            m_aheadTransitionTangentLength = null;
            m_aheadTransitionRadius = null;
            m_aheadTransitionCurveLength = null;
            m_aheadTransitionCurveDeflection = null;
            m_aheadTransitionCurveDeltaR = null;

            m_backTransitionAheadSpiralDefinitionMethod = null;
            m_aheadTransitionBackSpiralDefinitionMethod = null;

            m_transitionSector = null;
            m_filletMethod = null;

            m_backRadiusRatio = null;
            m_aheadRadiusRatio = null;
        }

        /// <summary>
        /// Decides which holders are user inputs: radius and through point follow the rule, every
        /// value holder is first marked passive, and each method switch reactivates those its
        /// definition uses. Example: back method CurveDeflection activates the back curve
        /// deflection and back transition radius and leaves the back spiral, curve length and curve
        /// deltaR holders passive.
        /// </summary>
        private void SetPassiveEntries()
        {
            // The radius is active exactly when the rule has a radius, and the through point
            // exactly when the rule has one; UpdateSwitchableEntries later reads this flag.
            m_radius.IsPassive = CurrentRule.Radius == null;
            m_thruPoint.IsPassive = CurrentRule.ThruPoint == null;

            m_backTaperLength.IsPassive = true;
            m_backTaperOffset.IsPassive = true;
            m_backTaperRatio.IsPassive = true;

            m_aheadTaperLength.IsPassive = true;
            m_aheadTaperOffset.IsPassive = true;
            m_aheadTaperRatio.IsPassive = true;

            // The sector is always an output and the fillet method always an input.
            m_transitionSector.IsPassive = true;
            m_filletMethod.IsPassive = false;

            // Resetting everything to passive first means a method change leaves only the new
            // method's holders active.
            m_backTransitionSpiralLength.IsPassive = true;
            m_backTransitionSpiralParameter.IsPassive = true;
            m_backTransitionSpiralRL.IsPassive = true;
            m_backTransitionSpiralDeflection.IsPassive = true;
            m_backTransitionSpiralDeltaR.IsPassive = true;

            m_backTransitionAheadSpiralLength.IsPassive = true;
            m_backTransitionAheadSpiralParameter.IsPassive = true;
            m_backTransitionAheadSpiralRL.IsPassive = true;
            m_backTransitionAheadSpiralDeflection.IsPassive = true;
            m_backTransitionAheadSpiralDeltaR.IsPassive = true;

            m_backTransitionTangentLength.IsPassive = true;
            m_backTransitionRadius.IsPassive = true;
            m_backTransitionCurveLength.IsPassive = true;
            m_backTransitionCurveDeflection.IsPassive = true;
            m_backTransitionCurveDeltaR.IsPassive = true;

            m_aheadTransitionSpiralLength.IsPassive = true;
            m_aheadTransitionSpiralParameter.IsPassive = true;
            m_aheadTransitionSpiralRL.IsPassive = true;
            m_aheadTransitionSpiralDeflection.IsPassive = true;
            m_aheadTransitionSpiralDeltaR.IsPassive = true;

            m_aheadTransitionBackSpiralLength.IsPassive = true;
            m_aheadTransitionBackSpiralParameter.IsPassive = true;
            m_aheadTransitionBackSpiralRL.IsPassive = true;
            m_aheadTransitionBackSpiralDeflection.IsPassive = true;
            m_aheadTransitionBackSpiralDeltaR.IsPassive = true;

            m_aheadTransitionTangentLength.IsPassive = true;
            m_aheadTransitionRadius.IsPassive = true;
            m_aheadTransitionCurveLength.IsPassive = true;
            m_aheadTransitionCurveDeflection.IsPassive = true;
            m_aheadTransitionCurveDeltaR.IsPassive = true;

            // A taper method of None matches no case, so all three taper values stay passive.
            switch ( m_backTaperDefinitionMethod.Entry.Value )
            {
                case TaperDefinitionMethod.LengthOffset:
                    m_backTaperLength.IsPassive = false;
                    m_backTaperOffset.IsPassive = false;
                    break;
                case TaperDefinitionMethod.LengthRatio:
                    m_backTaperLength.IsPassive = false;
                    m_backTaperRatio.IsPassive = false;
                    break;
                case TaperDefinitionMethod.OffsetRatio:
                    m_backTaperOffset.IsPassive = false;
                    m_backTaperRatio.IsPassive = false;
                    break;
            }

            switch (m_aheadTaperDefinitionMethod.Entry.Value)
            {
                case TaperDefinitionMethod.LengthOffset:
                    m_aheadTaperLength.IsPassive = false;
                    m_aheadTaperOffset.IsPassive = false;
                    break;
                case TaperDefinitionMethod.LengthRatio:
                    m_aheadTaperLength.IsPassive = false;
                    m_aheadTaperRatio.IsPassive = false;
                    break;
                case TaperDefinitionMethod.OffsetRatio:
                    m_aheadTaperOffset.IsPassive = false;
                    m_aheadTaperRatio.IsPassive = false;
                    break;
            }

            switch ( m_backTransitionDefinitionMethod.Entry.Value )
            {
                case TransitionDefinitionMethod.SpiralLength:
                    m_backTransitionSpiralLength.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralParameter:
                    m_backTransitionSpiralParameter.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    m_backTransitionSpiralRL.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    m_backTransitionSpiralDeflection.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    m_backTransitionSpiralDeltaR.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.CurveLength:
                    m_backTransitionCurveLength.IsPassive = false;
                    m_backTransitionRadius.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.CurveDeflection:
                    m_backTransitionCurveDeflection.IsPassive = false;
                    m_backTransitionRadius.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    m_backTransitionCurveDeltaR.IsPassive = false;
                    m_backTransitionRadius.IsPassive = false;
                    break;
            }

            // Extra-spiral methods of None leave all five holders of that spiral passive; those
            // holders are only recomputed when the definition is a double spiral.
            switch ( m_backTransitionAheadSpiralDefinitionMethod.Entry.Value )
            {
                case TransitionDefinitionMethod.SpiralLength:
                    m_backTransitionAheadSpiralLength.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralParameter:
                    m_backTransitionAheadSpiralParameter.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    m_backTransitionAheadSpiralRL.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    m_backTransitionAheadSpiralDeflection.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    m_backTransitionAheadSpiralDeltaR.IsPassive = false;
                    break;
            }

            switch (m_aheadTransitionDefinitionMethod.Entry.Value)
            {
                case TransitionDefinitionMethod.SpiralLength:
                    m_aheadTransitionSpiralLength.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralParameter:
                    m_aheadTransitionSpiralParameter.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    m_aheadTransitionSpiralRL.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    m_aheadTransitionSpiralDeflection.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    m_aheadTransitionSpiralDeltaR.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.CurveLength:
                    m_aheadTransitionCurveLength.IsPassive = false;
                    m_aheadTransitionRadius.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.CurveDeflection:
                    m_aheadTransitionCurveDeflection.IsPassive = false;
                    m_aheadTransitionRadius.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    m_aheadTransitionCurveDeltaR.IsPassive = false;
                    m_aheadTransitionRadius.IsPassive = false;
                    break;
            }

            switch (m_aheadTransitionBackSpiralDefinitionMethod.Entry.Value)
            {
                case TransitionDefinitionMethod.SpiralLength:
                    m_aheadTransitionBackSpiralLength.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralParameter:
                    m_aheadTransitionBackSpiralParameter.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    m_aheadTransitionBackSpiralRL.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    m_aheadTransitionBackSpiralDeflection.IsPassive = false;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    m_aheadTransitionBackSpiralDeltaR.IsPassive = false;
                    break;
            }

            // Must run last: it replaces only holders still marked passive, so the flags set above
            // decide what gets overwritten.
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Base geometry of the rule's target linear entity, or null when there is no rule, no
        /// entity, or an entity whose state is not Valid; UpdatePassiveEntries then skips the
        /// fillet guide values.
        /// </summary>
        private LinearElement TargetFillet
        {
            get
            {
                if (CurrentRule == null ||
                    CurrentRule.TargetLinearEntity == null ||
                    CurrentRule.TargetLinearEntity.State != State.Valid)
                {
                    return null;
                }

                return CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }

        /// <summary>
        /// Builds a back transition definition from the controller's holders rather than from the
        /// rule. With duplicateEntries true each entry is a new entry holding the holder's value,
        /// so the result shares no entry objects with the holders; with false the holders' own
        /// entries are passed.
        /// </summary>
        internal TransitionDefinition GetBackTransitionDefinition(bool duplicateEntries)
        {
            TransitionDefinition definition = null;

            // Any method that is not spiral-based takes the curve path, where None and unknown
            // methods yield an empty definition.
            if ( !IsSpiralBasedTransition(this.BackTransitionDefinitionMethod.Entry.Value) )
            {
                definition = GetCurveTransitionDefinition(this.BackTransitionDefinitionMethod.Entry.Value,
                    duplicateEntries ? new DistanceEntry(this.BackTransitionCurveLength.Entry.Value) : this.BackTransitionCurveLength.Entry,
                    duplicateEntries ? new AngleEntry(this.BackTransitionCurveDeflection.Entry.Value) : this.BackTransitionCurveDeflection.Entry,
                    duplicateEntries ? new DistanceEntry(this.BackTransitionCurveDeltaR.Entry.Value) : this.BackTransitionCurveDeltaR.Entry,
                    duplicateEntries ? new RadiusEntry(this.BackTransitionRadius.Entry.Value) : this.BackTransitionRadius.Entry);
            }
            else
            {
                TransitionDefinition simpleDefinition = GetSpiralTransitionDefinition(this.BackTransitionDefinitionMethod.Entry.Value,
                    duplicateEntries ? new DistanceEntry(this.BackTransitionSpiralLength.Entry.Value) : this.BackTransitionSpiralLength.Entry,
                    duplicateEntries ? new DoubleEntry(this.BackTransitionSpiralParameter.Entry.Value) : this.BackTransitionSpiralParameter.Entry,
                    duplicateEntries ? new AngleEntry(this.BackTransitionSpiralDeflection.Entry.Value) : this.BackTransitionSpiralDeflection.Entry,
                    duplicateEntries ? new DistanceEntry(this.BackTransitionSpiralDeltaR.Entry.Value) : this.BackTransitionSpiralDeltaR.Entry,
                    duplicateEntries ? new DoubleEntry(this.BackTransitionSpiralRL.Entry.Value) : this.BackTransitionSpiralRL.Entry);

                // It becomes a double spiral only when the geometry type is DoubleSpiral and
                // IsBackDoubleSpiralAuthorized holds. Example: back method SpiralParameter with
                // the ahead-spiral method None builds the ahead spiral with SpiralParameter too,
                // reading m_backTransitionAheadSpiralParameter.
                if (this.BackComplexTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.DoubleSpiral && IsBackDoubleSpiralAuthorized)
                {
                    TransitionDefinition aheadDefinition = GetSpiralTransitionDefinition(IsSpiralBasedTransition(this.BackTransitionAheadSpiralDefinitionMethod.Entry.Value) ? this.BackTransitionAheadSpiralDefinitionMethod.Entry.Value : this.BackTransitionDefinitionMethod.Entry.Value,
                        duplicateEntries ? new DistanceEntry(this.BackTransitionAheadSpiralLength.Entry.Value) : this.BackTransitionAheadSpiralLength.Entry,
                        duplicateEntries ? new DoubleEntry(this.BackTransitionAheadSpiralParameter.Entry.Value) : this.BackTransitionAheadSpiralParameter.Entry,
                        duplicateEntries ? new AngleEntry(this.BackTransitionAheadSpiralDeflection.Entry.Value) : this.BackTransitionAheadSpiralDeflection.Entry,
                        duplicateEntries ? new DistanceEntry(this.BackTransitionAheadSpiralDeltaR.Entry.Value) : this.BackTransitionAheadSpiralDeltaR.Entry,
                        duplicateEntries ? new DoubleEntry(this.BackTransitionAheadSpiralRL.Entry.Value) : this.BackTransitionAheadSpiralRL.Entry);


                    // Back spiral first, then the intermediate length, then the ahead spiral, with
                    // the back-side flag false.
                    definition = new TransitionDefinition(simpleDefinition,
                                                          duplicateEntries ? new DistanceEntry(this.BackTransitionIntermediateElementLength.Entry.Value) : this.BackTransitionIntermediateElementLength.Entry,
                                                          aheadDefinition,
                                                          false);
                }
                else
                {
                    definition = simpleDefinition;
                }
            }

            // The spiral type comes from the rule's current back geometry and is set on curve and
            // empty definitions too.
            definition.SetSpiralType(GetBackSpiralType());

            return definition;
        }

        /// <summary>
        /// Ahead counterpart. In the double case the definition driven by the main ahead method is
        /// the ahead spiral, and the local named aheadDefinition holds the back spiral built from
        /// the AheadTransitionBack holders.
        /// </summary>
        internal TransitionDefinition GetAheadTransitionDefinition(bool duplicateEntries)
        {
            TransitionDefinition definition = null;

            if (!IsSpiralBasedTransition(this.AheadTransitionDefinitionMethod.Entry.Value))
            {
                definition = GetCurveTransitionDefinition(this.AheadTransitionDefinitionMethod.Entry.Value,

                    duplicateEntries ? new DistanceEntry(this.AheadTransitionCurveLength.Entry.Value) : this.AheadTransitionCurveLength.Entry,
                    duplicateEntries ? new AngleEntry(this.AheadTransitionCurveDeflection.Entry.Value) : this.AheadTransitionCurveDeflection.Entry,
                    duplicateEntries ? new DistanceEntry(this.AheadTransitionCurveDeltaR.Entry.Value) : this.AheadTransitionCurveDeltaR.Entry,
                    duplicateEntries ? new RadiusEntry(this.AheadTransitionRadius.Entry.Value) : this.AheadTransitionRadius.Entry);
            }
            else
            {
                TransitionDefinition simpleDefinition = GetSpiralTransitionDefinition(this.AheadTransitionDefinitionMethod.Entry.Value,
                    duplicateEntries ? new DistanceEntry(this.AheadTransitionSpiralLength.Entry.Value) : this.AheadTransitionSpiralLength.Entry,
                    duplicateEntries ? new DoubleEntry(this.AheadTransitionSpiralParameter.Entry.Value) : this.AheadTransitionSpiralParameter.Entry,
                    duplicateEntries ? new AngleEntry(this.AheadTransitionSpiralDeflection.Entry.Value) : this.AheadTransitionSpiralDeflection.Entry,
                    duplicateEntries ? new DistanceEntry(this.AheadTransitionSpiralDeltaR.Entry.Value) : this.AheadTransitionSpiralDeltaR.Entry,
                    duplicateEntries ? new DoubleEntry(this.AheadTransitionSpiralRL.Entry.Value) : this.AheadTransitionSpiralRL.Entry);

                if (this.AheadComplexTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.DoubleSpiral && IsAheadDoubleSpiralAuthorized)
                {
                    TransitionDefinition aheadDefinition = GetSpiralTransitionDefinition(IsSpiralBasedTransition(this.AheadTransitionBackSpiralDefinitionMethod.Entry.Value) ? this.AheadTransitionBackSpiralDefinitionMethod.Entry.Value : this.AheadTransitionDefinitionMethod.Entry.Value,
                        duplicateEntries ? new DistanceEntry(this.AheadTransitionBackSpiralLength.Entry.Value) : this.AheadTransitionBackSpiralLength.Entry,
                        duplicateEntries ? new DoubleEntry(this.AheadTransitionBackSpiralParameter.Entry.Value) : this.AheadTransitionBackSpiralParameter.Entry,
                        duplicateEntries ? new AngleEntry(this.AheadTransitionBackSpiralDeflection.Entry.Value) : this.AheadTransitionBackSpiralDeflection.Entry,
                        duplicateEntries ? new DistanceEntry(this.AheadTransitionBackSpiralDeltaR.Entry.Value) : this.AheadTransitionBackSpiralDeltaR.Entry,
                        duplicateEntries ? new DoubleEntry(this.AheadTransitionBackSpiralRL.Entry.Value) : this.AheadTransitionBackSpiralRL.Entry);

                    // The order is back spiral, intermediate length, ahead spiral, with the
                    // ahead-side flag true.
                    definition = new TransitionDefinition(aheadDefinition,
                                                          duplicateEntries ? new DistanceEntry(this.AheadTransitionIntermediateElementLength.Entry.Value) : this.AheadTransitionIntermediateElementLength.Entry,
                                                          simpleDefinition,
                                                          true);
                }
                else
                {
                    definition = simpleDefinition;
                }
            }

            definition.SetSpiralType(GetAheadSpiralType());

            return definition;
        }

        /// <summary>
        /// Same as the four-argument overload, then applies the end-offset option from
        /// isOffsetRelatedToBaseElement, which must not be null.
        /// </summary>
        internal TaperDefinition GetTaperDefinition( TaperDefinitionMethod method, DistanceEntry lengthEntry, RatioEntry ratioEntry, SignedDistanceEntry offsetEntry, BoolEntry isOffsetRelatedToBaseElement )
        {
            TaperDefinition definition = GetTaperDefinition(method, lengthEntry, ratioEntry, offsetEntry);
            definition.SetEndOffsetRelativeToBaseElemenOption(isOffsetRelatedToBaseElement.Value);

            return definition;
        }

        /// <summary>
        /// Pairs the two entries the method needs and ignores the third, which may then be null.
        /// Example: OffsetRatio gives TaperDefinition(offset, ratio); None and any other value give
        /// an empty TaperDefinition.
        /// </summary>
        internal TaperDefinition GetTaperDefinition(TaperDefinitionMethod method, DistanceEntry lengthEntry, RatioEntry ratioEntry, SignedDistanceEntry offsetEntry)
        {
            TaperDefinition definition;

            switch ( method )
            {
                case TaperDefinitionMethod.LengthOffset:
                    definition = new TaperDefinition(lengthEntry, offsetEntry);
                    break;
                case TaperDefinitionMethod.LengthRatio:
                    definition = new TaperDefinition(lengthEntry, ratioEntry);
                    break;
                case TaperDefinitionMethod.OffsetRatio:
                    definition = new TaperDefinition(offsetEntry, ratioEntry);
                    break;
                default:
                    definition = new TaperDefinition();
                    break;
            }

            return definition;
        }

        /// <summary>
        /// Picks the entry for a spiral method and tags it with spiralType. A curve method or None
        /// selects no entry, and a null entry for a spiral method is handled the same way: both
        /// return an empty TransitionDefinition instead of throwing.
        /// </summary>
        internal TransitionDefinition GetSpiralTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry,
            DoubleEntry aEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry, SpiralType spiralType = default(SpiralType))
        {
            Entry entry;

            switch ( method )
            {
                case TransitionDefinitionMethod.SpiralParameter:
                    entry = aEntry;
                    break;
                case TransitionDefinitionMethod.SpiralLength:
                    entry = lengthEntry;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    entry = deflectionEntry;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    entry = deltaREntry;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    entry = RLEntry;
                    break;
                default:
                    entry = null;
                    break;
            }

            if ( entry == null )
            {
                return new TransitionDefinition();
            }
            else
            {
                return new TransitionDefinition(method, entry, spiralType);
            }
        }

        /// <summary>
        /// Curve counterpart: the chosen value is paired with radiusEntry, which is passed on as
        /// given.
        /// </summary>
        internal TransitionDefinition GetCurveTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, AngleEntry deflectionEntry,
            DistanceEntry deltaREntry, RadiusEntry radiusEntry)
        {
            Entry entry;

            switch ( method )
            {
                case TransitionDefinitionMethod.CurveLength:
                    entry = lengthEntry;
                    break;
                case TransitionDefinitionMethod.CurveDeflection:
                    entry = deflectionEntry;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    entry = deltaREntry;
                    break;
                default:
                    entry = null;
                    break;
            }

            if ( entry == null )
            {
                return new TransitionDefinition();
            }
            else
            {
                return new TransitionDefinition(method, entry, radiusEntry);
            }
        }

        /// <summary>
        /// Only these five methods count as spiral-based; the check splits the spiral and curve
        /// paths across the controller, so a new spiral method has to be listed here too.
        /// </summary>
        internal bool IsSpiralBasedTransition(TransitionDefinitionMethod method)
        {
            return method == TransitionDefinitionMethod.SpiralDeflection ||
                   method == TransitionDefinitionMethod.SpiralDeltaR ||
                   method == TransitionDefinitionMethod.SpiralLength ||
                   method == TransitionDefinitionMethod.SpiralParameter ||
                   method == TransitionDefinitionMethod.SpiralRL;
        }

        /// <summary>
        /// Rebuilds all holders after the rule changes: clear, read, fill defaults in a finally
        /// block, then set passive flags. Clearing first matters because SetEntries only assigns
        /// some holders conditionally.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        /// <summary>
        /// Recomputes every holder still marked passive from the rule's stored definitions, then
        /// refreshes the guide outputs. Active holders are left untouched, so user input survives;
        /// each refreshed holder is a new EntryHolder object.
        /// </summary>
        private void UpdatePassiveEntries()
        {
            // Both sides use this single fillet radius for every derived value.
            double radius = m_radius.Entry.Value;

            TaperDefinition backTaperDefinition = this.CurrentRule.GetBackTaperDefinition();
            TaperDefinition aheadTaperDefinition = this.CurrentRule.GetAheadTaperDefinition();
            TransitionDefinition backTransitionDefinition = this.CurrentRule.GetBackTransitionDefinition();
            TransitionDefinition aheadTransitionDefinition = this.CurrentRule.GetAheadTransitionDefinition();

            // A side without a taper definition keeps its current taper holders.
            if (null != backTaperDefinition)
            {
                if (null != m_backTaperLength && m_backTaperLength.IsPassive)
                {
                    m_backTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTaperDefinition.GetLength()));
                }
                if (null != m_backTaperOffset && m_backTaperOffset.IsPassive)
                {
                    m_backTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(backTaperDefinition.GetOffset()));
                }
                if (null != m_backTaperRatio && m_backTaperRatio.IsPassive)
                {
                    m_backTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Ratio(backTaperDefinition.GetRatio())));
                }

                // Rebuilt regardless of the passive flag, so a value written by
                // SetBackTaperEndOffsetOption survives only if it reached the rule's definition.
                m_backTaperOffsetToBaseElement = new BoolEntryHolder(new BoolEntry(backTaperDefinition.GetEndOffsetRelativeToBaseElemenOption()));
            }

            if (null != aheadTaperDefinition)
            {
                if (null != m_aheadTaperLength && m_aheadTaperLength.IsPassive)
                {
                    m_aheadTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadTaperDefinition.GetLength()));
                }
                if (null != m_aheadTaperOffset && m_aheadTaperOffset.IsPassive)
                {
                    m_aheadTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(aheadTaperDefinition.GetOffset()));
                }
                if (null != m_aheadTaperRatio && m_aheadTaperRatio.IsPassive)
                {
                    m_aheadTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Ratio(aheadTaperDefinition.GetRatio())));
                }

                m_aheadTaperOffsetToBaseElement = new BoolEntryHolder(new BoolEntry(aheadTaperDefinition.GetEndOffsetRelativeToBaseElemenOption()));
            }

            // Every passive holder of the side, spiral and curve alike, is recomputed from the
            // same back definition.
            if (null != backTransitionDefinition)
            {
                if (null != m_backTransitionSpiralLength && m_backTransitionSpiralLength.IsPassive)
                {
                    m_backTransitionSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionDefinition.GetSpiralLength(radius)));
                }
                if (null != m_backTransitionSpiralParameter && m_backTransitionSpiralParameter.IsPassive)
                {
                    m_backTransitionSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionDefinition.GetSpiralParameter(radius)));
                }
                if (null != m_backTransitionSpiralRL && m_backTransitionSpiralRL.IsPassive)
                {
                    m_backTransitionSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionDefinition.GetSpiralRL(radius)));
                }
                if (null != m_backTransitionSpiralDeflection && m_backTransitionSpiralDeflection.IsPassive)
                {
                    m_backTransitionSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransitionDefinition.GetSpiralDeflection(radius)));
                }
                if (null != m_backTransitionSpiralDeltaR && m_backTransitionSpiralDeltaR.IsPassive)
                {
                    m_backTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionDefinition.GetSpiralDeltaR(radius)));
                }
                if (null != m_backTransitionCurveLength && m_backTransitionCurveLength.IsPassive)
                {
                    m_backTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionDefinition.GetCurveLength(radius)));
                }
                if (null != m_backTransitionCurveDeflection && m_backTransitionCurveDeflection.IsPassive)
                {
                    m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransitionDefinition.GetCurveDeflection(radius)));
                }
                if (null != m_backTransitionCurveDeltaR && m_backTransitionCurveDeltaR.IsPassive)
                {
                    m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionDefinition.GetCurveDeltaR(radius)));
                }

                // For a double spiral the ahead-spiral holders are recomputed from the
                // AheadTransition, while the main holders above used the whole back definition.
                if (backTransitionDefinition.IsDoubleSpiral)
                {
                    TransitionDefinition aheadSpiral = backTransitionDefinition.AheadTransition;

                    if (null != m_backTransitionAheadSpiralLength && m_backTransitionAheadSpiralLength.IsPassive)
                    {
                        m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadSpiral.GetSpiralLength(radius)));
                    }
                    if (null != m_backTransitionAheadSpiralParameter && m_backTransitionAheadSpiralParameter.IsPassive)
                    {
                        m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(aheadSpiral.GetSpiralParameter(radius)));
                    }
                    if (null != m_backTransitionAheadSpiralRL && m_backTransitionAheadSpiralRL.IsPassive)
                    {
                        m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(aheadSpiral.GetSpiralRL(radius)));
                    }
                    if (null != m_backTransitionAheadSpiralDeflection && m_backTransitionAheadSpiralDeflection.IsPassive)
                    {
                        m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(aheadSpiral.GetSpiralDeflection(radius)));
                    }
                    if (null != m_backTransitionAheadSpiralDeltaR && m_backTransitionAheadSpiralDeltaR.IsPassive)
                    {
                        m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadSpiral.GetSpiralDeltaR(radius)));
                    }
                }
            }

            if (null != aheadTransitionDefinition)
            {
                if (null != m_aheadTransitionSpiralLength && m_aheadTransitionSpiralLength.IsPassive)
                {
                    m_aheadTransitionSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadTransitionDefinition.GetSpiralLength(radius)));
                }
                if (null != m_aheadTransitionSpiralParameter && m_aheadTransitionSpiralParameter.IsPassive)
                {
                    m_aheadTransitionSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(aheadTransitionDefinition.GetSpiralParameter(radius)));
                }
                if (null != m_aheadTransitionSpiralRL && m_aheadTransitionSpiralRL.IsPassive)
                {
                    m_aheadTransitionSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(aheadTransitionDefinition.GetSpiralRL(radius)));
                }
                if (null != m_aheadTransitionSpiralDeflection && m_aheadTransitionSpiralDeflection.IsPassive)
                {
                    m_aheadTransitionSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(aheadTransitionDefinition.GetSpiralDeflection(radius)));
                }
                if (null != m_aheadTransitionSpiralDeltaR && m_aheadTransitionSpiralDeltaR.IsPassive)
                {
                    m_aheadTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadTransitionDefinition.GetSpiralDeltaR(radius)));
                }
                if (null != m_aheadTransitionCurveLength && m_aheadTransitionCurveLength.IsPassive)
                {
                    m_aheadTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadTransitionDefinition.GetCurveLength(radius)));
                }
                if (null != m_aheadTransitionCurveDeflection && m_aheadTransitionCurveDeflection.IsPassive)
                {
                    m_aheadTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(aheadTransitionDefinition.GetCurveDeflection(radius)));
                }
                if (null != m_aheadTransitionCurveDeltaR && m_aheadTransitionCurveDeltaR.IsPassive)
                {
                    m_aheadTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadTransitionDefinition.GetCurveDeltaR(radius)));
                }

                // Ahead double spiral: the back-spiral holders come from the BackTransition.
                if (aheadTransitionDefinition.IsDoubleSpiral)
                {
                    TransitionDefinition backSpiral = aheadTransitionDefinition.BackTransition;

                    if (null != m_aheadTransitionBackSpiralLength && m_aheadTransitionBackSpiralLength.IsPassive)
                    {
                        m_aheadTransitionBackSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backSpiral.GetSpiralLength(radius)));
                    }
                    if (null != m_aheadTransitionBackSpiralParameter && m_aheadTransitionBackSpiralParameter.IsPassive)
                    {
                        m_aheadTransitionBackSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(backSpiral.GetSpiralParameter(radius)));
                    }
                    if (null != m_aheadTransitionBackSpiralRL && m_aheadTransitionBackSpiralRL.IsPassive)
                    {
                        m_aheadTransitionBackSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(backSpiral.GetSpiralRL(radius)));
                    }
                    if (null != m_aheadTransitionBackSpiralDeflection && m_aheadTransitionBackSpiralDeflection.IsPassive)
                    {
                        m_aheadTransitionBackSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backSpiral.GetSpiralDeflection(radius)));
                    }
                    if (null != m_aheadTransitionBackSpiralDeltaR && m_aheadTransitionBackSpiralDeltaR.IsPassive)
                    {
                        m_aheadTransitionBackSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backSpiral.GetSpiralDeltaR(radius)));
                    }
                }
            }

            // Stuff for guide

            LinearElement fillet = this.TargetFillet;

            // Arc guides: the arc tangent is the distance from the arc start to its PI and is
            // updated only when PIPoint succeeds; arc deflection and arc sweep both take the arc's
            // SweepAngle. With no arc all three keep their previous values.
            CircularArc arc = this.CurrentRule.GetCurveGeometry();
            if (arc != null)
            {
                DPoint3d pi;
                if (arc.PIPoint(out pi))
                {
                    Line lineTowardPi = new Line(arc.StartPoint.Coordinates, pi);
                    m_arcTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(lineTowardPi.Length));
                }
                m_arcDeflection = new EntryHolder<AngleEntry>(new AngleEntry(arc.SweepAngle));
                m_arcSweepAngle = new EntryHolder<AngleEntry>(new AngleEntry(arc.SweepAngle));
            }


            // Fillet guides: total length is the fillet length, start and end directions are its
            // end tangents, and total deflection is the angle between the two tangent lines.
            if (fillet != null)
            {
                // Detects if the PI is on infinite lines on non linear tangencies
                Line startLine = Line.Create2(fillet.StartPoint.Coordinates, fillet.StartPoint.TangentDirection, fillet.Length * 100);
                // The end line starts at the fillet end along its end tangent and is then passed
                // to ExtendOrTrimBegin with 100 times the fillet length; the start line is built
                // 100 times the fillet length long. Example: a 40-long fillet gives a 4000-long
                // start line.
                Line endLine = Line.Create2(fillet.EndPoint.Coordinates, fillet.EndPoint.TangentDirection, fillet.Length);
                endLine = (Line)endLine.ExtendOrTrimBegin(fillet.Length * 100);

                // Uses the directions of the two tangent lines, not the fillet's chord.
                m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(BCMath.AngleBetweenDirections(startLine.Direction, endLine.Direction)));

                // Cord
                m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(fillet.Length));

                // StartDir, EndDir
                m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(fillet.StartPoint.TangentDirection));
                m_endDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(fillet.EndPoint.TangentDirection));

                // Total tangent is the distance from the fillet start to the first intersection of
                // the two lines. When the lines do not meet it keeps its previous value, which is
                // zero after InitializeNullEntries.
                LinearIntersectionCollection intersections = startLine.Intersect(endLine);
                if (intersections.Count > 0)
                {
                    Line backLine = new Line(fillet.StartPoint.Coordinates, intersections.Item(0).PointOn1.Coordinates);
                    m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(backLine.Length));
                }
            }
        }
        #endregion
    }
}
