/*
 * Holds the inputs of an arc built off a back element as tagged entries, and finds the arc and its
 * leading parts inside the computed target geometry. Constructors and the Set methods store
 * shallow copies under EntryTag keys. Two of those keys are shared slots, so the type of entry
 * stored there decides how the arc is defined. The back taper and back transition are described by
 * a method value plus one or two entries, and the ahead spiral reuses the back transition's method
 * and spiral type. The geometry getters walk the sub-elements of the target complex in the order
 * taper, back transition, intermediate tangent, ahead spiral, arc. GetValidGeometryTags numbers
 * whichever of these are present so that callers can fetch them by tag.
 */
using System;
using System.Collections.Generic;
using Bentley.Logging;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Dgn;

namespace Bentley.RalmeNo.GeometryModel
  {
  /// <summary>
  /// Abstract rule on top of BackElementRule. Slot RadiusOrEndDirectionOrThruPoint holds a radius,
  /// direction or point entry, and slot EndPointOrLengthOrSweepAngleOrEndDirection holds a point,
  /// distance, angle or direction entry. Each typed accessor casts with as, so only the one that
  /// matches the stored type returns non-null.
  /// </summary>
  public abstract class ArcByElementRule : BackElementRule, IGeometryTagProvider
    {
    /// <summary>
    /// The types of element that are allowed as constructions options for transitions.
    /// Note that we want to discourage the use of LinearComplex that are not curve sets
    /// (the user may have put anything there, and we don't know how to interpret such
    /// constructions).
    /// </summary>
    public static bool CanBeConsumedAsRefElement(ArcTransitionCurveAllowedGeometry constructionOption, LinearElement element)
      {
      // Only the DoubleSpiral option restricts the element. Every other option accepts any
      // element, including null.
      if (constructionOption != ArcTransitionCurveAllowedGeometry.DoubleSpiral)
        {
        return true;
        }

      // A complex passes only when converting it to an open connected chain curve set gives a
      // LinearComplex with exactly one sub-element. A complex that splits into two or more pieces
      // is rejected.
      LinearComplex lc = element as LinearComplex;

      if (lc != null)
        {
        LinearComplex cscomplex = lc.ConvertToCurveSetComplex(CurveSetType.OpenConnectedChain) as LinearComplex;

        if (cscomplex != null && cscomplex.SubLinearElementsCount == 1)
          {
          return true;
          }
        }
      else if (element is Line || element is CircularArc)
        {
        // A bare Line or CircularArc is accepted without conversion. Any other non-complex
        // element, and null, falls through to false.
        return true;
        }

      return false;
      }

    /// <summary>
    /// Tag names handed to GeometryTag.InitializeTag by the nested Tags class. TAG_Curve is also
    /// matched by name when the target geometry is not a complex.
    /// </summary>
    private const string TAG_BackTaper = "ArcBackTaper";
    private const string TAG_BackTransition = "ArcBackTransition";
    private const string TAG_Curve = "ArcCurve";
    private const string TAG_BackTransitionAheadSpiral = "ArcBackTransitionAheadSpiral";
    private const string TAG_BackTransitionIntermediateElement = "ArcBackTransitionIntermediateElement";
    /// <summary>
    /// Created on first use by the Log property and kept for later calls.
    /// </summary>
    private ILogger m_logger;

    /// <summary>
    /// Numeric keys passed to AddEntry, GetEntry, ReplaceEntry and RemoveEntry. Each value names
    /// the slot an entry lives in, so changing a value changes which stored entry every accessor
    /// reads.
    /// </summary>
    private enum EntryTag : int
      {
      BackTransitionEntry = 3,
      BackTransitionRadius = 5,
      RadiusOrEndDirectionOrThruPoint = 10,
      BackTaperEntry1 = 11,
      BackTaperEntry2 = 12,
      EndPointOrLengthOrSweepAngleOrEndDirection = 13,
      BackRadiusRatio = 15,
      BackTransitionAheadSpiralEntry = 20,
      BackTransitionIntermediateElementLength = 21,
      }

    /// <summary>
    /// Method of the back transition. None means no back transition entry or back radius entry is
    /// kept. SetBackTransitionDefinition updates this value together with those entries.
    /// </summary>
    OptionEntry<TransitionDefinitionMethod> m_backTransitionDefinition = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
    /// <summary>
    /// Method of the back taper. GetBackTaperDefinition uses it to decide how the two taper entries
    /// are read. SetBackTaperDefinition keeps it in step with those entries.
    /// </summary>
    OptionEntry<TaperDefinitionMethod> m_backTaperDefinition = new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None);

    /// <summary>
    /// Adds no entries. The hand stays Unknown and both definition methods stay None until setters
    /// are called.
    /// </summary>
    internal ArcByElementRule()
      {
      }

    private DPoint3d m_nearPoint = new DPoint3d(0, 0, 0);
    /// <summary>
    /// Starts as Unknown. The constructors or SetHand replace the whole OptionEntry object rather
    /// than its value.
    /// </summary>
    private OptionEntry<Hand> m_hand = new OptionEntry<Hand>(Bentley.RalmeNo.LinearGeometry.Hand.Unknown);
    private BoolEntry m_isReversedArc = new BoolEntry(false);
    private BoolEntry m_isMajor = new BoolEntry(false);
    private BoolEntry m_mode = new BoolEntry(false);

    /// <param name="intermediateLength"> length of the intermediate tangent </param>
    public ArcByElementRule(CivilModel civilModel,
                                    RadiusEntry radius,
                                    PointEntry endPoint,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    DistanceEntry intermediateLength,
                                    TransitionDefinition aheadTransitionDefinition,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                    )
            : base(civilModel, backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      // The radius goes into the shared first slot. The rule keeps what ShallowCopy returns, not
      // the caller's object.
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, radius.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());

      // The back transition is set before the ahead transition.
      // GetBackTransitionAheadSpiralDefinition reads an ahead entry only while the back method is
      // not None.
      SetBackTransitionDefinition(backTransitionDefinition);

      // With a null ahead definition, no ahead spiral entry or intermediate length entry is added,
      // and intermediateLength is ignored.
      if (aheadTransitionDefinition != null)
        {
        SetBackTransitionAheadTransitionDefinition(aheadTransitionDefinition, intermediateLength);
        }

      SetBackTaperDefinition(backTaperDefinition);

      // The passed OptionEntry itself is stored, unlike the entries above, which are copied.
      Hand = arcHand;
      }

    /// <param name="intermediateLength"> length of the intermediate tangent </param>
    public ArcByElementRule(CivilModel civilModel,
                                  DirectionEntry endDirection,
                                  PointEntry endPoint,
                                  LinearEntity2d backElementReference,
                                  OffsetEntry backOffset,
                                  TaperDefinition backTaperDefinition,
                                  TransitionDefinition backTransitionDefinition,
                                  DistanceEntry intermediateLength,
                                  TransitionDefinition aheadTransitionDefinition,
                                  OptionEntry<Hand> arcHand,
                                  BoolEntry isMajor,
                                  OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                  IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                    )
            : base(civilModel,backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      // An end direction in the first slot makes EndDirection non-null. Radius and ThruPoint then
      // return null.
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, endDirection.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);

      if (aheadTransitionDefinition != null)
        {
        SetBackTransitionAheadTransitionDefinition(aheadTransitionDefinition, intermediateLength);
        }

      SetBackTaperDefinition(backTaperDefinition);

      Hand = arcHand;
      }

    /// <param name="intermediateLength"> length of the intermediate tangent </param>
    public ArcByElementRule(CivilModel civilModel,
                                    RadiusEntry radius,
                                    DirectionEntry arcEndDirection,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    DistanceEntry intermediateLength,
                                    TransitionDefinition aheadTransitionDefinition,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      // Radius in the first slot, and a direction in the second slot. Because the slots differ,
      // this direction is read through ArcEndTangentDirection, not EndDirection.
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, radius.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, arcEndDirection.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);

      if (aheadTransitionDefinition != null)
        {
        SetBackTransitionAheadTransitionDefinition(aheadTransitionDefinition, intermediateLength);
        }

      SetBackTaperDefinition(backTaperDefinition);

      Hand = arcHand;
      // Stored by reference, like Hand.
      IsMajor = isMajor;
      }

    /// <param name="intermediateLength"> length of the intermediate tangent </param>
    public ArcByElementRule(CivilModel civilModel,
                                    RadiusEntry radius,
                                    DistanceEntry arcLength,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    DistanceEntry intermediateLength,
                                    TransitionDefinition aheadTransitionDefinition,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                    )
            : base(civilModel,backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      // Radius plus arc length. The distance entry in the second slot is what ArcLength returns.
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, radius.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, arcLength.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);
      // The taper is set before the ahead transition here. The two calls touch different entries,
      // so the order does not change the result.
      SetBackTaperDefinition(backTaperDefinition);

      if (aheadTransitionDefinition != null)
        {
        SetBackTransitionAheadTransitionDefinition(aheadTransitionDefinition, intermediateLength);
        }

      Hand = arcHand;
      IsMajor = isMajor;
      }

    /// <param name="intermediateLength"> length of the intermediate tangent </param>
    public ArcByElementRule(CivilModel civilModel,
                                    RadiusEntry radius,
                                    AngleEntry arcSweep,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    DistanceEntry intermediateLength,
                                    TransitionDefinition aheadTransitionDefinition,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel,backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      // Radius plus sweep angle. The angle entry in the second slot is what ArcSweepAngle returns.
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, radius.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, arcSweep.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);

      if (aheadTransitionDefinition != null)
        {
        SetBackTransitionAheadTransitionDefinition(aheadTransitionDefinition, intermediateLength);
        }

      SetBackTaperDefinition(backTaperDefinition);

      Hand = arcHand;
      IsMajor = isMajor;
      }

    /// <param name="intermediateLength"> length of the intermediate tangent </param>
    public ArcByElementRule(CivilModel civilModel,
                                    PointEntry thruPoint,
                                    PointEntry endPoint,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    DistanceEntry intermediateLength,
                                    TransitionDefinition aheadTransitionDefinition,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                    )
            : base(civilModel, backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      // Both points are PointEntry values. Slot position alone separates the through point (first
      // slot) from the end point (second slot).
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, thruPoint.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);

      if (aheadTransitionDefinition != null)
        {
        SetBackTransitionAheadTransitionDefinition(aheadTransitionDefinition, intermediateLength);
        }

      SetBackTaperDefinition(backTaperDefinition);

      Hand = arcHand;
      IsMajor = isMajor;
      }

    /// <summary>
    /// The ratio constructors take no ahead transition or intermediate length, so those entries are
    /// never added here. The extra ratio is stored under its own BackRadiusRatio key.
    /// </summary>
    public ArcByElementRule(CivilModel civilModel,
                                    PointEntry thruPoint,
                                    PointEntry endPoint,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    NaturalRatioEntry backRadiusRatio,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                    )
            : base(civilModel,backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, thruPoint.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());
      // Read back through BackRadiusRatio and replaced later through SetBackRadiusRatio.
      AddEntry((UInt32)EntryTag.BackRadiusRatio, backRadiusRatio.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);
      SetBackTaperDefinition(backTaperDefinition);

      Hand = arcHand;
      IsMajor = isMajor;
      }

    /// <summary>
    /// Same as the through-point ratio constructor, but with a radius in the first slot.
    /// </summary>
    public ArcByElementRule(CivilModel civilModel,
                                    RadiusEntry radius,
                                    PointEntry endPoint,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    NaturalRatioEntry backRadiusRatio,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                    )
            : base(civilModel,backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, radius.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());
      AddEntry((UInt32)EntryTag.BackRadiusRatio, backRadiusRatio.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);
      SetBackTaperDefinition(backTaperDefinition);

      Hand = arcHand;
      IsMajor = isMajor;
      }

    /// <summary>
    /// Same ratio form, with an end direction in the first slot.
    /// </summary>
    public ArcByElementRule(CivilModel civilModel,
                                    DirectionEntry endDirection,
                                    PointEntry endPoint,
                                    LinearEntity2d backElementReference,
                                    OffsetEntry backOffset,
                                    TaperDefinition backTaperDefinition,
                                    TransitionDefinition backTransitionDefinition,
                                    NaturalRatioEntry backRadiusRatio,
                                    OptionEntry<Hand> arcHand,
                                    BoolEntry isMajor,
                                    OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                    IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                    )
            : base(civilModel,backElementReference, backOffset, truncateOption, constrainedPointEntity2dFactory)
      {
      AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, endDirection.ShallowCopy());
      AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());
      AddEntry((UInt32)EntryTag.BackRadiusRatio, backRadiusRatio.ShallowCopy());

      SetBackTransitionDefinition(backTransitionDefinition);
      SetBackTaperDefinition(backTaperDefinition);

      Hand = arcHand;
      IsMajor = isMajor;
      }

    /// <summary>
    /// Returns the stored BoolEntry object itself, so changing its value changes the rule.
    /// </summary>
    public BoolEntry IsMajor { get { return m_isMajor; } set { m_isMajor = value; } }

    public OptionEntry<Hand> Hand { get { return m_hand; } set { m_hand = value; } }

    /// <summary>
    /// Null whenever the shared slot holds another type. For example, a rule built with a through
    /// point returns null here and non-null from ThruPoint.
    /// </summary>
    public RadiusEntry Radius { get { return GetEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint) as RadiusEntry; } }

    /// <summary>
    /// Shares the second slot with ArcLength, EndPoint and ArcEndTangentDirection. At most one of
    /// the four is non-null.
    /// </summary>
    public AngleEntry ArcSweepAngle { get { return GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as AngleEntry; } }

    public DistanceEntry ArcLength { get { return GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as DistanceEntry; } }

    /// <summary>
    /// Virtual, so a derived rule can supply the point some other way. The base version reads the
    /// first slot.
    /// </summary>
    public virtual PointEntry ThruPoint { get { return GetEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint) as PointEntry; } }

    public DirectionEntry EndDirection { get { return GetEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint) as DirectionEntry; } }

    /// <summary>
    /// Reads the second slot, whereas EndDirection reads the first one.
    /// </summary>
    public DirectionEntry ArcEndTangentDirection { get { return GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as DirectionEntry; } }

    public virtual PointEntry EndPoint { get { return GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection) as PointEntry; } }

    /// <summary>
    /// The type of this entry depends on the taper method: a DistanceEntry for LengthOffset and
    /// LengthRatio, a SignedDistanceEntry for OffsetRatio.
    /// </summary>
    public Entry BackTaperEntry1 { get { return GetEntry((UInt32)EntryTag.BackTaperEntry1); } }

    public Entry BackTaperEntry2 { get { return GetEntry((UInt32)EntryTag.BackTaperEntry2); } }

    public OptionEntry<TaperDefinitionMethod> BackTaperDefinitionMethod
      {
      get { return m_backTaperDefinition; }
      set { m_backTaperDefinition = value; }
      }

    public Entry BackTransitionAheadSpiralEntry { get { return GetEntry((UInt32)EntryTag.BackTransitionAheadSpiralEntry); } }

    /// <summary>
    /// Uses a direct cast. It returns null when the key is absent, but throws InvalidCastException
    /// if a non-distance entry is stored under this key.
    /// </summary>
    public DistanceEntry BackTransitionIntermediateElementLength { get { return (DistanceEntry)GetEntry((UInt32)EntryTag.BackTransitionIntermediateElementLength); } }

    public Entry BackTransitionEntry { get { return GetEntry((UInt32)EntryTag.BackTransitionEntry); } }

    /// <summary>
    /// A direct cast, like the intermediate length. Only the curve transition methods keep an entry
    /// under this key.
    /// </summary>
    public RadiusEntry BackTransitionRadius { get { return (RadiusEntry)GetEntry((UInt32)EntryTag.BackTransitionRadius); } }

    public NaturalRatioEntry BackRadiusRatio { get { return GetEntry((UInt32)EntryTag.BackRadiusRatio) as NaturalRatioEntry; } }

    public OptionEntry<TransitionDefinitionMethod> BackTransitionDefinitionMethod
      {
      get { return m_backTransitionDefinition; }
      set { m_backTransitionDefinition = value; }
      }

    /// <summary>
    /// Finds the arc by counting leading parts from the stored definitions rather than from the
    /// geometry itself. A non-complex element is returned only if it is a CircularArc. An empty
    /// complex gives null, and a single sub-element is returned as an arc. Otherwise a leading Line
    /// is skipped when a taper is defined, and one more element is skipped for a spiral transition
    /// or a curve transition of positive length. For example, taper plus spiral on [Line, Spiral,
    /// Arc] gives index 2.
    /// </summary>
    internal CircularArc GetCurveGeometry(LinearElement tgtElement)
      {
      LinearComplex tgtComplex = tgtElement as LinearComplex;

      if (tgtComplex == null)
        {
        if (!(tgtElement is CircularArc))
          {
          return null;
          }

        return tgtElement as CircularArc;
        }

      int elementNumber = 0;

      LinearElement[] subLinearElements = tgtComplex.GetSubLinearElements();

      if (subLinearElements.Length == 0)
        {
        return null;
        }

      if (subLinearElements.Length == 1)
        {
        return subLinearElements[0] as CircularArc;
        }

      if (m_backTaperDefinition.Value != TaperDefinitionMethod.None)
        {
        // is there a taper back
        // and does the taper have a line as backelement
        if (subLinearElements[0] is Line)
          {
          elementNumber++;
          }
        }

      if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None)
        {
        // is there a transition back and is the
        // back transition has a positive transition length
        TransitionDefinition backTransition = GetBackTransitionDefinition();

        // A spiral is counted without checking its length, because that length needs a radius. The
        // overload that takes a radius does check it.
        if (backTransition.IsSpiral)
          {
          elementNumber++;
          }
        else
          {
          if (backTransition.GetCurveLength() > 0)
            {
            elementNumber++;
            }
          }
        }

      // The intermediate tangent and ahead spiral are not counted here, unlike the parameterless
      // GetCurveGeometry. If the element at the index is not an arc, the as cast returns null.
      return subLinearElements[elementNumber] as CircularArc;
      }

    /// <summary>
    /// Same search as the overload above, but a back spiral is skipped only when
    /// GetSpiralLength(radius) is positive. A zero-length spiral therefore leaves the index where
    /// it is. For example, radius 300 with spiral length 0 on [Line, Arc] and a taper gives index
    /// 1.
    /// </summary>
    internal CircularArc GetCurveGeometry(LinearElement tgtElement, Double radius)
      {
      LinearComplex tgtComplex = tgtElement as LinearComplex;

      if (tgtComplex == null)
        {
        if (!(tgtElement is CircularArc))
          {
          return null;
          }

        return tgtElement as CircularArc;
        }

      int elementNumber = 0;

      LinearElement[] subLinearElements = tgtComplex.GetSubLinearElements();

      if (subLinearElements.Length == 1)
        {
        return subLinearElements[0] as CircularArc;
        }

      if (m_backTaperDefinition.Value != TaperDefinitionMethod.None)
        {
        // is there a taper back
        // and does the taper have a line as backelement
        if (subLinearElements[0] is Line)
          {
          elementNumber++;
          }
        }

      if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None)
        {
        // is there a transition back and is the
        // back transition has a positive transition length
        TransitionDefinition backTransition = GetBackTransitionDefinition();

        if (backTransition.IsSpiral)
          {
          // a back spiral really needs a radius passed!!!
          if (backTransition.GetSpiralLength(radius) > 0)
            {
            elementNumber++;
            }
          }
        else
          {
          if (backTransition.GetCurveLength() > 0)
            {
            elementNumber++;
            }
          }
        }

      return subLinearElements[elementNumber] as CircularArc;
      }


    /// <summary>
    /// Builds the link from a fresh definition, so it always reflects the current back transition
    /// entries and method.
    /// </summary>
    internal BaseTransitionLink GetBackTransition()
      {
      return GetBackTransitionDefinition().TransitionLink;
      }

    /// <summary>
    /// Builds a new Taper whose offset ends at 0.0 and whose length and angle ratio come from the
    /// current taper definition.
    /// </summary>
    internal Taper GetBackTaper()
      {
      Taper backTaper = new Taper();

      backTaper.Offset = BackOffset.Value;

      backTaper.Offset = 0.0;

      TaperDefinition taperDefinition = GetBackTaperDefinition();

      backTaper.Length = taperDefinition.GetLength();
      backTaper.AngleRatio = taperDefinition.GetRatio();

      return backTaper;
      }

    /// <summary>
    /// Replaces the stored near point. Nothing else in this class reads it.
    /// </summary>
    public void SetNearPoint(DPoint3d nearPoint)
      {
      m_nearPoint = nearPoint;
      }

    /// <summary>
    /// Prepares a constructor for the line-curve sequence ahead of the back element. It carries the
    /// back taper, the back transition link, the ahead transition link, and the intermediate
    /// tangent length when that entry exists. It does not compute any geometry.
    /// </summary>
    public TLCLToElementConstructor GetTLCL(DPoint3d endPoint)
      {
      // GetUsableBackGeometricElement is a virtual hook that lets derived rules adjust the back
      // element. The base version returns it unchanged.
      TLCLToElementConstructor tlcl = new TLCLToElementConstructor(GetUsableBackGeometricElement(BackLinearElement), endPoint, ArcConstructionType.Unknown);

      tlcl.BackTaper = GetBackTaper();
      // Both links are cast with as, so a link that is not a TransitionLink is passed on as null.
      tlcl.BackTransitionLink = GetBackTransition() as TransitionLink;
      tlcl.AheadTransitionLink = GetBackTransitionAheadSpiralLink() as TransitionLink;

      // Without an intermediate length entry, the constructor's own tangent length is left
      // unchanged.
      if (this.BackTransitionIntermediateElementLength != null)
        {
        tlcl.TangentLength = this.BackTransitionIntermediateElementLength.Value;
        }

      return tlcl;
      }
    /// <summary>
    /// Named after the runtime type, so a derived rule logs under its own class name.
    /// </summary>
    private ILogger Log
      {
      get
        {
        if (m_logger == null)
          {
          m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(GetType().ToString());
          }
        return m_logger;
        }
      }
    
    /// <summary>
    /// Finds the back transition inside a given target element. It returns null when there is no
    /// transition method, the element is not a complex, or the complex has one sub-element. A
    /// spiral transition is located by walking back from the first arc past the ahead spiral and
    /// intermediate tangent. A curve transition is taken as the first arc, or the second element
    /// when the first is a Line.
    /// </summary>
    public LinearElement GetBackTransitionGeometry(LinearElement tgtElement)
      {
      if (BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None)
        {
        return null;
        }

      LinearComplex tgtComplex = tgtElement as LinearComplex;

      if (tgtComplex == null)
        {
        return null;
        }

      LinearElement[] subLinearElements = tgtComplex.GetSubLinearElements();

      if (subLinearElements.Length == 1)
        {
        return null;
        }

      // these subelement numbering calculations are made easier by viewing linear elements
      // and splitting every element a subelement in a complex at its midpoint.
      // eg. line -> line
      // spiral -> spiral
      // spiral line ... -> Cs -> spiral1 spiral2 line ...
      // spiral2 line ...-> spiral2 s spiral1 spiral3 line ...

      BaseTransitionLink backLink = GetBackTransition();

      LinearElement backTransitionGeometry = null;

      // Both checks are needed. A spiral method with an undefined link goes to the curve branch,
      // where IsCurve also fails, so null is returned.
      if (backLink.IsSpiral && backLink.IsDefined)
        {
        // either a spiral or a curve segment as backTransitionGeometry
        int subElementsDividedBackTransitionCount = 0;

        int subElementNumber = 0;

        // at least two subElements are necessary for a spiralBackTransition

        foreach (LinearElement subLinearElement in subLinearElements)
          {
          // need to check for Arc first, because Arc is an instance of Line
          // and we don't want to break out of the loop for them since an arc
          // could be the second element if there's no ahead element
          if (subLinearElement is CircularArc)
            {
            // a curve segment precedes the spiral, so break
            break;
            }

          // Counts the elements before the first CircularArc. If there is no arc, the count equals
          // the array length.
          subElementsDividedBackTransitionCount++;
          }

        // Index of the last element before the arc. For [Spiral, Line, Spiral, Arc] the count is
        // 3, so the index starts at 2.
        subElementNumber = subElementsDividedBackTransitionCount - 1;

        // we need the ahead transition link to help work out which subelement contains the back transition.
        // But remember that the first and last lines (if they exist) are tangents.
        BaseTransitionLink aheadLink = GetBackTransitionAheadSpiralLink();

        // there is an ahead tangent before the back spiral, so the spiral
        // is two subelements away
        if (aheadLink.IsSpiral && aheadLink.IsDefined)
          {
          //ahead tangent is here
          subElementNumber--;
          }

        // The arc was first, or the ahead spiral step went past the start, so no back spiral can
        // be found.
        if (subElementNumber < 0)
          {
          return null;
          }

        // Only IsSpiral is tested on the ahead link here. Continuing the example, index 1 is a
        // Line, so the index drops to 0, which is the back Spiral.
        if (aheadLink.IsSpiral &&
            subLinearElements[subElementNumber] is Line)
          {
          // intermediate tangent is here
          subElementNumber--;
          }

        if (subElementNumber >= 0)
          {
          // Returns null if the element found is not a Spiral.
          return subLinearElements[subElementNumber] as Spiral;
          }
        }
      else
        {
        if (backLink.IsCurve && backLink.IsDefined)
          {
          // A leading Line is treated as the taper, so the curve transition is the element after
          // it.
          if (subLinearElements[0] is Line)
            {
            return subLinearElements[1] as CircularArc;
            }
          else
            {
            return subLinearElements[0] as CircularArc;
            }
          }
        }
      
      return null;
      }

    /// <summary>
    /// Looks in the target entity's base geometry only while its state is Valid. An invalid target
    /// gives null.
    /// </summary>
    public override LinearElement GetBackTransitionGeometry()
      {
      if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None)
        {
        if (this.TargetLinearEntity.State == State.Valid)
          {
          return GetBackTransitionGeometry(this.TargetLinearEntity.BaseGeometry);
          }
        }

      return null;
      }

    /// <summary>
    /// Returns the first sub-element of a valid complex target, as a Line, when a taper method is
    /// set. A non-complex target gives null.
    /// </summary>
    public LinearElement GetBackTaperGeometry()
      {
      if (m_backTaperDefinition.Value != TaperDefinitionMethod.None)
        {
        if (this.TargetLinearEntity.State == State.Valid)
          {
          LinearComplex complex = this.TargetLinearEntity.BaseGeometry as LinearComplex;

          if (complex != null)
            {
            LinearElement[] subElements = complex.GetSubLinearElements();

            return subElements[0] as Line;
            }
          }
        }

      return null;
      }

    /// <summary>
    /// Counts the parts that the other getters actually find in the target (taper, back transition,
    /// intermediate tangent, ahead spiral) and takes the next sub-element as the arc. For example,
    /// [Line, Spiral, Arc] with taper and spiral gives index 2. A non-complex target is returned
    /// only if it is an arc.
    /// </summary>
    public CircularArc GetCurveGeometry()
      {
      if (this.TargetLinearEntity.State == State.Valid)
        {
        LinearElement tgtElement = TargetLinearEntity.BaseGeometry;

        LinearComplex tgtComplex = tgtElement as LinearComplex;

        if (tgtComplex == null)
          {
          if (!(tgtElement is CircularArc))
            {
            return null;
            }

          return tgtElement as CircularArc;
          }

        int elementNumber = 0;

        LinearElement[] subLinearElements = tgtComplex.GetSubLinearElements();

        if (null != GetBackTaperGeometry())
          {
          elementNumber++;
          }

        if (null != GetBackTransitionGeometry())
          {
          elementNumber++;
          }

        if (null != GetBackTransitionIntermediateElementGeometry())
          {
          elementNumber++;
          }

        if (null != GetBackTransitionAheadSpiralGeometry())
          {
          elementNumber++;
          }

        // When the count reaches the array length, the last sub-element is used instead. For
        // example, three parts found in a three-element complex gives index 2.
        if (elementNumber < subLinearElements.Length)
          {
          return subLinearElements[elementNumber] as CircularArc;
          }
        else
          {
          // An empty complex gives null.
          if (subLinearElements.Length > 0)
            {
            return subLinearElements[subLinearElements.Length - 1] as CircularArc;
            }
          }
        }

      return null;
      }

    /// <summary>
    /// The ahead spiral sits after the back transition and intermediate tangent, so its index is
    /// the number of those two that are present. The taper is not counted in this index.
    /// </summary>
    public LinearElement GetBackTransitionAheadSpiralGeometry()
      {
      int subElementNumber = 0;

      if (TargetLinearEntity == null)
        return null;

      if (TargetLinearEntity.State != State.Valid)
        {
        return null;
        }

      if (null != GetBackTransitionGeometry())
        {
        subElementNumber++;
        }

      if (null != GetBackTransitionIntermediateElementGeometry())
        {
        subElementNumber++;
        }

      TransitionDefinition backTransitionAheadSpiralDefinition = GetBackTransitionAheadSpiralDefinition();

      BaseTransitionLink backTransitionAheadSpiralLink = backTransitionAheadSpiralDefinition.SimpleTransitionLink;

      // check whether ahead spiral is defined in this spiral rule
      if (backTransitionAheadSpiralLink.IsSpiral && backTransitionAheadSpiralLink.IsDefined)
        {
        LinearComplex tgtComplex = TargetLinearEntity.BaseGeometry as LinearComplex;

        if (tgtComplex != null)
          {
          LinearElement[] subLinearElements = tgtComplex.GetSubLinearElements();

          // The last sub-element is left for the arc, so an index at or past the last position
          // gives null. For example, three elements with index 2 gives null.
          if (subElementNumber >= subLinearElements.Length - 1)
            {
            return null;
            }
          else
            {
            return subLinearElements[subElementNumber];
            }
          }
        }

      return null;
      }

    /// <summary>
    /// The intermediate tangent follows the back transition. Its index is 1 when the back
    /// definition is defined, and 0 otherwise.
    /// </summary>
    public LinearElement GetBackTransitionIntermediateElementGeometry()
      {
      int subElementNumber = 0;

      if (TargetLinearEntity == null)
        return null;

      if (TargetLinearEntity.State != State.Valid)
        {
        return null;
        }

      TransitionDefinition defn = GetBackTransitionDefinition();

      // check whether back spiral is defined in this spiral rule
      if (defn.IsDefined)
        {
        subElementNumber++;
        }

      // It exists only for a spiral back transition whose intermediate length entry is present and
      // positive. A length of zero means there is no tangent element.
      if (this.BackTransitionIntermediateElementLength != null && defn.IsSpiral && this.BackTransitionIntermediateElementLength.Value > 0)
        {
        LinearComplex tgtComplex = TargetLinearEntity.BaseGeometry as LinearComplex;

        if (tgtComplex != null)
          {
          LinearElement[] subLinearElements = tgtComplex.GetSubLinearElements();

          // Guards against a complex with fewer elements than the computed index.
          if (subLinearElements.Length > subElementNumber)
            {
            return subLinearElements[subElementNumber];
            }
          }
        }

      return null;
      }

    /// <summary>
    /// Reads the radius from the arc found in the target. It returns 0.0 when the target is invalid
    /// or no arc is found, so 0.0 also means "not available".
    /// </summary>
    public double GetRadius()
      {
      CircularArc arc = GetCurveGeometry();

      if (arc != null)
        return arc.Radius;

      return 0.0;
      }

    /// <summary>
    /// Arc length of the found arc, or 0.0 when none is found.
    /// </summary>
    public double GetArcLength()
      {
      CircularArc arc = GetCurveGeometry();

      if (arc != null)
        return arc.Length;

      return 0.0;
      }

    /// <summary>
    /// Sweep angle of the found arc, or 0.0 when none is found.
    /// </summary>
    public double GetArcSweepAngle()
      {
      CircularArc arc = GetCurveGeometry();

      if (arc != null)
        return arc.SweepAngle;

      return 0.0;
      }

    /// <summary>
    /// Tangent direction at the arc's end point. It falls back to 0.0, which cannot be told apart
    /// from a real direction of 0.
    /// </summary>
    public double GetEndDirection()
      {
      CircularArc arc = GetCurveGeometry();

      double result = 0.0;

      if (arc != null)
        result = arc.EndPoint.TangentDirection;

      return result;
      }

    /// <summary>
    /// Pairs the two taper entries according to the method. LengthOffset reads a distance and a
    /// signed distance, LengthRatio reads a distance and a ratio, and OffsetRatio reads a signed
    /// distance and a ratio. A mismatched entry type becomes null through as. None, or any other
    /// method, gives a default TaperDefinition.
    /// </summary>
    public TaperDefinition GetBackTaperDefinition()
      {
      if (m_backTaperDefinition.Value == TaperDefinitionMethod.LengthOffset)
        {
        return new TaperDefinition(this.BackTaperEntry1 as DistanceEntry,
                                   this.BackTaperEntry2 as SignedDistanceEntry);
        }
      else if (m_backTaperDefinition.Value == TaperDefinitionMethod.LengthRatio)
        {
        return new TaperDefinition(this.BackTaperEntry1 as DistanceEntry,
                                   this.BackTaperEntry2 as RatioEntry);
        }
      else if (m_backTaperDefinition.Value == TaperDefinitionMethod.OffsetRatio)
        {
        return new TaperDefinition(this.BackTaperEntry1 as SignedDistanceEntry,
                                   this.BackTaperEntry2 as RatioEntry);
        }

      return new TaperDefinition();
      }

    /// <summary>
    /// Writes the shared first slot. An empty slot gets a copy added, and an occupied slot has
    /// whatever it holds replaced, including a radius or end direction. Calling this therefore
    /// switches the arc to a through-point definition.
    /// </summary>
    public void SetThroughPoint(PointEntry throughPoint)
      {
      Entry entry = GetEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, throughPoint.ShallowCopy());
        }
      else
        {
        // Passing back the entry that is already stored leaves it in place. Any other entry is
        // copied in.
        if (entry != throughPoint)
          {
          ReplaceEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, entry, throughPoint.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Writes the second slot. A stored length, sweep angle or end tangent direction is replaced,
    /// so the arc becomes defined by an end point.
    /// </summary>
    public void SetEndPoint(PointEntry endPoint)
      {
      Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endPoint.ShallowCopy());
        }
      else
        {
        if (entry != endPoint)
          {
          ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, entry, endPoint.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Writes the first slot, replacing a stored through point or end direction with a copy of the
    /// radius.
    /// </summary>
    public void SetRadius(RadiusEntry radius)
      {
      Entry entry = GetEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, radius.ShallowCopy());
        }
      else
        {
        if (entry != radius)
          {
          ReplaceEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, entry, radius.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Uses its own key, so it never disturbs the two shared slots.
    /// </summary>
    public void SetBackRadiusRatio(NaturalRatioEntry ratio)
      {
      Entry entry = GetEntry((UInt32)EntryTag.BackRadiusRatio);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.BackRadiusRatio, ratio.ShallowCopy());
        }
      else
        {
        if (entry != ratio)
          {
          ReplaceEntry((UInt32)EntryTag.BackRadiusRatio, entry, ratio.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Writes the second slot, replacing any end point, length or direction stored there.
    /// </summary>
    public void SetArcSweepAngle(AngleEntry sweepangle)
      {
      Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, sweepangle.ShallowCopy());
        }
      else
        {
        if (entry != sweepangle)
          {
          ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, entry, sweepangle.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Writes the second slot. Afterwards ArcLength is non-null and EndPoint, ArcSweepAngle and
    /// ArcEndTangentDirection return null.
    /// </summary>
    public void SetArcLength(DistanceEntry length)
      {
      Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, length.ShallowCopy());
        }
      else
        {
        if (entry != length)
          {
          ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, entry, length.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Writes the direction into the second slot, where ArcEndTangentDirection reads it.
    /// </summary>
    public void SetArcEndTangentDirection(DirectionEntry endDirection)
      {
      Entry entry = GetEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, endDirection.ShallowCopy());
        }
      else
        {
        if (entry != endDirection)
          {
          ReplaceEntry((UInt32)EntryTag.EndPointOrLengthOrSweepAngleOrEndDirection, entry, endDirection.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Writes the direction into the first slot, where EndDirection reads it. This replaces any
    /// radius or through point.
    /// </summary>
    public void SetEndDirection(DirectionEntry endDirection)
      {
      Entry entry = GetEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint);

      if (entry == null)
        {
        AddEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, endDirection.ShallowCopy());
        }
      else
        {
        if (entry != endDirection)
          {
          ReplaceEntry((UInt32)EntryTag.RadiusOrEndDirectionOrThruPoint, entry, endDirection.ShallowCopy());
          }
        }
      }

    /// <summary>
    /// Same effect as the Hand setter. The passed object is stored without copying.
    /// </summary>
    public void SetHand(OptionEntry<Hand> hand)
      {
      m_hand = hand;
      }

    /// <summary>
    /// Combines the method with the back transition entry and radius entry through the base class
    /// overload. Either entry may be null when its key is absent.
    /// </summary>
    public override TransitionDefinition GetBackTransitionDefinition()
      {
      return GetBackTransitionDefinition(m_backTransitionDefinition.Value, BackTransitionEntry, BackTransitionRadius);
      }

    /// <summary>
    /// For any method other than None, both taper entries are added or replaced with copies. For
    /// None, both are removed. Switching from one method to another replaces the entries, so no
    /// entry from the old method is left behind.
    /// </summary>
    public void SetBackTaperDefinition(TaperDefinition taperDefinition)
      {
      if (taperDefinition.DefinitionMethod != TaperDefinitionMethod.None)
        {
        if (this.BackTaperEntry1 == null)
          {
          AddEntry((UInt32)EntryTag.BackTaperEntry1, taperDefinition.Entry1.ShallowCopy());
          }
        else
          {
          if (BackTaperEntry1 != taperDefinition.Entry1)
            {
            ReplaceEntry((UInt32)EntryTag.BackTaperEntry1, BackTaperEntry1, taperDefinition.Entry1.ShallowCopy());
            }
          }

        if (this.BackTaperEntry2 == null)
          {
          AddEntry((UInt32)EntryTag.BackTaperEntry2, taperDefinition.Entry2.ShallowCopy());
          }
        else
          {
          if (this.BackTaperEntry2 != taperDefinition.Entry2)
            {
            ReplaceEntry((UInt32)EntryTag.BackTaperEntry2, BackTaperEntry2, taperDefinition.Entry2.ShallowCopy());
            }
          }
        }
      else
        {
        if (BackTaperEntry1 != null)
          {
          RemoveEntry((UInt32)EntryTag.BackTaperEntry1, BackTaperEntry1);
          }

        if (BackTaperEntry2 != null)
          {
          RemoveEntry((UInt32)EntryTag.BackTaperEntry2, BackTaperEntry2);
          }
        }

      // The method is recorded last. GetBackTaperDefinition reads the stored entries according to
      // this value.
      m_backTaperDefinition.Value = taperDefinition.DefinitionMethod;
      }

    /// <summary>
    /// For any method other than None, the transition entry is added or replaced. A radius entry is
    /// kept only for CurveDeflection, CurveLength and CurveDeltaR, and any other method removes it.
    /// None removes both entries. The method and spiral type are recorded afterwards.
    /// </summary>
    public override void SetBackTransitionDefinition(TransitionDefinition transitionDefinition)
      {
      if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
        {
        if (BackTransitionEntry == null)
          {
          AddEntry((UInt32)EntryTag.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
          }
        else
          {
          if (BackTransitionEntry != transitionDefinition.Entry)
            {
            ReplaceEntry((UInt32)EntryTag.BackTransitionEntry, BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
            }
          }

        if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection ||
            transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength ||
            transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR)
          {
          if (BackTransitionRadius == null)
            {
            AddEntry((UInt32)EntryTag.BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
            }
          else
            {
            if (BackTransitionRadius != transitionDefinition.RadiusEntry)
              {
              ReplaceEntry((UInt32)EntryTag.BackTransitionRadius, BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
              }
            }
          }
        else
          {
          if (BackTransitionRadius != null)
            {
            RemoveEntry((UInt32)EntryTag.BackTransitionRadius, BackTransitionRadius);
            }
          }
        }
      else
        {
        if (BackTransitionEntry != null)
          {
          RemoveEntry((UInt32)EntryTag.BackTransitionEntry, BackTransitionEntry);
          }

        if (BackTransitionRadius != null)
          {
          RemoveEntry((UInt32)EntryTag.BackTransitionRadius, BackTransitionRadius);
          }
        }

      m_backTransitionDefinition.Value = transitionDefinition.DefinitionMethod;

      // The spiral type is recorded even for None. GetBackTransitionAheadSpiralDefinition also
      // reads it, so the ahead spiral shares the back spiral's type.
      BackTransitionSpiralType.Value = transitionDefinition.SpiralType;
      }

    /// <summary>
    /// Only the entry of the ahead definition is stored, not its method. The ahead definition is
    /// later rebuilt with the back transition's method. None removes the ahead entry and the
    /// intermediate length together.
    /// </summary>
    public void SetBackTransitionAheadTransitionDefinition(TransitionDefinition transitionDefinition, DistanceEntry lengthEntry)
      {
      if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
        {
        if (BackTransitionAheadSpiralEntry == null)
          {
          AddEntry((UInt32)EntryTag.BackTransitionAheadSpiralEntry, transitionDefinition.Entry.ShallowCopy());
          }
        else
          {
          if (BackTransitionAheadSpiralEntry != transitionDefinition.Entry)
            {
            ReplaceEntry((UInt32)EntryTag.BackTransitionAheadSpiralEntry, BackTransitionAheadSpiralEntry, transitionDefinition.Entry.ShallowCopy());
            }
          }

        // set the intermediate tangent length - may be null entry.
        SetBackTransitionIntermediateElementLength(lengthEntry);
        }
      else
        {
        if (BackTransitionAheadSpiralEntry != null)
          {
          RemoveEntry((UInt32)EntryTag.BackTransitionAheadSpiralEntry, BackTransitionAheadSpiralEntry);
          }

        // remove the intermediate tangent length
        SetBackTransitionIntermediateElementLength(null);
        }
      }

    /// <summary>
    /// Builds the link from a fresh ahead definition. When the back method is None or no ahead
    /// entry exists, that definition is a default one.
    /// </summary>
    internal BaseTransitionLink GetBackTransitionAheadSpiralLink()
      {
      return GetBackTransitionAheadSpiralDefinition().TransitionLink;
      }

    /// <summary>
    /// A null lengthEntry removes any stored length. A new entry is copied in, unless it is the
    /// stored one already. Null with nothing stored does nothing.
    /// </summary>
    internal void SetBackTransitionIntermediateElementLength(DistanceEntry lengthEntry)
      {
      Entry entry = GetEntry((UInt32)EntryTag.BackTransitionIntermediateElementLength);

      if (entry == null)
        {
        if (lengthEntry != null)
          {
          AddEntry((UInt32)EntryTag.BackTransitionIntermediateElementLength, lengthEntry.ShallowCopy());
          }
        }
      else
        {
        if (lengthEntry == null)
          {
          RemoveEntry((UInt32)EntryTag.BackTransitionIntermediateElementLength, BackTransitionIntermediateElementLength);
          }
        else
          {
          if (BackTransitionIntermediateElementLength != lengthEntry)
            {
            ReplaceEntry((UInt32)EntryTag.BackTransitionIntermediateElementLength, BackTransitionIntermediateElementLength, lengthEntry.ShallowCopy());
            }
          }
        }
      }

    /// <summary>
    /// Builds the ahead spiral definition from the back transition's method, the ahead entry and
    /// the back spiral type. Without a back method or an ahead entry, it returns a default
    /// TransitionDefinition.
    /// </summary>
    public TransitionDefinition GetBackTransitionAheadSpiralDefinition()
      {
      if (m_backTransitionDefinition.Value != TransitionDefinitionMethod.None &&
          BackTransitionAheadSpiralEntry != null)
        {
        TransitionDefinition aheadTransitionDefinition = new TransitionDefinition(m_backTransitionDefinition.Value, BackTransitionAheadSpiralEntry);

        aheadTransitionDefinition.SetSpiralType(BackTransitionSpiralType.Value);

        return aheadTransitionDefinition;
        }

      return new TransitionDefinition();
      }

    /// <summary>
    /// The base version returns the element unchanged. GetTLCL passes the back element through this
    /// hook.
    /// </summary>
    protected virtual LinearElement GetUsableBackGeometricElement(LinearElement element)
      {
      return element;
      }

    /// <summary>
    /// Numbers each part present from 1 upward, in the order taper, back transition, intermediate
    /// tangent, ahead spiral, arc. For example, a transition and an arc only give BackTransition 1
    /// and Curve 2. The capacity of 3 is only the list's starting size.
    /// </summary>
    private List<GeometryTagBucket> GetValidGeometryTags()
      {
      List<GeometryTagBucket> validGeometryTags = new List<GeometryTagBucket>(3);

      int tagCount = 0;

      if (null != GetBackTaperGeometry())
        {
        validGeometryTags.Add(new GeometryTagBucket(++tagCount, Tags.BackTaper));
        }

      if (null != GetBackTransitionGeometry())
        {
        validGeometryTags.Add(new GeometryTagBucket(++tagCount, Tags.BackTransition));
        }

      if (null != GetBackTransitionIntermediateElementGeometry())
        {
        validGeometryTags.Add(new GeometryTagBucket(++tagCount, Tags.BackTransitionIntermediateElement));
        }

      if (null != GetBackTransitionAheadSpiralGeometry())
        {
        validGeometryTags.Add(new GeometryTagBucket(++tagCount, Tags.BackTransitionAheadSpiral));
        }

      if (null != GetCurveGeometry())
        {
        validGeometryTags.Add(new GeometryTagBucket(++tagCount, Tags.Curve));
        }

      return validGeometryTags;
      }


    /// <summary>
    /// Explicit interface implementation that forwards to the private method, so the list is
    /// rebuilt on every call.
    /// </summary>
    List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
      {
      return GetValidGeometryTags();
      }

    /// <summary>
    /// For a complex target, the tag is resolved against the numbered list of present parts. For
    /// any other target, only the curve tag name returns the whole geometry, and every other tag
    /// gives null.
    /// </summary>
    LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
      {
      if (TargetLinearEntity.BaseGeometry is LinearComplex)
        {
        return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), TargetLinearEntity.BaseGeometry as LinearComplex);
        }
      else if (tag.Name == TAG_Curve)
        {
        return TargetLinearEntity.BaseGeometry;
        }

      return null;
      }


    /// <summary>Get value indicating whether element is certified.</summary>
    /// <value>A value indicating whether this element is certified.  A value of true
    /// means the element is eligible to be liked to.</value>
    protected override bool IsCertified
      {
      // Always true, so every rule of this kind is reported as certified.
      get { return true; }
      }

    /// <summary>
    /// Runs the base checks first, then reports a missing back offset or empty shared slots.
    /// Because the accessors use as, a slot holding an entry of an unexpected type is also reported
    /// as missing. The transition and taper definitions then check themselves.
    /// </summary>
    protected override void CheckIntegrity(ModelIntegrityReport report)
      {
      base.CheckIntegrity(report);
      if (this.BackOffset == null)
        report.AddLog(true, this, " : Missing BackOffset.");

      if (this.Radius == null && this.EndDirection == null && this.ThruPoint == null)
        report.AddLog(true, this, " : Missing Radius Or EndDirection Or ThruPoint.");

      if (this.EndPoint == null && this.ArcLength == null && this.ArcSweepAngle == null && this.ArcEndTangentDirection == null)
        report.AddLog(true, this, " : Missing EndPoint Or Length Or SweepAngle Or ArcEndTangentDirection.");

      GetBackTransitionDefinition().CheckIntegrity(report, this);
      GetBackTaperDefinition().CheckIntegrity(report, this);
      }


    /// <summary>
    /// One cached GeometryTag per part. Each getter passes its static field by ref to
    /// InitializeTag, together with the name constant and a CurveSetComponent.
    /// </summary>
    public static class Tags
      {
      /// <summary>
      /// Cache fields filled through InitializeTag. They are shared by all rules of this type.
      /// </summary>
      private static GeometryTag s_backTaper;
      private static GeometryTag s_backTransition;
      private static GeometryTag s_backTransitionAheadSpiral;
      private static GeometryTag s_backTransitionIntermediateElement;
      private static GeometryTag s_curve;

      public static GeometryTag BackTaper
        {
        get { return GeometryTag.InitializeTag(ref s_backTaper, TAG_BackTaper, CurveSetComponent.First); }
        }

      public static GeometryTag BackTransition
        {
        get { return GeometryTag.InitializeTag(ref s_backTransition, TAG_BackTransition, CurveSetComponent.Second); }
        }

      public static GeometryTag BackTransitionAheadSpiral
        {
        get { return GeometryTag.InitializeTag(ref s_backTransitionAheadSpiral, TAG_BackTransitionAheadSpiral, CurveSetComponent.Third); }
        }

      public static GeometryTag BackTransitionIntermediateElement
        {
        get { return GeometryTag.InitializeTag(ref s_backTransitionIntermediateElement, TAG_BackTransitionIntermediateElement, CurveSetComponent.Sixteenth); }
        }

      public static GeometryTag Curve
        {
        get { return GeometryTag.InitializeTag(ref s_curve, TAG_Curve, CurveSetComponent.Fifth); }
        }
      }
    }


  }
