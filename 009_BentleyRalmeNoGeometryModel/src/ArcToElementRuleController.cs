/*
 * Edits an ArcToElementRule, an arc that starts from a back element, through entry holders that a
 * caller reads and changes one value at a time. The constructors and UpdateEntries copy values out
 * of a rule (SetEntries), fill any holder still null with defaults (InitializeNullEntries), and
 * then SetPassiveEntries marks which holders are inputs and recomputes the passive ones from the
 * rule's geometry. UpdateRule turns the holders back into taper and transition definitions. It
 * then either builds a new rule, driven by radius, end direction or through point, or pushes the
 * definitions into the current rule. The Set...Value methods each write one piece into
 * CurrentRule, and many then refresh the passive holders; Install supplies the factories and plan
 * space that new rules are built with.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
  {
  public class ArcToElementRuleController : BackTransitionRuleControler<ArcToElementRule>
    {
    #region Properties
    /// <summary>
    /// Geometry selection for the back transition (None, Spiral, DoubleSpiral, ArcRatio or
    /// CircularArc in this class). GetBackTransitionDefinitionMethod and UpdateRule read it to
    /// decide which definition to build. SetEntries1 recreates the holder in both constructors,
    /// deriving its value from the current transition method.
    /// </summary>
    public OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> BackTransitionGeometryType { get { return m_backTransitionGeometryType; } }
    /// <summary>
    /// Parallel selection that has no double-spiral value. SetEntries1 fills it from the same
    /// branch as BackTransitionGeometryType, so a DoubleSpiral choice there shows as Spiral here.
    /// </summary>
    public OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> BackTransitionGeometryTypeNoDoubleSpiral { get { return m_backTransitionGeometryTypeNoDoubleSpiral; } }
    /// <summary>
    /// Decides which spiral quantity defines the back transition. GetBackTransitionDefinitionMethod
    /// maps it to a TransitionDefinitionMethod only while the geometry type is Spiral or
    /// DoubleSpiral.
    /// </summary>
    public OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> BackSpiralTransitionDefinition { get { return m_backSpiralTransitionDefinition; } }
    /// <summary>
    /// Decides which curve quantity defines the back transition. It is read only while the geometry
    /// type is CircularArc or ArcRatio, and both cases map its three values to the same curve
    /// methods.
    /// </summary>
    public OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> BackCurveTransitionDefinition { get { return m_backCurveTransitionDefinition; } }

    public EntryHolder<RadiusEntry> Radius { get { return m_radius; } }
    /// <summary>
    /// The only holder here with a public setter. UpdateRule copies its value into an existing
    /// rule's IsMajor. SetEntries1 replaces it with a fresh false entry, so a value set before
    /// construction finishes does not survive.
    /// </summary>
    public BoolEntryHolder IsMajor { get { return m_isMajor; } set { m_isMajor = value; } }
    /// <summary>
    /// While this holder is passive, UpdatePassiveEntries overwrites its value from the sign of the
    /// arc's sweep angle. SetHandValue writes it explicitly and also pushes it into the rule.
    /// </summary>
    public OptionEntryHolder<OptionEntry<Hand>> Handd { get { return m_hand; } }
    /// <summary>
    /// The getter passes the field by reference to CreateIfUndefined before returning it, so a
    /// holder is supplied on first access if none exists yet. EndPoint and BackOffsetPoint below
    /// follow the same pattern.
    /// </summary>
    public PointEntryHolder ThruPoint { get { PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this); return m_thruPoint; } }
    public PointEntryHolder BackOffsetPoint { get { PointEntryHolder.CreateIfUndefined(ref m_backOffsetPoint, this); return m_backOffsetPoint; } }
    public PointEntryHolder EndPoint { get { PointEntryHolder.CreateIfUndefined(ref m_endPoint, this); return m_endPoint; } }
    public OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> BackTaperDefinitionMethod { get { return m_backTaperDefinitionMethod; } }
    /// <summary>
    /// Returns the raw enum held by the taper method holder. It dereferences
    /// m_backTaperDefinitionMethod directly, so it needs that holder to have been built by
    /// SetEntries or InitializeNullEntries first.
    /// </summary>
    public TaperDefinitionMethod m_backTaperDefinitionMethodValue { get { return m_backTaperDefinitionMethod.Entry.Value; } }
    public EntryHolder<DistanceEntry> BackTaperLength { get { return m_backTaperLength; } }
    public EntryHolder<SignedDistanceEntry> BackTaperOffset { get { return m_backTaperOffset; } }
    public EntryHolder<RatioEntry> BackTaperRatio { get { return m_backTaperRatio; } }
    public OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> BackTransitionAheadSpiralDefinitionMethod { get { return m_backTransitionAheadSpiralDefinitionMethod; } }
    public EntryHolder<DistanceEntry> BackTransitionIntermediateElementLength { get { return m_backTransitionIntermediateElementLength; } }
    public EntryHolder<DistanceEntry> BackTransitionAheadSpiralLength { get { return m_backTransitionAheadSpiralLength; } }
    public EntryHolder<DoubleEntry> BackTransitionAheadSpiralParameter { get { return m_backTransitionAheadSpiralParameter; } }
    public EntryHolder<DoubleEntry> BackTransitionAheadSpiralRL { get { return m_backTransitionAheadSpiralRL; } }
    public EntryHolder<AngleEntry> BackTransitionAheadSpiralDeflection { get { return m_backTransitionAheadSpiralDeflection; } }
    public EntryHolder<DistanceEntry> BackTransitionAheadSpiralDeltaR { get { return m_backTransitionAheadSpiralDeltaR; } }
    public EntryHolder<RadiusEntry> BackTransitionRadius { get { return m_backTransitionRadius; } }
    public EntryHolder<DistanceEntry> BackTransitionCurveLength { get { return m_backTransitionCurveLength; } }
    public EntryHolder<AngleEntry> BackTransitionCurveDeflection { get { return m_backTransitionCurveDeflection; } }
    public EntryHolder<DistanceEntry> BackTransitionCurveDeltaR { get { return m_backTransitionCurveDeltaR; } }
    /// <summary>
    /// Multiplied with Radius to give the back transition radius in SetRadiusValue and
    /// SetBackRadiusRatioValue. When the constructor is given a rule, whether this holder is
    /// non-null decides if SetEntries1 picks ArcRatio for a curve method.
    /// </summary>
    public EntryHolder<NaturalRatioEntry> BackRadiusRatio { get { return m_backRadiusRatio; } }
    /// <summary>
    /// TotalLength through EndDirection are display values. InitializeNullEntries resets most of
    /// them to zero, and UpdatePassiveEntries refills them from the arc geometry and the whole
    /// target geometry. EndDirection is the exception: it is an input copied from the rule.
    /// </summary>
    public EntryHolder<DistanceEntry> TotalLength { get { return m_totalLength; } }
    public EntryHolder<AngleEntry> ArcSweepAngle { get { return m_arcSweepAngle; } }
    public EntryHolder<DistanceEntry> ArcTangent { get { return m_arcTangent; } }
    public EntryHolder<DistanceEntry> TotalTangent { get { return m_totalTangent; } }
    public EntryHolder<AngleEntry> ArcDeflection { get { return m_arcDeflection; } }
    public EntryHolder<AngleEntry> TotalDeflection { get { return m_totalDeflection; } }
    public EntryHolder<DirectionEntry> StartDirection { get { return m_startDirection; } }
    public EntryHolder<DirectionEntry> EndDirection { get { return m_endDirection; } }
    public OptionEntryHolder<OptionEntry<ReverseSolution>> ReversSolution { get { return m_reverseSolution; } }

    /// <summary>
    /// True only for the five spiral methods held by the base class BackTransitionDefinitionMethod
    /// holder; curve methods and None give false.
    /// </summary>
    public bool IsBackSpiral
      {
      get
        {
        return IsSpiralBasedTransition(BackTransitionDefinitionMethod.Entry.Value);
        }
      }

    /// <summary>
    /// The same spiral test, applied to the ahead-spiral method holder. SetEntries seeds that
    /// holder from the rule's back transition method, so after loading a rule this matches
    /// IsBackSpiral.
    /// </summary>
    public bool IsAheadSpiral
      {
      get
        {
        return IsSpiralBasedTransition(m_backTransitionAheadSpiralDefinitionMethod.Entry.Value);
        }
      }
    #endregion

    #region private Members
    private OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> m_backTransitionGeometryType;
    private OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> m_backTransitionGeometryTypeNoDoubleSpiral;
    private OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> m_backSpiralTransitionDefinition;
    private OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> m_backCurveTransitionDefinition;
    private EntryHolder<RadiusEntry> m_radius;
    /// <summary>
    /// The initializer gives a false entry, but SetEntries1 assigns a new false entry in both
    /// constructors, so this initial holder is replaced.
    /// </summary>
    private BoolEntryHolder m_isMajor = new BoolEntryHolder(new BoolEntry(false));
    private PointEntryHolder m_backOffsetPoint;
    private PointEntryHolder m_thruPoint;
    private PointEntryHolder m_endPoint;
    private OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> m_backTaperDefinitionMethod;
    private EntryHolder<DistanceEntry> m_backTaperLength;
    private EntryHolder<SignedDistanceEntry> m_backTaperOffset;
    private EntryHolder<RatioEntry> m_backTaperRatio;
    private EntryHolder<DistanceEntry> m_backTransitionIntermediateElementLength;

    private OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> m_backTransitionAheadSpiralDefinitionMethod;
    private EntryHolder<DistanceEntry> m_backTransitionAheadSpiralLength;
    private EntryHolder<DoubleEntry> m_backTransitionAheadSpiralParameter;
    private EntryHolder<DoubleEntry> m_backTransitionAheadSpiralRL;
    private EntryHolder<AngleEntry> m_backTransitionAheadSpiralDeflection;
    private EntryHolder<DistanceEntry> m_backTransitionAheadSpiralDeltaR;

    private EntryHolder<RadiusEntry> m_backTransitionRadius;
    private EntryHolder<DistanceEntry> m_backTransitionCurveLength;
    private EntryHolder<AngleEntry> m_backTransitionCurveDeflection;
    private EntryHolder<DistanceEntry> m_backTransitionCurveDeltaR;
    private EntryHolder<NaturalRatioEntry> m_backRadiusRatio;

    private EntryHolder<DistanceEntry> m_totalLength;
    private EntryHolder<AngleEntry> m_arcSweepAngle;
    private EntryHolder<DistanceEntry> m_arcTangent;
    private EntryHolder<DistanceEntry> m_totalTangent;
    private EntryHolder<AngleEntry> m_arcDeflection;
    private EntryHolder<AngleEntry> m_totalDeflection;
    private EntryHolder<DirectionEntry> m_startDirection;
    private EntryHolder<DirectionEntry> m_endDirection;
    private OptionEntryHolder<OptionEntry<Hand>> m_hand;
    /// <summary>
    /// The two constraints are only stored by the Set...Constraint methods and read back through
    /// the properties below. Null stands for a plain point constraint.
    /// </summary>
    private ConstructionConstraint m_endPointConstraint;
    private ConstructionConstraint m_thruPointConstraint;
    private OptionEntryHolder<OptionEntry<ReverseSolution>> m_reverseSolution;
    /// <summary>
    /// Set only by Install and passed to every ArcToElementRule that UpdateRule builds. Until
    /// Install runs it is null, and that null is what new rules receive.
    /// </summary>
    private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
    /// <summary>
    /// Makes UpdateRule build a fresh rule even when CurrentRule exists. UpdateRule resets it to
    /// false right after the build, so each assignment of true affects one update.
    /// </summary>
    private bool m_forceNewRuleOnUpdate;
    #endregion

    /// <summary>
    /// With no rule yet, InitializeNullEntries must come first: SetEntries1 reads
    /// BackTransitionDefinitionMethod and BackRadiusRatio. Because the ratio holder has just been
    /// given its default of 1.0, a defined non-spiral method is classified as ArcRatio here.
    /// </summary>
    public ArcToElementRuleController() : base()
      {
      InitializeNullEntries();
      SetEntries1();
      }

    /// <summary>
    /// The try/finally makes InitializeNullEntries fill every gap even when copying from the rule
    /// throws; the exception still propagates and SetPassiveEntries is skipped. SetEntries1 runs
    /// before those defaults, so m_backRadiusRatio is non-null only when the rule has its own
    /// ratio. That lets an existing ArcRatio rule be told apart from a CircularArc one.
    /// </summary>
    public ArcToElementRuleController(IObjectTracker objectSpace, ArcToElementRule arcToElementRule, Bentley.RalmeNo.LinearGeometry.SpiralType defaultSpiralType)
      : base(objectSpace, arcToElementRule, defaultSpiralType)
      {
      try
        {
        // Uses the rule's own 2D space as the geometric space before any entries are copied.
        SetGeometricSpace(arcToElementRule.TargetTwoDSpace);
        SetEntries();
        SetEntries1();
        // Stores the rule's back element. UpdateRule returns early without it, and
        // UpdatePassiveEntries reads its BaseGeometry to find a back arc radius.
        this.m_backElement = arcToElementRule.BackElement;
        }
      finally
        {
        InitializeNullEntries();
        }
      SetPassiveEntries();
      }

    /// <summary>
    /// Order matters: the plan space is set as geometric space before its constrained point factory
    /// is taken. That factory and LinearEntity2dFactory are what UpdateRule hands to each newly
    /// built rule.
    /// </summary>
    public void Install(IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace, ILinearEntity2dFactory factory)
      {
      InstallInternal(objectSpace, civilModel);
      SetLinearEntity2dFactory(factory);
      SetGeometricSpace(planSpace);
      m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory();
      }

    /// <summary>
    /// The new radius is read from the m_radius holder rather than from the argument, so the caller
    /// is expected to have written the holder already. The holder is attached only when the rule
    /// has no radius yet; a rule with a radius keeps its own entry.
    /// </summary>
    public void SetRadiusValue(RadiusEntry val)
      {
      if (null == this.CurrentRule.Radius)
        {
        this.CurrentRule.SetRadius(this.m_radius.Entry);
        }
      // The condition checks the rule's ratio, but the product uses the controller's holders. For
      // example, a radius of 400 with a DecimalRatio of 1.5 sets the back transition radius to
      // 600.
      if (null != CurrentRule.BackRadiusRatio)
        {
        CurrentRule.BackTransitionRadius.Value = this.m_radius.Entry.Value * this.m_backRadiusRatio.Entry.Value.DecimalRatio;
        }
      }

    /// <summary>
    /// Maps -1 to Right and 1 to Left. Any other value leaves the current hand unchanged, but the
    /// hand entry is still pushed into the rule.
    /// </summary>
    public void SetHandValue(int val)
      {
      if (val == -1)
        {
        m_hand.Entry.Value = Hand.Right;
        }
      else if (val == 1)
        {
        m_hand.Entry.Value = Hand.Left;
        }
      CurrentRule.SetHand(m_hand.Entry);
      }

    public void SetBackOffsetValue(OffsetEntry val)
      {
      }

    /// <summary>
    /// Attaches the controller's through point entry only if the rule has none. Afterwards the rule
    /// and the holder work on the same entry object, so a rule that already has one is left as it
    /// is.
    /// </summary>
    public void SetThruPoint()
      {
      if (null == CurrentRule.ThruPoint)
        {
        CurrentRule.SetThroughPoint(m_thruPoint.Entry);
        }
      }

    /// <summary>
    /// As with the through point, the end direction entry is attached only when the rule lacks one,
    /// and the argument is not read.
    /// </summary>
    public void SetEndDirectionValue(DirectionEntry value)
      {
      if (null == this.CurrentRule.EndDirection)
        {
        this.CurrentRule.SetEndDirection(this.m_endDirection.Entry);
        }
      }

    /// <summary>
    /// Gives the rule the controller's end point entry only if it has none yet.
    /// </summary>
    public void SetEndPoint()
      {
      if (null == this.CurrentRule.EndPoint)
        {
        this.CurrentRule.SetEndPoint(this.m_endPoint.Entry);
        }
      }

    /// <summary>
    /// With no back element or no rule there is nothing to check, so a double spiral is allowed. A
    /// complex back element must pass ArcByElementRule's DoubleSpiral consumption test, a circular
    /// arc always passes, and any other element type is refused.
    /// </summary>
    public bool IsDoubleSpiralBasedTransitionAllowed
      {
      get
        {
        if (null == BackElement)
          {
          return true;
          }

        if (null == this.CurrentRule)
          {
          return true;
          }
        Bentley.RalmeNo.LinearGeometry.LinearElement backLinearEl = this.CurrentRule.BackLinearElement;
        if (backLinearEl is Bentley.RalmeNo.LinearGeometry.LinearComplex)
          {
          return ArcByElementRule.CanBeConsumedAsRefElement(ArcTransitionCurveAllowedGeometry.DoubleSpiral, backLinearEl);
          }
        else if (backLinearEl is Bentley.RalmeNo.LinearGeometry.CircularArc)
          {
          return true;
          }
        return false;
        }
      }

    /// <summary>
    /// Maps an integer choice to a taper definition: 1 uses length and ratio, 2 length and offset,
    /// 3 offset and ratio, and any other value an empty definition. The entries are taken from the
    /// controller's holders.
    /// </summary>
    public void SetBackTaperDefinitionMethod(int value)
      {
      TaperDefinition taperDef;
      switch (value)
        {
          case 2:
            taperDef = new TaperDefinition(m_backTaperLength.Entry, m_backTaperOffset.Entry); break;
          case 1:
            taperDef = new TaperDefinition(m_backTaperLength.Entry, m_backTaperRatio.Entry); break;
          case 3:
            taperDef = new TaperDefinition(m_backTaperOffset.Entry, m_backTaperRatio.Entry); break;
          default:
            taperDef = new TaperDefinition(); break;
        }
      CurrentRule.SetBackTaperDefinition(taperDef);
      }

    /// <summary>
    /// The taper is rebuilt only when the rule's current taper method equals the tested value. For
    /// other methods only SetPassiveEntries runs, which recomputes the passive taper values from
    /// the rule.
    /// </summary>
    public void SetBackTaperLengthValue(DistanceEntry val)
      {
      if (CurrentRule.BackTaperDefinitionMethod.Value == TaperDefinitionMethod.OffsetRatio)
        {
        TaperDefinition taperDef = new TaperDefinition(m_backTaperLength.Entry, m_backTaperOffset.Entry);
        CurrentRule.SetBackTaperDefinition(taperDef);
        }
      SetPassiveEntries();
      }

    /// <summary>
    /// Same pattern as the length setter: the taper is rebuilt for one method value only, then
    /// passive entries are refreshed.
    /// </summary>
    public void SetBackTaperOffsetValue(SignedDistanceEntry val)
      {
      if (CurrentRule.BackTaperDefinitionMethod.Value == TaperDefinitionMethod.LengthRatio)
        {
        TaperDefinition taperDef = new TaperDefinition(m_backTaperLength.Entry, m_backTaperOffset.Entry);
        CurrentRule.SetBackTaperDefinition(taperDef);
        }
      SetPassiveEntries();
      }

    /// <summary>
    /// Same pattern for the ratio: conditional rebuild, then refresh.
    /// </summary>
    public void SetBackTaperRatioValue(RatioEntry val)
      {
      if (CurrentRule.BackTaperDefinitionMethod.Value == TaperDefinitionMethod.LengthOffset)
        {
        TaperDefinition taperDef = new TaperDefinition(m_backTaperLength.Entry, m_backTaperRatio.Entry);
        CurrentRule.SetBackTaperDefinition(taperDef);
        }
      SetPassiveEntries();
      }

    /// <summary>
    /// Maps an integer choice to the back transition definition. The values are 1 SpiralLength, 2
    /// SpiralParameter, 3 SpiralRL, 4 SpiralDeflection, 5 SpiralDeltaR, 6 CurveLength, 7
    /// CurveDeflection and 8 CurveDeltaR; any other value gives an empty definition. Spiral cases
    /// pair the entry with the back spiral type, and curve cases pair it with
    /// m_backTransitionRadius.
    /// </summary>
    public void SetBackTransitionDefinitionMethod(int value)
      {
      TransitionDefinition transitionDef;
      // Starts as an empty definition. Only a spiral case replaces it, and only when an
      // ahead-spiral method is selected; the ahead definition then uses the same method as the
      // back spiral. Curve and default cases keep it empty, and it is still sent to the rule
      // below.
      TransitionDefinition transAheadSpiralDef = new TransitionDefinition();
      // One spiral type, from the base class, is used for both the back spiral and the ahead
      // spiral.
      Bentley.RalmeNo.LinearGeometry.SpiralType spiralType = GetBackSpiralType();
      switch (value)
        {
          case 4:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, BackTransitionSpiralDeflection.Entry, spiralType);
            if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
              {
              transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionAheadSpiralDeflection.Entry, spiralType);
              }
            break;
          case 5:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, BackTransitionSpiralDeltaR.Entry, spiralType);
            if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
              {
              transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionAheadSpiralDeltaR.Entry, spiralType);
              }
            break;
          case 1:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, BackTransitionSpiralLength.Entry, spiralType);
            if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
              {
              transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionAheadSpiralLength.Entry, spiralType);
              }
            break;
          case 2:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, BackTransitionSpiralParameter.Entry, spiralType);
            if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
              {
              transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionAheadSpiralParameter.Entry, spiralType);
              }
            break;
          case 3:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, BackTransitionSpiralRL.Entry, spiralType);
            if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
              {
              transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionAheadSpiralRL.Entry, spiralType);
              }
            break;
          case 7:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry);
            break;
          case 8:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
            break;
          case 6:
            transitionDef = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry);
            break;
          default:
            transitionDef = new TransitionDefinition(); break;
        }
      CurrentRule.SetBackTransitionDefinition(transitionDef);
      if (null != transAheadSpiralDef)
        {
        // Passes the ahead definition together with the current intermediate element length, so
        // both parts of a double spiral are set in one call.
        CurrentRule.SetBackTransitionAheadTransitionDefinition(transAheadSpiralDef, BackTransitionIntermediateElementLength.Entry);
        }
      }

    /// <summary>
    /// Each ahead-spiral setter rebuilds the ahead definition using its own method, whatever ahead
    /// method is currently selected. It reads the value from the holder, not the argument, re-sends
    /// the intermediate length, and then refreshes the passive entries.
    /// </summary>
    public void SetBackTransitionAheadSpiralLengthValue(DistanceEntry val)
      {
      TransitionDefinition transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionAheadSpiralLength.Entry, this.GetBackSpiralType());
      CurrentRule.SetBackTransitionAheadTransitionDefinition(transAheadSpiralDef, BackTransitionIntermediateElementLength.Entry);
      SetPassiveEntries();
      }

    public void SetBackTransitionAheadSpiralParameterValue(DoubleEntry val)
      {
      TransitionDefinition transAheadSpiralDef;
      transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionAheadSpiralParameter.Entry, GetBackSpiralType());
      CurrentRule.SetBackTransitionAheadTransitionDefinition(transAheadSpiralDef, BackTransitionIntermediateElementLength.Entry);
      SetPassiveEntries();
      }

    public void SetBackTransitionAheadSpiralRLValue(DoubleEntry val)
      {
      TransitionDefinition transAheadSpiralDef;
      transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionAheadSpiralRL.Entry, GetBackSpiralType());
      CurrentRule.SetBackTransitionAheadTransitionDefinition(transAheadSpiralDef, BackTransitionIntermediateElementLength.Entry);
      SetPassiveEntries();
      }

    public void SetBackTransitionAheadSpiralDeflectionValue(AngleEntry val)
      {
      TransitionDefinition transAheadSpiralDef;
      transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionAheadSpiralDeflection.Entry, GetBackSpiralType());
      CurrentRule.SetBackTransitionAheadTransitionDefinition(transAheadSpiralDef, BackTransitionIntermediateElementLength.Entry);
      SetPassiveEntries();
      }

    public void SetBackTransitionAheadSpiralDeltaRValue(DistanceEntry val)
      {
      TransitionDefinition transAheadSpiralDef;
      transAheadSpiralDef = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionAheadSpiralDeltaR.Entry, GetBackSpiralType());
      CurrentRule.SetBackTransitionAheadTransitionDefinition(transAheadSpiralDef, BackTransitionIntermediateElementLength.Entry);
      SetPassiveEntries();
      }

    public void SetBackTransitionRadiusValue(RadiusEntry val)
      {
      }

    /// <summary>
    /// The curve setters rebuild the whole back definition with their method, pairing the holder's
    /// value with m_backTransitionRadius, and then refresh the passive entries.
    /// </summary>
    public void SetBackTransitionCurveLengthValue(DistanceEntry val)
      {
      TransitionDefinition transitionDef = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry);
      CurrentRule.SetBackTransitionDefinition(transitionDef);
      SetPassiveEntries();
      }

    public void SetBackTransitionCurveDeflectionValue(AngleEntry val)
      {
      TransitionDefinition transitionDef = new TransitionDefinition(TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry);
      CurrentRule.SetBackTransitionDefinition(transitionDef);
      SetPassiveEntries();
      }

    public void SetBackTransitionCurveDeltaRValue(DistanceEntry val)
      {
      TransitionDefinition transitionDef = new TransitionDefinition(TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
      CurrentRule.SetBackTransitionDefinition(transitionDef);
      SetPassiveEntries();
      }

    /// <summary>
    /// The ratio is attached first, then the back transition radius is computed as radius times
    /// DecimalRatio, and finally the radius entry is re-attached. No passive refresh follows here.
    /// </summary>
    public void SetBackRadiusRatioValue(NaturalRatioEntry val)
      {
      CurrentRule.SetBackRadiusRatio(m_backRadiusRatio.Entry);
      CurrentRule.BackTransitionRadius.Value = m_radius.Entry.Value * m_backRadiusRatio.Entry.Value.DecimalRatio;
      CurrentRule.SetRadius(m_radius.Entry);

      }

    /// <summary>
    /// Unlike the other setters, this one stores the argument itself into the holder before handing
    /// it to the rule. Holder and rule therefore hold the same entry.
    /// </summary>
    public void SetBackTransitioIntermediateElementValue(DistanceEntry val)
      {
      m_backTransitionIntermediateElementLength.Entry = val;
      CurrentRule.SetBackTransitionIntermediateElementLength(val);
      SetPassiveEntries();
      }

    /// <summary>
    /// The flag takes the assigned value. UpdateRule clears it after it has built a new rule.
    /// </summary>
    public bool ForceNewRuleOnUpdate
      {
      set
        {
        m_forceNewRuleOnUpdate = value;
        }
      }
    #region SetTruncateOptionValue

    /// <summary>
    /// SetTruncateOption converts the chosen option, and only the holder is updated. UpdateRule
    /// hands m_truncateOption.Entry to rules it builds; an existing rule is not touched here.
    /// </summary>
    public void SetTruncateOptionValue(IObjectTracker objectSpace, ElementExtendOrTrimElementOption val)
      {
      m_truncateOption.Entry.Value = SetTruncateOption(objectSpace, val);
      }
    #endregion

    #region UpdateSwitchableEntries

    /// <summary>
    /// Chooses at most one driving value in priority order: an active Radius, else an active
    /// EndDirection, else a through point when the rule has none. The chosen value is attached to
    /// the rule; radius and end direction are attached whenever they are active.
    /// </summary>
    public void UpdateSwitchableEntries()
      {
      bool switchRadius = false;
      bool switchThroughPoint = false;
      bool switchEndDirection = false;
      // Starts true, so the end point entry is attached to the rule on every call, whichever
      // branch runs below.
      bool switchEndPoint = true;
      if (Radius.IsPassive == false)
        {
        switchRadius = true;
        switchEndPoint = true;
        }
      else if (EndDirection.IsPassive == false)
        {
        switchEndDirection = true;
        switchEndPoint = true;
        }
      else if (null == this.CurrentRule.ThruPoint)
        {
        switchThroughPoint = true;
        }

      if (switchRadius || switchThroughPoint || switchEndDirection || switchEndPoint)
        {
        if (switchRadius)
          {
          this.CurrentRule.SetRadius(this.Radius.Entry);
          }
        if (switchThroughPoint)
          {
          this.CurrentRule.SetThroughPoint(this.ThruPoint.Entry);
          }
        if (switchEndDirection)
          {
          this.CurrentRule.SetEndDirection(this.EndDirection.Entry);
          }
        if (switchEndPoint)
          {
          this.CurrentRule.SetEndPoint(this.EndPoint.Entry);
          }
        }
      }
    #endregion
    public void SetEndPointConstraint(ConstructionConstraint pointConstraint)
      {
      m_endPointConstraint = pointConstraint;
      }

    /// <summary>
    /// When no constraint has been set, Point is reported, so callers can treat null as an
    /// unconstrained point.
    /// </summary>
    public ConstructionConstraintMethod EndPointConstraintMethod
      {
      get
        {
        if (m_endPointConstraint == null)
          {
          return ConstructionConstraintMethod.Point;
          }
        return m_endPointConstraint.Method;
        }
      }

    /// <summary>
    /// With no stored constraint, a new empty ConstructionConstraint is returned on each call and
    /// is not stored, so changes made to it are not kept.
    /// </summary>
    public ConstructionConstraint EndPointConstraint
      {
      get
        {
        if (m_endPointConstraint == null)
          {
          return new ConstructionConstraint();
          }
        return m_endPointConstraint;
        }
      }

    public void SetThruPointConstraint(ConstructionConstraint pointConstraint)
      {
      m_thruPointConstraint = pointConstraint;
      }

    /// <summary>
    /// Same defaulting for the through point: Point when no constraint is stored.
    /// </summary>
    public ConstructionConstraintMethod ThruPointConstraintMethod
      {
      get
        {
        if (m_thruPointConstraint == null)
          {
          return ConstructionConstraintMethod.Point;
          }
        return m_thruPointConstraint.Method;
        }
      }

    /// <summary>
    /// A fresh empty constraint is returned each time none is stored.
    /// </summary>
    public ConstructionConstraint ThruPointConstraint
      {
      get
        {
        if (m_thruPointConstraint == null)
          {
          return new ConstructionConstraint();
          }
        return m_thruPointConstraint;
        }
      }

    #region UpdateRule

    /// <summary>
    /// Turns the holders into definitions and applies them to the rule. The transition method is
    /// first derived from the geometry selections. A new rule is built when none exists or a
    /// rebuild is forced; otherwise the current rule gets new definitions and synchronised
    /// selections.
    /// </summary>
    public override void UpdateRule()
      {
      // Without a back element no arc can be attached, so the call returns and the current rule is
      // left unchanged.
      if (null == BackElement)
        {
        return;
        }
      // Overwrites the base method holder with the method derived from the geometry type and
      // sub-choice. For example, geometry Spiral with sub-choice Parameter gives SpiralParameter.
      BackTransitionDefinitionMethod.Entry.Value = GetBackTransitionDefinitionMethod();

      TaperDefinition taperDef = GetTaperDefinition(BackTaperDefinitionMethod.Entry.Value, BackTaperLength.Entry, BackTaperRatio.Entry, BackTaperOffset.Entry);
      TransitionDefinition backTransitionDef;
      TransitionDefinition backTransitionAheadSpiralDef = null;
      DistanceEntry backIntermediateElementDistance = null;
      // None and the curve methods take the curve branch; GetCurveTransitionDefinition returns an
      // empty definition for None.
      if (!IsSpiralBasedTransition(BackTransitionDefinitionMethod.Entry.Value))
        {
        backTransitionDef = GetCurveTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, BackTransitionCurveLength.Entry, BackTransitionCurveDeflection.Entry, BackTransitionCurveDeltaR.Entry, BackTransitionRadius.Entry);
        }
      else
        {
        backTransitionDef = GetSpiralTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, BackTransitionSpiralLength.Entry, BackTransitionSpiralParameter.Entry, BackTransitionSpiralDeflection.Entry, BackTransitionSpiralDeltaR.Entry, BackTransitionSpiralRL.Entry);
        // An ahead spiral is built only when DoubleSpiral is selected and the back element allows
        // it. Otherwise the intermediate distance stays null.
        if (IsDoubleSpiralBasedTransition())
          {
          // The ahead spiral uses the same method as the back spiral, read from the ahead holders.
          // For example, SpiralLength picks BackTransitionAheadSpiralLength.
          backTransitionAheadSpiralDef = GetSpiralTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, BackTransitionAheadSpiralLength.Entry, BackTransitionAheadSpiralParameter.Entry, BackTransitionAheadSpiralDeflection.Entry, BackTransitionAheadSpiralDeltaR.Entry, BackTransitionAheadSpiralRL.Entry);
          backIntermediateElementDistance = BackTransitionIntermediateElementLength.Entry;
          }
        }

      // Replaces a missing ahead definition with an empty one, so both the constructors and
      // SetBackTransitionAheadTransitionDefinition receive a non-null object.
      if (null == backTransitionAheadSpiralDef)
        {
        backTransitionAheadSpiralDef = new TransitionDefinition();
        }
      // A new rule is driven by Radius if it is active, else by EndDirection if that is active,
      // else by ThruPoint. In each case the ArcRatio geometry uses the constructor taking
      // BackRadiusRatio, and other geometries use the one taking the intermediate distance and
      // ahead spiral definition.
      if (null == CurrentRule || true == m_forceNewRuleOnUpdate)
        {
        if (false == Radius.IsPassive)
          {
          if (BackTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.ArcRatio) //ARC_RATIO
            {
            CurrentRule = new ArcToElementRule(CivilModel, Radius.Entry, EndPoint.Entry, BackElement, BackOffset.Entry,
            taperDef, backTransitionDef, BackRadiusRatio.Entry, m_hand.Entry, m_reverseSolution.Entry, m_isMajor.Entry, m_truncateOption.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
            }
          else
            {
            CurrentRule = new ArcToElementRule(CivilModel, Radius.Entry, EndPoint.Entry, BackElement, BackOffset.Entry,
            taperDef, backTransitionDef, backIntermediateElementDistance, backTransitionAheadSpiralDef, m_hand.Entry, m_reverseSolution.Entry, m_isMajor.Entry, m_truncateOption.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
            }
          }
        else if (false == EndDirection.IsPassive)
          {
          if (BackTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.ArcRatio) //ARC_RATIO
            {
            // Before an ArcRatio rule is built from an end direction, the back transition
            // definition's radius entry is set to the fixed value 1000.0. The radius-driven
            // ArcRatio branch above does not do this.
            backTransitionDef.RadiusEntry.Value = 1000.0;
            CurrentRule = new ArcToElementRule(CivilModel, EndDirection.Entry, EndPoint.Entry, BackElement, BackOffset.Entry,
              taperDef, backTransitionDef, BackRadiusRatio.Entry, m_hand.Entry, m_reverseSolution.Entry, m_isMajor.Entry, m_truncateOption.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
            }
          else
            {
            CurrentRule = new ArcToElementRule(CivilModel, EndDirection.Entry, EndPoint.Entry, BackElement, BackOffset.Entry,
           taperDef, backTransitionDef, backIntermediateElementDistance, backTransitionAheadSpiralDef, m_hand.Entry, m_reverseSolution.Entry, m_isMajor.Entry, m_truncateOption.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
            }
          }
        else
          {
          if (BackTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.ArcRatio) //ARC_RATIO
            {
            // The through-point ArcRatio branch writes the same fixed radius value into the
            // definition before construction.
            backTransitionDef.RadiusEntry.Value = 1000.0;
            CurrentRule = new ArcToElementRule(CivilModel, ThruPoint.Entry, EndPoint.Entry, BackElement, BackOffset.Entry,
           taperDef, backTransitionDef, BackRadiusRatio.Entry, m_hand.Entry, m_reverseSolution.Entry, m_isMajor.Entry, m_truncateOption.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
            }
          else
            {
            CurrentRule = new ArcToElementRule(CivilModel, ThruPoint.Entry, EndPoint.Entry, BackElement, BackOffset.Entry,
           taperDef, backTransitionDef, backIntermediateElementDistance, backTransitionAheadSpiralDef, m_hand.Entry, m_reverseSolution.Entry, m_isMajor.Entry, m_truncateOption.Entry, LinearEntity2dFactory, m_constrainedPointFactory);
            }
          }
        if (null != CurrentRule)
          {
          // A newly built rule gets the back snap point, taken from the base class and only if it
          // is valid.
          CurrentRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
          }
        // Cleared here so that a single forced rebuild does not repeat on the next update.
        m_forceNewRuleOnUpdate = false;
        }
      else
        {
        // Existing rule: the definitions are replaced first and UpdateSwitchableEntries attaches
        // the driving entries. The through point's coordinates are passed as the near point even
        // when the through point is not the driving value.
        ArcToElementRule arcToElementRule = CurrentRule;
        arcToElementRule.SetBackTaperDefinition(taperDef);
        arcToElementRule.SetBackTransitionDefinition(backTransitionDef);
        arcToElementRule.SetBackTransitionAheadTransitionDefinition(backTransitionAheadSpiralDef, backIntermediateElementDistance);
        arcToElementRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);

        UpdateSwitchableEntries();
        arcToElementRule.SetNearPoint(ThruPoint.Entry.PointElement.Coordinates);
        // Copies the selections into the rule's own entries by value; the holders themselves are
        // not attached.
        arcToElementRule.IsMajor.Value = this.IsMajor.Entry.Value;
        arcToElementRule.Hand.Value = this.Handd.Entry.Value;
        arcToElementRule.SolutionSelection.Value = this.ReversSolution.Entry.Value;
        }
      }
    #endregion

    #region private Methodds
    /// <summary>
    /// Builds the option holders that drive GetBackTransitionDefinitionMethod. None yields None in
    /// both geometry selections. A spiral method yields DoubleSpiral when the rule has a defined
    /// ahead spiral, otherwise Spiral. A curve method yields ArcRatio when the ratio holder exists,
    /// otherwise CircularArc.
    /// </summary>
    private void SetEntries1()
      {
      ArcTransitionCurveAllowedGeometry backtransitionGeometryType = ArcTransitionCurveAllowedGeometry.None;
      FilletTransitionGeometry backtransitionGeometry = FilletTransitionGeometry.None;
      if (BackTransitionDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
        {
        if (IsSpiralBasedTransition(this.BackTransitionDefinitionMethod.Entry.Value))
          {
          if (null != this.CurrentRule && this.CurrentRule.GetBackTransitionAheadSpiralDefinition().IsDefined)
            {
            backtransitionGeometryType = ArcTransitionCurveAllowedGeometry.DoubleSpiral;
            }
          else
            {
            backtransitionGeometryType = ArcTransitionCurveAllowedGeometry.Spiral;
            }
          // The no-double-spiral selection records Spiral for both single and double spirals.
          backtransitionGeometry = FilletTransitionGeometry.Spiral;
          }
        else if (null != this.BackRadiusRatio)
          {
          backtransitionGeometryType = ArcTransitionCurveAllowedGeometry.ArcRatio;
          backtransitionGeometry = FilletTransitionGeometry.ArcRatio;
          }
        else
          {
          backtransitionGeometryType = ArcTransitionCurveAllowedGeometry.CircularArc;
          backtransitionGeometry = FilletTransitionGeometry.CircularArc;
          }
        }
      // All the option holders built here are marked active, because they are user choices and not
      // values computed from geometry.
      m_backTransitionGeometryType = new OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>>(new OptionEntry<ArcTransitionCurveAllowedGeometry>(backtransitionGeometryType));
      m_backTransitionGeometryType.IsPassive = false;
      m_backTransitionGeometryTypeNoDoubleSpiral = new OptionEntryHolder<OptionEntry<FilletTransitionGeometry>>(new OptionEntry<FilletTransitionGeometry>(backtransitionGeometry));
      m_backTransitionGeometryTypeNoDoubleSpiral.IsPassive = false;
      // For a spiral method the sub-choices mirror it; for other methods both default to Length
      // through the Get...TransitionGeometry helpers.
      m_backSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>>(new OptionEntry<SpiralTransitionDefinition>(GetSpiralTransitionGeometry(this.BackTransitionDefinitionMethod.Entry.Value)));
      m_backSpiralTransitionDefinition.IsPassive = false;
      m_backCurveTransitionDefinition = new OptionEntryHolder<OptionEntry<CurveTransitionDefinition>>(new OptionEntry<CurveTransitionDefinition>(GetCurveTransitionGeometry(this.BackTransitionDefinitionMethod.Entry.Value)));
      m_backCurveTransitionDefinition.IsPassive = false;
      m_isMajor = new BoolEntryHolder(new BoolEntry(false));
      m_isMajor.IsPassive = false;

      }

    /// <summary>
    /// Copies the rule's state into the holders. CurrentRule must be set, because it is
    /// dereferenced throughout. Optional items that the rule lacks are left null for
    /// InitializeNullEntries to fill afterwards.
    /// </summary>
    private void SetEntries()
      {
      // The three definitions are read once up front; the switches below pick their entries apart
      // according to each method.
      TaperDefinition taperDefEntry = CurrentRule.GetBackTaperDefinition();
      TransitionDefinition backTransitionDefEntry = CurrentRule.GetBackTransitionDefinition();
      TransitionDefinition backTransitionAheadSpiralDefEntry = CurrentRule.GetBackTransitionAheadSpiralDefinition();

      // The reverse solution holder wraps the rule's own SolutionSelection entry; no ShallowCopy
      // is made, unlike the radius and direction below.
      m_reverseSolution = new OptionEntryHolder<OptionEntry<ReverseSolution>>(CurrentRule.SolutionSelection);

      // Radius, end direction and the two points are shallow-copied only if present. An absent
      // radius or direction is later rebuilt from the rule's GetRadius or GetEndDirection values.
      if (null != CurrentRule.Radius)
        {
        m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)CurrentRule.Radius.ShallowCopy());
        }

      if (null != CurrentRule.EndDirection)
        {
        m_endDirection = new EntryHolder<DirectionEntry>((DirectionEntry)CurrentRule.EndDirection.ShallowCopy());
        }

      if (null != CurrentRule.ThruPoint)
        {
        m_thruPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.ThruPoint, this);
        }
      if (null != CurrentRule.EndPoint)
        {
        m_endPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.EndPoint, this);
        }


      m_backOffset = new EntryHolder<OffsetEntry>((OffsetEntry)CurrentRule.BackOffset.ShallowCopy());

      if (null != CurrentRule.BackTaperDefinitionMethod)
        {
        m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(CurrentRule.BackTaperDefinitionMethod);
        }
      else
        {
        m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));
        }

      // Only the two entries used by the taper method are copied. For LengthOffset, Entry1 is the
      // length and Entry2 the signed offset; a None method copies nothing.
      if (null != taperDefEntry)
        {
        switch (m_backTaperDefinitionMethod.Entry.Value)
          {
          case TaperDefinitionMethod.LengthOffset:
            m_backTaperLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)taperDefEntry.Entry1).ShallowCopy());
            m_backTaperOffset = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)((SignedDistanceEntry)taperDefEntry.Entry2).ShallowCopy());
            break;
          case TaperDefinitionMethod.LengthRatio:
            m_backTaperLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)taperDefEntry.Entry1).ShallowCopy());
            m_backTaperRatio = new EntryHolder<RatioEntry>((RatioEntry)((RatioEntry)taperDefEntry.Entry2).ShallowCopy());
            break;
          case TaperDefinitionMethod.OffsetRatio:
            m_backTaperOffset = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)((SignedDistanceEntry)taperDefEntry.Entry1).ShallowCopy());
            m_backTaperRatio = new EntryHolder<RatioEntry>((RatioEntry)((RatioEntry)taperDefEntry.Entry2).ShallowCopy());
            break;
          }
        }

      if (null != CurrentRule.BackTransitionDefinitionMethod)
        {
        BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.BackTransitionDefinitionMethod);
        }
      else
        {
        BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
        }

      // Only the entry for the active method is copied. Curve methods also copy the definition's
      // RadiusEntry into m_backTransitionRadius; spiral methods fill the base class holders.
      if (null != backTransitionDefEntry)
        {
        switch (BackTransitionDefinitionMethod.Entry.Value)
          {
          case TransitionDefinitionMethod.SpiralLength:
            this.BackTransitionSpiralLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralParameter:
            this.BackTransitionSpiralParameter = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralRL:
            this.BackTransitionSpiralRL = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralDeflection:
            this.BackTransitionSpiralDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)backTransitionDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralDeltaR:
            this.BackTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.CurveLength:
            m_backTransitionCurveLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefEntry.Entry).ShallowCopy());
            m_backTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)backTransitionDefEntry.RadiusEntry.ShallowCopy());
            break;
          case TransitionDefinitionMethod.CurveDeflection:
            m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)backTransitionDefEntry.Entry).ShallowCopy());
            m_backTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)backTransitionDefEntry.RadiusEntry.ShallowCopy());
            break;
          case TransitionDefinitionMethod.CurveDeltaR:
            m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionDefEntry.Entry).ShallowCopy());
            m_backTransitionRadius = new EntryHolder<RadiusEntry>((RadiusEntry)backTransitionDefEntry.RadiusEntry.ShallowCopy());
            break;
          }
        }

      // The ahead-spiral method holder is seeded from the rule's back transition method, not from
      // the ahead definition, so both holders start on the same method.
      if (null != CurrentRule.BackTransitionDefinitionMethod)
        {
        m_backTransitionAheadSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.BackTransitionDefinitionMethod);
        }
      else
        {
        m_backTransitionAheadSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
        }

      // The ahead entries, by contrast, are chosen by the ahead definition's own DefinitionMethod;
      // curve or None methods copy nothing.
      if (null != backTransitionAheadSpiralDefEntry)
        {
        switch (backTransitionAheadSpiralDefEntry.DefinitionMethod)
          {
          case TransitionDefinitionMethod.SpiralLength:
            this.m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionAheadSpiralDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralParameter:
            this.m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionAheadSpiralDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralRL:
            this.m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>((DoubleEntry)((DoubleEntry)backTransitionAheadSpiralDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralDeflection:
            this.m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>((AngleEntry)((AngleEntry)backTransitionAheadSpiralDefEntry.Entry).ShallowCopy());
            break;
          case TransitionDefinitionMethod.SpiralDeltaR:
            this.m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)((DistanceEntry)backTransitionAheadSpiralDefEntry.Entry).ShallowCopy());
            break;
          }
        }

      // The ratio holder wraps the rule's entry without a ShallowCopy. When the rule has no ratio
      // the field stays null, which SetEntries1 uses to tell ArcRatio from CircularArc.
      if (CurrentRule.BackRadiusRatio != null)
        {
        this.m_backRadiusRatio = new EntryHolder<NaturalRatioEntry>(CurrentRule.BackRadiusRatio);
        }
      if (null != CurrentRule.TruncateOption)
        this.m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(CurrentRule.TruncateOption);
      }

    #region GetBackTransitionDefinitionMethod
    /// <summary>
    /// Maps the two UI selections to one TransitionDefinitionMethod. Spiral and DoubleSpiral read
    /// the spiral sub-choice; CircularArc and ArcRatio read the curve sub-choice. A None geometry,
    /// or a sub-choice value not listed, falls through to None.
    /// </summary>
    private TransitionDefinitionMethod GetBackTransitionDefinitionMethod()
      {
      if (m_backTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.Spiral || m_backTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.DoubleSpiral)
        {
        switch (m_backSpiralTransitionDefinition.Entry.Value)
          {
          case SpiralTransitionDefinition.Length:
            return TransitionDefinitionMethod.SpiralLength;
          case SpiralTransitionDefinition.Parameter:
            return TransitionDefinitionMethod.SpiralParameter;
          case SpiralTransitionDefinition.DeltaR:
            return TransitionDefinitionMethod.SpiralDeltaR;
          case SpiralTransitionDefinition.Deflection:
            return TransitionDefinitionMethod.SpiralDeflection;
          case SpiralTransitionDefinition.RL:
            return TransitionDefinitionMethod.SpiralRL;
          }
        }
      else if (m_backTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.CircularArc)
        {
        switch (m_backCurveTransitionDefinition.Entry.Value)
          {
          case CurveTransitionDefinition.Length:
            return TransitionDefinitionMethod.CurveLength;
          case CurveTransitionDefinition.DeltaR:
            return TransitionDefinitionMethod.CurveDeltaR;
          case CurveTransitionDefinition.Deflection:
            return TransitionDefinitionMethod.CurveDeflection;
          default:
            break;
          }
        }
      else if (m_backTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.ArcRatio)
        {
        switch (m_backCurveTransitionDefinition.Entry.Value)
          {
          case CurveTransitionDefinition.DeltaR:
            return TransitionDefinitionMethod.CurveDeltaR;
          case CurveTransitionDefinition.Deflection:
            return TransitionDefinitionMethod.CurveDeflection;
          case CurveTransitionDefinition.Length:
            return TransitionDefinitionMethod.CurveLength;

          }
        }

      return TransitionDefinitionMethod.None;
      }
    #endregion

    #region GetFilletTransitionGeometry
    /// <summary>
    /// None maps to None, the three curve methods map to CircularArc, and every other value, the
    /// spiral methods included, maps to Spiral.
    /// </summary>
    private static ArcTransitionCurveAllowedGeometry GetFilletTransitionGeometry(TransitionDefinitionMethod method)
      {
      if (method == TransitionDefinitionMethod.None)
        {
        return ArcTransitionCurveAllowedGeometry.None;
        }
      else if (method == TransitionDefinitionMethod.CurveDeflection || method == TransitionDefinitionMethod.CurveDeltaR || method == TransitionDefinitionMethod.CurveLength)
        {
        return ArcTransitionCurveAllowedGeometry.CircularArc;
        }
      else
        {
        return ArcTransitionCurveAllowedGeometry.Spiral;
        }
      }
    #endregion

    /// <summary>
    /// Starts at Length, so CurveLength, None and any spiral method all give Length; only the
    /// deflection and delta-R methods change it.
    /// </summary>
    private CurveTransitionDefinition GetCurveTransitionGeometry(TransitionDefinitionMethod method)
      {
      CurveTransitionDefinition curveDef = CurveTransitionDefinition.Length;
      switch (method)
        {
          case TransitionDefinitionMethod.CurveDeflection:
            curveDef = CurveTransitionDefinition.Deflection;
            break;
          case TransitionDefinitionMethod.CurveDeltaR:
            curveDef = CurveTransitionDefinition.DeltaR;
            break;
        }
      return curveDef;
      }

    /// <summary>
    /// Same defaulting for spirals: any method other than the four listed, SpiralLength included,
    /// gives Length.
    /// </summary>
    private SpiralTransitionDefinition GetSpiralTransitionGeometry(TransitionDefinitionMethod method)
      {
      SpiralTransitionDefinition spiralDef = SpiralTransitionDefinition.Length;
      switch (method)
        {
          case TransitionDefinitionMethod.SpiralParameter:
            spiralDef = SpiralTransitionDefinition.Parameter;
            break;
          case TransitionDefinitionMethod.SpiralDeltaR:
            spiralDef = SpiralTransitionDefinition.DeltaR;
            break;
          case TransitionDefinitionMethod.SpiralDeflection:
            spiralDef = SpiralTransitionDefinition.Deflection;
            break;
          case TransitionDefinitionMethod.SpiralRL:
            spiralDef = SpiralTransitionDefinition.RL;
            break;
        }
      return spiralDef;
      }

    #region InitializeNullEntries

    /// <summary>
    /// Gives every null holder a default value, so later code can dereference holders without
    /// checks. It runs after SetEntries (in the constructor or UpdateEntries) and before
    /// SetPassiveEntries. Holders already filled from a rule are kept.
    /// </summary>
    private void InitializeNullEntries()
      {
      InitializeBaseEntries();

      if (null != CurrentRule)
        {
        TwoDSpace space = CurrentRule.TargetTwoDSpace;
        }
      if (null == m_radius)
        {
        // Without a rule the radius starts at 0.0; with a rule it takes the rule's computed
        // radius, even when the rule is not radius-driven.
        m_radius = new EntryHolder<RadiusEntry>((null != CurrentRule ? new RadiusEntry(CurrentRule.GetRadius()) : new RadiusEntry(0.0)));
        }
      if (null == m_backOffset)
        {
        m_backOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(0.0));
        }
      if (null == m_endDirection)
        {
        m_endDirection = new EntryHolder<DirectionEntry>((null != CurrentRule ? new DirectionEntry(CurrentRule.GetEndDirection()) : new DirectionEntry(0.0)));
        }
      PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
      PointEntryHolder.CreateIfUndefined(ref m_backOffsetPoint, this);
      PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
      if (null == m_reverseSolution)
        {
        m_reverseSolution = new OptionEntryHolder<OptionEntry<ReverseSolution>>(new OptionEntry<ReverseSolution>(ReverseSolution.False));
        }
      if (null == m_backTaperDefinitionMethod)
        {
        m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));
        }
      if (null == m_backTaperLength)
        {
        m_backTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }
      if (null == m_backTaperOffset)
        {
        m_backTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));
        }
      if (null == m_backTaperRatio)
        {
        m_backTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Ratio(0.0)));
        }
      if (null == m_backTransitionAheadSpiralLength)
        {
        m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }
      if (null == BackTransitionIntermediateElementLength)
        {
        m_backTransitionIntermediateElementLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }
      if (null == m_backTransitionAheadSpiralParameter)
        {
        m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
        }
      if (null == m_backTransitionAheadSpiralRL)
        {
        m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
        }
      if (null == m_backTransitionAheadSpiralDeflection)
        {
        m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
        }
      if (null == m_backTransitionAheadSpiralDeltaR)
        {
        m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }
      if (null == m_backTransitionRadius)
        {
        m_backTransitionRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
        }
      if (null == m_backTransitionCurveLength)
        {
        m_backTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }
      if (null == m_backTransitionCurveDeflection)
        {
        m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
        }
      if (null == m_backTransitionCurveDeltaR)
        {
        m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }
      if (null == m_backRadiusRatio)
        {
        // Defaults the ratio to 1.0, so radius times ratio gives the back transition radius equal
        // to the radius. This default also affects SetEntries1 in the parameterless constructor.
        m_backRadiusRatio = new EntryHolder<NaturalRatioEntry>(new NaturalRatioEntry(new Ratio(1.0)));
        }
      if (null == m_hand)
        {
        // Right is the default hand; UpdatePassiveEntries may change it once arc geometry exists.
        m_hand = new OptionEntryHolder<OptionEntry<Hand>>(new OptionEntry<Hand>(Hand.Right));
        }
      if (null == m_truncateOption)
        m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None));
      // These display values are reset to zero on every call, not only when null, because they are
      // recomputed from geometry rather than kept as input.
      m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
      m_arcSweepAngle = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
      m_arcTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
      m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
      m_arcDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
      m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
      m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
      }
    /// <summary>
    /// Clears the input holders so that UpdateEntries can reload them from the rule. The back
    /// offset point, the option holders from SetEntries1 and the display holders are not cleared.
    /// </summary>
    private void NullEntries()
      {
      m_radius = null;
      m_backOffset = null;
      m_endDirection = null;
      m_thruPoint = null;
      m_endPoint = null;
      m_reverseSolution = null;
      m_backTaperDefinitionMethod = null;
      m_backTaperLength = null;
      m_backTaperOffset = null;
      m_backTaperRatio = null;
      m_backTransitionIntermediateElementLength = null;
      m_backTransitionAheadSpiralLength = null;
      m_backTransitionAheadSpiralParameter = null;
      m_backTransitionAheadSpiralRL = null;
      m_backTransitionAheadSpiralDeflection = null;
      m_backTransitionAheadSpiralDeltaR = null;
      m_backTransitionRadius = null;
      m_backTransitionCurveLength = null;
      m_backTransitionCurveDeflection = null;
      m_backTransitionCurveDeltaR = null;
      m_backRadiusRatio = null;
      m_hand = null;
      m_truncateOption = null;
      }
    #endregion

    /// <summary>
    /// Decides which holders are inputs and which are computed. Radius, end direction and through
    /// point are active only when the rule holds them, while offset, end point and reverse solution
    /// are always active. Every taper and curve detail starts passive, and the current methods then
    /// re-activate the ones they use.
    /// </summary>
    protected override void SetPassiveEntries()
      {
      InitializeEntryState();
      m_radius.IsPassive = null == this.CurrentRule.Radius;
      m_endDirection.IsPassive = null == this.CurrentRule.EndDirection;
      m_backOffset.IsPassive = false;
      m_thruPoint.IsPassive = null == this.CurrentRule.ThruPoint;
      m_endPoint.IsPassive = false;
      m_reverseSolution.IsPassive = false;

      m_backTaperLength.IsPassive = true;
      m_backTaperOffset.IsPassive = true;
      m_backTaperRatio.IsPassive = true;
      m_backTransitionIntermediateElementLength.IsPassive = true;
      m_backTransitionAheadSpiralLength.IsPassive = true;
      m_backTransitionAheadSpiralParameter.IsPassive = true;
      m_backTransitionAheadSpiralRL.IsPassive = true;
      m_backTransitionAheadSpiralDeflection.IsPassive = true;
      m_backTransitionAheadSpiralDeltaR.IsPassive = true;
      m_backTransitionRadius.IsPassive = true;
      m_backTransitionCurveLength.IsPassive = true;
      m_backTransitionCurveDeflection.IsPassive = true;
      m_backTransitionCurveDeltaR.IsPassive = true;

      // For example, LengthRatio makes length and ratio inputs, so only the offset stays passive
      // and is recomputed from the taper.
      switch (m_backTaperDefinitionMethod.Entry.Value)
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

      // A curve method activates its own value and the transition radius. Spiral methods change
      // nothing in this switch, so the ahead-spiral and intermediate holders stay passive here.
      switch (BackTransitionDefinitionMethod.Entry.Value)
        {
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
      // Runs last so the recomputation sees the passive flags just set.
      UpdatePassiveEntries();
      }

    /// <summary>
    /// Null when there is no rule; otherwise the rule's target linear entity, whatever its state.
    /// </summary>
    internal LinearEntity2d TargetLinearEntity2d
      {
      get
        {
        if (null == CurrentRule)
          return null;
        return CurrentRule.TargetLinearEntity;
        }
      }

    /// <summary>
    /// Yields base geometry only for a valid target entity. UpdatePassiveEntries uses it to skip
    /// the totals while the rule has no valid solution.
    /// </summary>
    private LinearElement TargetFillet
      {
      get
        {
        if (null == this.CurrentRule || null == this.CurrentRule.TargetLinearEntity || (this.CurrentRule.TargetLinearEntity.State != State.Valid))
          {
          return null;
          }
        return this.CurrentRule.TargetLinearEntity.BaseGeometry;
        }
      }

    #region GetTaperDefinition

    /// <summary>
    /// Builds a taper definition from entries passed by the caller, using the same pairing as
    /// SetPassiveEntries activates. An unlisted method gives an empty definition.
    /// </summary>
    internal TaperDefinition GetTaperDefinition(TaperDefinitionMethod method, DistanceEntry lengthEntry, RatioEntry ratioEntry, SignedDistanceEntry offsetEntry)
      {
      TaperDefinition taperDef;
      switch (method)
        {
        case TaperDefinitionMethod.LengthOffset:
          taperDef = new TaperDefinition(lengthEntry, offsetEntry);
          break;
        case TaperDefinitionMethod.LengthRatio:
          taperDef = new TaperDefinition(lengthEntry, ratioEntry);
          break;
        case TaperDefinitionMethod.OffsetRatio:
          taperDef = new TaperDefinition(offsetEntry, ratioEntry);
          break;
        default:
          taperDef = new TaperDefinition();
          break;
        }
      return taperDef;
      }
    #endregion

    #region GetSpiralTransitionDefinition

    /// <summary>
    /// Picks the one entry that the spiral method uses and wraps it with the back spiral type. A
    /// non-spiral method finds no entry and returns an empty definition instead of throwing.
    /// </summary>
    internal TransitionDefinition GetSpiralTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, DoubleEntry aEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry)
      {
      Bentley.RalmeNo.Model.Entry definition;
      switch (method)
        {
        case TransitionDefinitionMethod.SpiralParameter:
          definition = aEntry;
          break;
        case TransitionDefinitionMethod.SpiralLength:
          definition = lengthEntry;
          break;
        case TransitionDefinitionMethod.SpiralDeflection:
          definition = deflectionEntry;
          break;
        case TransitionDefinitionMethod.SpiralDeltaR:
          definition = deltaREntry;
          break;
        case TransitionDefinitionMethod.SpiralRL:
          definition = RLEntry;
          break;
        default:
          definition = null;
          break;
        }
      if (definition == null)
        {
        return new TransitionDefinition();
        }
      return new TransitionDefinition(method, definition, GetBackSpiralType());
      }
    #endregion

    #region GetCurveTransitionDefinition
    /// <summary>
    /// Same selection as GetSpiralTransitionDefinition, including the back spiral type, so the two
    /// return equal definitions for equal arguments.
    /// </summary>
    internal TransitionDefinition GetAheadSpiralTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, DoubleEntry aEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry)
      {
      Bentley.RalmeNo.Model.Entry definition;
      switch (method)
        {
        case TransitionDefinitionMethod.SpiralParameter:
          definition = aEntry;
          break;
        case TransitionDefinitionMethod.SpiralLength:
          definition = lengthEntry;
          break;
        case TransitionDefinitionMethod.SpiralDeflection:
          definition = deflectionEntry;
          break;
        case TransitionDefinitionMethod.SpiralDeltaR:
          definition = deltaREntry;
          break;
        case TransitionDefinitionMethod.SpiralRL:
          definition = RLEntry;
          break;
        default:
          definition = null;
          break;
        }
      if (definition == null)
        {
        return new TransitionDefinition();
        }
      return new TransitionDefinition(method, definition, GetBackSpiralType());
      }

    /// <summary>
    /// Picks the entry for the curve method and pairs it with the given radius entry. None or
    /// spiral methods return an empty definition, which is what UpdateRule relies on when no
    /// transition is chosen.
    /// </summary>
    internal TransitionDefinition GetCurveTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, RadiusEntry radiusEntry)
      {
      Bentley.RalmeNo.Model.Entry definition;
      switch (method)
        {
        case TransitionDefinitionMethod.CurveLength:
          definition = lengthEntry;
          break;
        case TransitionDefinitionMethod.CurveDeflection:
          definition = deflectionEntry;
          break;
        case TransitionDefinitionMethod.CurveDeltaR:
          definition = deltaREntry;
          break;
        default:
          definition = null;
          break;
        }
      if (definition == null)
        {
        return new TransitionDefinition();
        }
      return new TransitionDefinition(method, definition, radiusEntry);
      }
    #endregion

    /// <summary>
    /// The five spiral methods count as spiral based; None and the three curve methods do not.
    /// </summary>
    internal bool IsSpiralBasedTransition(TransitionDefinitionMethod method)
      {
      return ((method == TransitionDefinitionMethod.SpiralDeflection) || (method == TransitionDefinitionMethod.SpiralDeltaR) || (method == TransitionDefinitionMethod.SpiralLength) || (method == TransitionDefinitionMethod.SpiralParameter) || (method == TransitionDefinitionMethod.SpiralRL));
      }

    /// <summary>
    /// Needs both the DoubleSpiral selection and the back element check from
    /// IsDoubleSpiralBasedTransitionAllowed.
    /// </summary>
    internal bool IsDoubleSpiralBasedTransition()
      {
      return this.BackTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.DoubleSpiral && this.IsDoubleSpiralBasedTransitionAllowed;
      }

    /// <summary>
    /// Reloads all input holders from CurrentRule: cleared, copied, then any gaps filled in the
    /// finally block even if copying throws. SetEntries1 is not called, so the geometry selections
    /// keep their current values.
    /// </summary>
    protected override void UpdateEntries()
      {
      try
        {
        this.NullEntries();
        this.SetEntries();
        }
      finally
        {
        InitializeNullEntries();
        }
      SetPassiveEntries();
      }

    /// <summary>
    /// Recomputes every passive holder from the rule's taper, transitions and geometry. Each
    /// recomputation assigns a new holder instead of changing the old entry, so entries handed out
    /// earlier keep their previous values. Active holders are left as they are.
    /// </summary>
    private void UpdatePassiveEntries()
      {
      double backRadius = 0.0;
      double curveRadius = 0.0;
      TaperDefinition taperDef = this.CurrentRule.GetBackTaperDefinition();
      TransitionDefinition backTransitionDef = this.CurrentRule.GetBackTransitionDefinition();
      TransitionDefinition backTransitionAheadSpiralDef = this.CurrentRule.GetBackTransitionAheadSpiralDefinition();
      if (null != taperDef)
        {
        if (m_backTaperLength != null && m_backTaperLength.IsPassive)
          {
          m_backTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(taperDef.GetLength()));
          }
        if (m_backTaperOffset != null && m_backTaperOffset.IsPassive)
          {
          m_backTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(taperDef.GetOffset()));
          }
        if (m_backTaperRatio != null && m_backTaperRatio.IsPassive)
          {
          m_backTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Ratio(taperDef.GetRatio())));
          }
        }

      // The arc geometry is read once and is used both for the radii below and for the arc
      // tangent, deflection and hand later on.
      CircularArc curveGeom = CurrentRule.GetCurveGeometry();
      if (null != backTransitionDef)
        {
        backRadius = 0.0;
        // Only a circular arc back element contributes a radius; for other back elements
        // backRadius stays 0 and no swap happens.
        if (m_backElement.BaseGeometry is CircularArc)
          {
          backRadius = (m_backElement.BaseGeometry as CircularArc).Radius;
          }
        curveRadius = 0.0;
        if (null != curveGeom)
          {
          curveRadius = curveGeom.Radius;
          }
        // Orders the radii so curveRadius is the smaller one. With a back arc of 200 and a new arc
        // of 500, curveRadius becomes 200 and backRadius 500. The test needs curveRadius above
        // zero, so curveGeom is non-null whenever the swap runs.
        if (backRadius > 0 && backRadius < curveRadius)
          {
          curveRadius = backRadius;
          backRadius = curveGeom.Radius;
          }

        // Passes the ordered radii to the two-argument UpdatePassiveEntries before the curve
        // values are recomputed with curveRadius.
        UpdatePassiveEntries(backRadius, curveRadius);

        if (m_backTransitionCurveLength != null && m_backTransitionCurveLength.IsPassive)
          {
          m_backTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionDef.GetCurveLength(curveRadius)));
          }
        if (m_backTransitionCurveDeflection != null && m_backTransitionCurveDeflection.IsPassive)
          {
          m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransitionDef.GetCurveDeflection(curveRadius)));
          }
        if (m_backTransitionCurveDeltaR != null && m_backTransitionCurveDeltaR.IsPassive)
          {
          m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionDef.GetCurveDeltaR(curveRadius)));
          }
        }

      // The ahead spiral uses the same radius ordering as the back transition, computed afresh
      // from the same two sources.
      if (null != backTransitionAheadSpiralDef)
        {
        backRadius = 0.0;
        if (m_backElement.BaseGeometry is CircularArc)
          {
          backRadius = (m_backElement.BaseGeometry as CircularArc).Radius;
          }
        curveRadius = 0.0;
        if (null != curveGeom)
          {
          curveRadius = curveGeom.Radius;
          }
        if (backRadius > 0 && backRadius < curveRadius)
          {
          curveRadius = backRadius;
          backRadius = curveGeom.Radius;
          }
        if (m_backTransitionAheadSpiralLength != null && m_backTransitionAheadSpiralLength.IsPassive)
          {
          m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionAheadSpiralDef.GetSpiralLength(backRadius, curveRadius)));
          }
        if (m_backTransitionAheadSpiralParameter != null && m_backTransitionAheadSpiralParameter.IsPassive)
          {
          m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionAheadSpiralDef.GetSpiralParameter(backRadius, curveRadius)));
          }
        if (m_backTransitionAheadSpiralRL != null && m_backTransitionAheadSpiralRL.IsPassive)
          {
          m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionAheadSpiralDef.GetSpiralRL(backRadius, curveRadius)));
          }
        if (m_backTransitionAheadSpiralDeflection != null && m_backTransitionAheadSpiralDeflection.IsPassive)
          {
          m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransitionAheadSpiralDef.GetSpiralDeflection(backRadius, curveRadius)));
          }
        if (m_backTransitionAheadSpiralDeltaR != null && m_backTransitionAheadSpiralDeltaR.IsPassive)
          {
          m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionAheadSpiralDef.GetSpiralDeltaR(backRadius, curveRadius)));
          }
        // The intermediate element length is refreshed from the rule's geometry only while the
        // ahead spiral length is passive and that geometry exists.
        if (null != BackTransitionIntermediateElementLength && true == m_backTransitionAheadSpiralLength.IsPassive && null != CurrentRule.GetBackTransitionIntermediateElementGeometry())
          {
          m_backTransitionIntermediateElementLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.GetBackTransitionIntermediateElementGeometry().Length));
          }
        }

      LinearElement filletGeom = TargetFillet;
      if (null != curveGeom)
        {
        DPoint3d PI;
        // The arc tangent is updated only when the arc has a PI; otherwise the previous value
        // remains. It is the distance from the arc start to the PI.
        if (curveGeom.PIPoint(out PI))
          {
          Bentley.RalmeNo.LinearGeometry.Line backArcTangentLine = new Bentley.RalmeNo.LinearGeometry.Line(curveGeom.StartPoint.Coordinates, PI);
          m_arcTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(backArcTangentLine.Length));
          }
        // Arc deflection and sweep angle both take the arc's sweep angle.
        m_arcDeflection = new EntryHolder<AngleEntry>(new AngleEntry(curveGeom.SweepAngle));
        m_arcSweepAngle = new EntryHolder<AngleEntry>(new AngleEntry(curveGeom.SweepAngle));
        if (m_hand != null && m_hand.IsPassive)
          {
          // While the hand holder is passive it follows the sweep sign: a positive sweep gives
          // Right, and zero or negative gives Left.
          m_hand.Entry.Value = (curveGeom.SweepAngle > 0.0 ? Hand.Right : Hand.Left);
          }
        }

      if (null != filletGeom)
        {
        // A line from the start along the start tangent, 100 times the fillet length long. For a
        // fillet 50 long this is 5000, long enough to reach the tangent line from the end.
        Bentley.RalmeNo.LinearGeometry.Line filletStartEndLine = Bentley.RalmeNo.LinearGeometry.Line.Create2(filletGeom.StartPoint.Coordinates, filletGeom.StartPoint.TangentDirection, filletGeom.Length * 100.0);
        Bentley.RalmeNo.LinearGeometry.Line filletEndStartLine = Bentley.RalmeNo.LinearGeometry.Line.Create2(filletGeom.EndPoint.Coordinates, filletGeom.EndPoint.TangentDirection, filletGeom.Length);
        // The end line starts the fillet length long and is then changed at its beginning by 100
        // times the fillet length. This lets the end tangent line reach back to cross the start
        // line.
        filletEndStartLine = (Bentley.RalmeNo.LinearGeometry.Line)filletEndStartLine.ExtendOrTrimBegin(filletGeom.Length * 100.0);
        // The total deflection is the angle between the two tangent line directions, given by
        // BCMath.
        m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(BCMath.AngleBetweenDirections(filletStartEndLine.Direction, filletEndStartLine.Direction)));
        m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(filletGeom.Length));
        m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(filletGeom.StartPoint.TangentDirection));
        // The intersection of the two tangent lines gives the total tangent as its distance from
        // the fillet start. When they do not cross, the previous total tangent value is kept.
        LinearIntersectionCollection intersect0lst = filletStartEndLine.Intersect(filletEndStartLine);
        if (intersect0lst.Count > 0)
          {
          Bentley.RalmeNo.LinearGeometry.Line filletBackLine = new Bentley.RalmeNo.LinearGeometry.Line(filletGeom.StartPoint.Coordinates, intersect0lst.Item(0).PointOn1.Coordinates);
          m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(filletBackLine.Length));
          }
        }
      }

    /// <summary>
    /// Returns the rule's back transition geometry, or null while there is no rule.
    /// </summary>
    protected override Bentley.RalmeNo.LinearGeometry.LinearElement GetBackTransitionGeometry()
      {
      if (null != this.CurrentRule)
        {
        return this.CurrentRule.GetBackTransitionGeometry();
        }
      return null;
      }
    #endregion
    }
  }
