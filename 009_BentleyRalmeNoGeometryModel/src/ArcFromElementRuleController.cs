/*
 * Binds a set of editable entry holders to an ArcFromElementRule. That rule builds an arc leaving
 * a back element, with an optional taper and an optional spiral, circular-curve, arc-ratio or
 * double-spiral transition. SetEntries copies values from an existing rule into the holders, and
 * InitializeNullEntries gives every holder still null a default. SetPassiveEntries then marks each
 * holder active when the rule defines that value, and passive when it is derived. The per-value
 * setters push single active values into CurrentRule, while UpdateRule either builds a new rule
 * from all the holders or rewrites the existing rule's definitions. UpdatePassiveEntries reads the
 * resulting geometry back into the passive holders.
 */
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// ArcFromElementRuleController is the Rule Controller for the ArcFromElementRule.
    /// </summary>
    /// <seealso cref="Bentley.RalmeNo.GeometryModel.BackTransitionRuleControler{Bentley.RalmeNo.LinearGeometry.ComplexConstructions.ArcFromElementRule}" />
    public class ArcFromElementRuleController : BackTransitionRuleControler<ArcFromElementRule>
        {
        #region Private Data

        /// <summary>
        /// Geometry choice for the back transition. It is built in SetEntries1 from the loaded
        /// transition method, and UpdateRule turns it back into a method through
        /// GetBackTransitionDefinitionMethod. Its DoubleSpiral value is the only route by which
        /// UpdateRule builds an ahead spiral definition.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> m_backTransitionGeometryType = null;
        private OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> m_backTransitionGeometryTypeNoDoubleSpiral = null;
        /// <summary>
        /// These two options pick which single value defines a spiral or a curve transition.
        /// GetBackTransitionDefinitionMethod combines them with the geometry type. For example,
        /// geometry Spiral and spiral definition DeltaR give
        /// TransitionDefinitionMethod.SpiralDeltaR.
        /// </summary>
        private OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> m_backSpiralTransitionDefinition = null;
        private OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> m_backCurveTransitionDefinition = null;

        /// <summary>
        /// Every value holder below starts null. SetEntries fills the ones the loaded rule defines,
        /// and InitializeNullEntries fills the rest with defaults. After either constructor
        /// finishes, code can read their Entry without a null check.
        /// </summary>
        private EntryHolder<RadiusEntry> m_radius = null;
        private EntryHolder<DistanceEntry> m_arcLength = null;
        /// <summary>
        /// Point holders are created through PointEntryHolder with this controller as owner, both
        /// in the property getters and in InitializeNullEntries, so each exists before it is read.
        /// </summary>
        private PointEntryHolder m_thruPoint = null;
        private PointEntryHolder m_endPoint = null;
        private PointEntryHolder m_startPoint = null;
        /// <summary>
        /// The taper method decides which two of length, offset and ratio define the taper.
        /// GetTaperDefinition and SetPassiveEntries both switch on it with the same three pairings.
        /// </summary>
        private OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> m_backTaperDefinitionMethod = null;
        private EntryHolder<DistanceEntry> m_backTaperLength = null;
        private EntryHolder<SignedDistanceEntry> m_backTaperOffset = null;
        private EntryHolder<RatioEntry> m_backTaperRatio = null;
        /// <summary>
        /// The transition radius is paired with whichever of curve length, deflection or delta R
        /// the curve method selects, and is always passed as the second entry of a curve
        /// TransitionDefinition.
        /// </summary>
        private EntryHolder<RadiusEntry> m_backTransitionRadius = null;
        private EntryHolder<DistanceEntry> m_backTransitionCurveLength = null;
        private EntryHolder<AngleEntry> m_backTransitionCurveDeflection = null;
        private EntryHolder<DistanceEntry> m_backTransitionCurveDeltaR = null;
        /// <summary>
        /// InitializeNullEntries defaults this ratio to 1.00. SetRadiusValue and
        /// SetBackRadiusRatioValue multiply the arc radius by its DecimalRatio to get the
        /// transition radius.
        /// </summary>
        private EntryHolder<NaturalRatioEntry> m_backRadiusRatio = null;
        private EntryHolder<DistanceEntry> m_backTransitionIntermediateElementLength = null;
        /// <summary>
        /// The ahead spiral holders describe a second spiral after the intermediate element, used
        /// only for the DoubleSpiral geometry. SetPassiveEntries always leaves them passive, so
        /// UpdatePassiveEntries recomputes them from the rule.
        /// </summary>
        private OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> m_backTransitionAheadSpiralDefinitionMethod = null;
        private EntryHolder<DistanceEntry> m_backTransitionAheadSpiralLength = null;
        private EntryHolder<DoubleEntry> m_backTransitionAheadSpiralParameter = null;
        private EntryHolder<DoubleEntry> m_backTransitionAheadSpiralRL = null;
        private EntryHolder<AngleEntry> m_backTransitionAheadSpiralDeflection = null;
        private EntryHolder<DistanceEntry> m_backTransitionAheadSpiralDeltaR = null;
        /// <summary>
        /// These report-only values are reset to zero on every InitializeNullEntries call, unlike
        /// the other holders. UpdatePassiveEntries overwrites them only when the rule yields a
        /// valid fillet or an intermediate arc.
        /// </summary>
        private EntryHolder<DistanceEntry> m_totalLength = null;
        private EntryHolder<AngleEntry> m_arcSweepAngle = null;
        private EntryHolder<DistanceEntry> m_arcTangent = null;
        private EntryHolder<DistanceEntry> m_totalTangent = null;
        private EntryHolder<AngleEntry> m_arcDeflection = null;
        private EntryHolder<AngleEntry> m_totalDeflection = null;
        private EntryHolder<DirectionEntry> m_startDirection = null;
        /// <summary>
        /// The inline defaults are replaced in SetEntries1, which both constructors call. m_isMajor
        /// stays false there, but m_isForward becomes true, so true is the effective starting value
        /// of IsForward.
        /// </summary>
        private BoolEntryHolder m_isReversedArc = new BoolEntryHolder(new BoolEntry(false));
        private BoolEntryHolder m_isMajor = new BoolEntryHolder(new BoolEntry(false));
        private BoolEntryHolder m_isForward = new BoolEntryHolder(new BoolEntry(false));
        private EntryHolder<DirectionEntry> m_endDirection = null;
        /// <summary>
        /// InitializeNullEntries defaults the hand to BackRight. SetHandValue sets it, and
        /// UpdatePassiveEntries recomputes it from the arc's sweep angle while the holder is
        /// passive.
        /// </summary>
        private OptionEntryHolder<OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand>> m_hand = null;
        /// <summary>
        /// A null constraint means the plain Point method in EndPointConstraintMethod and
        /// StartPointConstraintMethod.
        /// </summary>
        private ConstructionConstraint m_endPointConstraint = null;
        private ConstructionConstraint m_startPointConstraint = null;
        /// <summary>
        /// The mode flag is passed to both ArcFromElementRule constructors. InitializeNullEntries
        /// defaults it to false when it is unset.
        /// </summary>
        private BoolEntryHolder m_mode = null;
        /// <summary>
        /// Set only by Install, from the plan space. UpdateRule hands it to every newly built rule.
        /// </summary>
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        /// <summary>
        /// One-shot flag. When true, the next UpdateRule builds a fresh rule even though one
        /// exists, and then clears the flag back to false.
        /// </summary>
        private bool m_forceNewRuleOnUpdate = false;
        #endregion
        #region Public Properties

        /// <summary>
        /// Gets the back transition geometry type.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>> BackTransitionGeometryType
            {
            get
                {
                return m_backTransitionGeometryType;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> BackTransitionGeometryTypeNoDoubleSpiral
            {
            get
                {
                return m_backTransitionGeometryTypeNoDoubleSpiral;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> BackSpiralTransitionDefinition
            {
            get
                {
                return m_backSpiralTransitionDefinition;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> BackCurveTransitionDefinition
            {
            get
                {
                return m_backCurveTransitionDefinition;
                }
            }

        /// <summary>
        /// Gets the arc radius entry holder.
        /// </summary>		
        /// <remarks>
        /// This is the radius of the intermediate arc element.
        /// </remarks>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<RadiusEntry> Radius
            {
            get
                {
                return m_radius;
                }
            }

        /// <summary>
        /// Gets the arc length entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> ArcLength
            {
            get
                {
                return m_arcLength;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public BoolEntryHolder IsMajor
            {
            get
                {
                return m_isMajor;
                }
            set
                {
                m_isMajor = value;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public BoolEntryHolder IsForward
            {
            get
                {
                return m_isForward;
                }
            set
                {
                m_isForward = value;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public BoolEntryHolder IsReversedArc
            {
            get
                {
                return m_isReversedArc;
                }
            set
                {
                m_isReversedArc = value;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public OptionEntryHolder<OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand>> Handd
            {
            get
                {
                return m_hand;
                }
            }

        /// <summary>
        /// Gets the through point entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public PointEntryHolder ThruPoint
            {
            get
                {
                // The getter makes sure a holder exists before returning it, so callers such as
                // UpdateSwitchableEntries can set IsPassive on it without a null check.
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);

                return m_thruPoint;
                }
            }

        /// <summary>
        /// Gets the end point entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public PointEntryHolder EndPoint
            {
            get
                {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);

                return m_endPoint;
                }
            }

        /// <summary>
        /// Gets the start point entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public PointEntryHolder StartPoint
            {
            get
                {
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);

                return m_startPoint;
                }
            }

        /// <summary>
        /// Gets the back taper definition method entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public OptionEntryHolder<OptionEntry<TaperDefinitionMethod>> BackTaperDefinitionMethod
            {
            get
                {
                return m_backTaperDefinitionMethod;
                }
            }

        public TaperDefinitionMethod m_backTaperDefinitionMethodValue
            {
            get
                {
                // Reads straight through the holder, so this depends on
                // m_backTaperDefinitionMethod having been set. InitializeNullEntries sets it to
                // None when a rule supplies nothing.
                return m_backTaperDefinitionMethod.Entry.Value;
                }
            }

        /// <summary>
        /// Gets the back taper length entry holder.
        /// </summary> 
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> BackTaperLength
            {
            get
                {
                return m_backTaperLength;
                }
            }

        /// <summary>
        /// Gets the back taper offset entry holder.
        /// </summary>    
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<SignedDistanceEntry> BackTaperOffset
            {
            get
                {
                return m_backTaperOffset;
                }
            }

        /// <summary>
        /// Gets the back taper ratio entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<RatioEntry> BackTaperRatio
            {
            get
                {
                return m_backTaperRatio;
                }
            }

        /// <summary>
        /// Gets the back transition ahead spiral definition method entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> BackTransitionAheadSpiralDefinitionMethod
            {
            get
                {
                return m_backTransitionAheadSpiralDefinitionMethod;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> BackTransitionIntermediateElementLength
            {
            get
                {
                return m_backTransitionIntermediateElementLength;
                }
            }

        /// <summary>
        /// Gets the transition intermediate arc length entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> BackTransitionAheadSpiralLength
            {
            get
                {
                return m_backTransitionAheadSpiralLength;
                }
            }

        /// <summary>
        /// Gets the transition intermediate arc parameter entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DoubleEntry> BackTransitionAheadSpiralParameter
            {
            get
                {
                return m_backTransitionAheadSpiralParameter;
                }
            }

        /// <summary>
        /// Gets the transition intermediate arc r * l entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DoubleEntry> BackTransitionAheadSpiralRL
            {
            get
                {
                return m_backTransitionAheadSpiralRL;
                }
            }

        /// <summary>
        /// Gets the transition intermediate arc deflection angle entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<AngleEntry> BackTransitionAheadSpiralDeflection
            {
            get
                {
                return m_backTransitionAheadSpiralDeflection;
                }
            }

        /// <summary>
        /// Gets the transition intermediate arc delta r entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> BackTransitionAheadSpiralDeltaR
            {
            get
                {
                return m_backTransitionAheadSpiralDeltaR;
                }
            }

        /// <summary>
        /// Gets the transition arc radius entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<RadiusEntry> BackTransitionRadius
            {
            get
                {
                return m_backTransitionRadius;
                }
            }

        /// <summary>
        /// Gets the transition arc length entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> BackTransitionCurveLength
            {
            get
                {
                return m_backTransitionCurveLength;
                }
            }

        /// <summary>
        /// Gets the transition arc deflection angle entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<AngleEntry> BackTransitionCurveDeflection
            {
            get
                {
                return m_backTransitionCurveDeflection;
                }
            }

        /// <summary>
        /// Gets the transition arc delta r entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> BackTransitionCurveDeltaR
            {
            get
                {
                return m_backTransitionCurveDeltaR;
                }
            }

        /// <summary>
        /// Gets the back radius ratio entry holder.
        /// </summary>
        /// <remarks>
        /// This value, if set (in an Arc Ratio transition) sets the radius of the
        ///  transition arc equal to m_radius * m_backRadiusRatio.
        /// </remarks>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<NaturalRatioEntry> BackRadiusRatio
            {
            get
                {
                return m_backRadiusRatio;
                }
            }

        /// <summary>
        /// Gets the total arc geometry length entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> TotalLength
            {
            get
                {
                return m_totalLength;
                }
            }

        /// <summary>
        /// Gets the arc sweep angle entry holder.
        /// </summary>		
        /// <remarks>
        /// The reported sweep angle of the intermediate arc.
        /// </remarks>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<AngleEntry> ArcSweepAngle
            {
            get
                {
                return m_arcSweepAngle;
                }
            }

        /// <summary>
        /// Gets the arc tangent entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> ArcTangent
            {
            get
                {
                return m_arcTangent;
                }
            }

        /// <summary>
        /// Gets the total tangent entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DistanceEntry> TotalTangent
            {
            get
                {
                return m_totalTangent;
                }
            }

        /// <summary>
        /// Gets the arc deflection angle entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<AngleEntry> ArcDeflection
            {
            get
                {
                return m_arcDeflection;
                }
            }

        /// <summary>
        /// Gets the total deflection entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<AngleEntry> TotalDeflection
            {
            get
                {
                return m_totalDeflection;
                }
            }

        /// <summary>
        /// Gets the start direction entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DirectionEntry> StartDirection
            {
            get
                {
                return m_startDirection;
                }
            }

        /// <summary>
        /// Gets the end direction entry holder.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public EntryHolder<DirectionEntry> EndDirection
            {
            get
                {
                return m_endDirection;
                }
            }

        /// <summary>
        /// Gets a value indicating whether this instance is the back spiral transition type.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool IsBackSpiral
            {
            get
                {
                // True when the back method is one of the five spiral methods listed in
                // IsSpiralBasedTransition. The curve methods and None give false.
                return this.IsSpiralBasedTransition(this.BackTransitionDefinitionMethod.Entry.Value);
                }
            }

        /// <summary>
        /// Gets a value indicating whether this instance is the ahead spiral transition type.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool IsAheadSpiral
            {
            get
                {
                // Tests the ahead method holder. SetEntries fills that holder from the rule's back
                // transition method, so with a loaded rule this usually matches IsBackSpiral.
                return this.IsSpiralBasedTransition(m_backTransitionAheadSpiralDefinitionMethod.Entry.Value);
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public BoolEntryHolder mode
            {
            get
                {
                return m_mode;
                }
            set
                {
                m_mode = value;
                }
            }

        #endregion Public Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ArcFromElementRuleController"/> class.
        /// </summary>
        public ArcFromElementRuleController()
            : base()
            {
            // With no rule to load from, every holder gets its default first. SetEntries1 then
            // sees a non-null BackRadiusRatio holder, so any curve method maps to ArcRatio here
            // rather than CircularArc.
            InitializeNullEntries();
            SetEntries1();
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="ArcFromElementRuleController"/> class.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="arcFromElementRule">The arc from element rule.</param>
        /// <param name="defaultSpiralType">Default type of the spiral.</param>
        public ArcFromElementRuleController(IObjectTracker objectSpace, ArcFromElementRule arcFromElementRule, Bentley.RalmeNo.LinearGeometry.SpiralType defaultSpiralType)
            : base(objectSpace, arcFromElementRule, defaultSpiralType)
            {
            // If SetEntries throws partway through, the finally block still fills every holder
            // left null. Any exception then propagates, and SetPassiveEntries is not reached.
            try
                {
                // set the geometric object space - this is required for several methods
                this.SetGeometricSpace(arcFromElementRule.TargetTwoDSpace);

                this.SetEntries();

                // derive the geometry options from the loaded method before defaults fill the ratio
                this.SetEntries1();

                // The back element is taken from the rule after the entries are loaded.
                // UpdatePassiveEntries later reads it to get the back radius.
                m_backElement = arcFromElementRule.BackElement;
                }
            finally
                {    // something may have failed after we modified the m_* vars
                // Runs on both the success and the failure path, so no holder field stays null
                // once the constructor returns normally.
                this.InitializeNullEntries();
                }

            // Requires CurrentRule and all holders to be set, which is why it follows the
            // try/finally. It recomputes which holders are active and then refreshes the passive
            // values from the rule's geometry.
            this.SetPassiveEntries();
            }
        #endregion

        #region Public Methods

        public void Install(IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace, ILinearEntity2dFactory factory)
            {
            // Order matters here. The linear entity factory and the constrained point factory must
            // be set before the first UpdateRule that builds a new rule, because both are passed
            // to the ArcFromElementRule constructor.
            this.InstallInternal(objectSpace, civilModel);

            this.SetLinearEntity2dFactory(factory);

            this.SetGeometricSpace(planSpace);

            // The constrained point factory comes from the same plan space that is set as the
            // geometric space just above.
            this.m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory();
            }

        public void SetEndPointConstraint(ConstructionConstraint pointConstraint)
            {
            m_endPointConstraint = pointConstraint;
            }

        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
            {
            m_startPointConstraint = pointConstraint;
            }

        [System.Xml.Serialization.XmlIgnore]
        public ConstructionConstraintMethod EndPointConstraintMethod
            {
            get
                {
                // No constraint set means the point is taken as given, reported as
                // ConstructionConstraintMethod.Point.
                if (null == m_endPointConstraint)
                    return ConstructionConstraintMethod.Point;

                return m_endPointConstraint.Method;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public ConstructionConstraintMethod StartPointConstraintMethod
            {
            get
                {
                if (null == m_startPointConstraint)
                    return ConstructionConstraintMethod.Point;

                return m_startPointConstraint.Method;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public ConstructionConstraint EndPointConstraint
            {
            get
                {
                // With no constraint set, a new empty constraint is returned on each call and is
                // not stored. Changes made to it are lost; use SetEndPointConstraint to keep one.
                if (null == m_endPointConstraint)
                    return new ConstructionConstraint();
                return m_endPointConstraint;
                }
            }

        [System.Xml.Serialization.XmlIgnore]
        public ConstructionConstraint StartPointConstraint
            {
            get
                {
                if (null == m_startPointConstraint)
                    return new ConstructionConstraint();
                return m_startPointConstraint;
                }
            }

        /// <summary>
        /// Sets the arc radius value and updates, if needed, the ArcRatio back transition definition to maintain its radius ratio to the ArcFromElement.
        /// </summary> 
        /// <param name="val">Arc radius entry to assign.</param>
        public void SetRadiusValue(RadiusEntry val)
            {
            // The radius is read from m_radius, not from val, so callers must write the holder's
            // entry before calling.
            this.CurrentRule.SetRadius(this.m_radius.Entry);

            if (null != this.CurrentRule.BackRadiusRatio)
                {
                // Keeps the arc-ratio transition in proportion to the arc. For example, a radius
                // of 500 with a ratio whose DecimalRatio is 1.5 sets the back transition radius to
                // 750. The branch runs only when the rule already holds a ratio entry.
                this.CurrentRule.BackTransitionRadius.Value = this.m_radius.Entry.Value * this.m_backRadiusRatio.Entry.Value.DecimalRatio;
                }
            }

        /// <summary>
        /// Sets the arc length value.
        /// </summary>
        /// <param name="val">Arc length entry to assign.</param>
        public void SetArcLengthValue(DistanceEntry val)
            {
            // Like the other per-value setters, this pushes the holder's entry and ignores val.
            this.CurrentRule.SetArcLength(this.m_arcLength.Entry);
            }

        /// <summary>
        /// Sets the arc turning hand value.
        /// </summary>
        /// <param name="val">The Hand for the back arc.  Negative for back-right, 1 for back-left .</param>
        public void SetHandValue(int val)
            {
            // A hand alone cannot fix the arc, so a passive radius is first made active and
            // written into the rule. That gives the construction a radius to work with before the
            // hand changes.
            if (m_radius.IsPassive)
                {
                this.m_radius.IsPassive = false;

                SetRadiusValue(m_radius.Entry); // establish a radius entry in the rule for the arc construction.
                }

            // Only -1 and 1 are mapped. Any other value, such as -2 or 0, leaves the current hand
            // unchanged, and the rule is still updated with that unchanged value.
            if (val == -1)
                {
                this.m_hand.Entry.Value = Hand.BackRight;
                }
            else if (val == 1)
                {
                this.m_hand.Entry.Value = Hand.BackLeft;
                }

            // Pushing the hand even when it did not change makes the rule re-evaluate with the
            // radius that may have just been added.
            this.CurrentRule.SetHand(m_hand.Entry);    // force an update of the rule.                            
            }

        public void SetArcSweepAngleValue(AngleEntry val)
            {
            // Pushes the sweep angle from the holder. UpdateSwitchableEntries decides separately
            // whether the sweep angle is the active arc value.
            this.CurrentRule.SetArcSweepAngle(this.m_arcSweepAngle.Entry);
            }

        /// <summary>
        /// Sets the back element offset value.
        /// </summary> 
        /// <param name="val">Value to assign.</param>
        public void SetBackOffsetValue(OffsetEntry val)
            {
            // don't update the rule - it may be out of date anyway and cause the transition to throw.
            // the offset will be picked up on the next Update call.
            return;
            }

        /// <summary>
        /// Sets the through point entry holder value.
        /// </summary>
        public void SetThruPoint()
            {
            // Only attaches the holder's entry when the rule has no through point yet. Once one is
            // attached, this method does nothing.
            if (null == this.CurrentRule.ThruPoint)
                    this.CurrentRule.SetThroughPoint(this.m_thruPoint.Entry);
            }

        /// <summary>
        /// Sets the end tangent direction entry holder value.
        /// </summary>
        /// <param name="value">Value to assign.</param>
        public void SetEndDirectionValue(DirectionEntry value)
            {
            // Same pattern as SetThruPoint: the end direction entry is handed to the rule only the
            // first time, when the rule has none.
            if (null == this.CurrentRule.EndDirection)
                this.CurrentRule.SetArcEndTangentDirection(m_endDirection.Entry);
            }

        /// <summary>
        /// Sets the end point entry holder value.
        /// </summary>
        public void SetEndPoint()
            {
            // Attaches the end point entry only when the rule lacks one. Otherwise the call does
            // nothing.
            if (null == this.CurrentRule.EndPoint)
                this.CurrentRule.SetEndPoint(m_endPoint.Entry);
            }

        /// <summary>
        /// Sets the start point entry and updates the rule if needed
        /// </summary>
        /// <param name="value">The Value.</param>
        public void SetStartPointCoordinateToProject(DPoint3d value)
            {
            // The given point is moved onto the back element, offset by the current back offset,
            // by projecting it along the perpendicular. The stored start point therefore always
            // lies on the offset back element.
            value = BackElement.Geometry.GetOffsetElement(BackOffset.Entry.Value).ProjectPointOnPerpendicular(value).Coordinates;

            this.m_startPoint.Entry.Value = value;

            // The projected value is always written into the holder. The rule receives the
            // holder's entry only if it has no start point yet.
            if (null == this.CurrentRule.StartPoint)
                this.CurrentRule.SetStartPoint(m_startPoint.Entry);
            }
        /// <summary>
        /// Sets the back taper definition method value 
        /// </summary>
        /// <param name="value">The TaperDefinitionMethod enumeration value to set.</param> 
        public void SetBackTaperDefinitionMethod(int value)
            {
            TaperDefinition definition;

            // The int is cast directly to the enum. Any value that is not one of the three
            // pairings, None included, installs an empty TaperDefinition, which removes the taper
            // from the rule.
            switch ((TaperDefinitionMethod)value)
                {
                case TaperDefinitionMethod.LengthOffset:
                    definition = new TaperDefinition(m_backTaperLength.Entry, m_backTaperOffset.Entry);
                    break;

                case TaperDefinitionMethod.LengthRatio:
                    definition = new TaperDefinition(m_backTaperLength.Entry, m_backTaperRatio.Entry);
                    break;

                case TaperDefinitionMethod.OffsetRatio:
                    definition = new TaperDefinition(m_backTaperOffset.Entry, m_backTaperRatio.Entry);
                    break;

                default:
                    definition = new TaperDefinition();
                    break;
                }

            // Installs the new taper at once. Callers do not refresh the passive taper values
            // here, unlike the single-value taper setters below.
            this.CurrentRule.SetBackTaperDefinition(definition);
            }

        /// <summary>
        /// Sets the back taper length value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTaperLengthValue(DistanceEntry val)
            {
            // this is a bit of a backdoor, and it is a bit late to be worrying about this now.
            if (this.CurrentRule.BackTaperDefinitionMethod.Value == TaperDefinitionMethod.OffsetRatio)
                {
                // The rebuilt definition pairs length with offset, whatever the rule's current
                // method. When the rule's taper is not OffsetRatio, the rule is not changed and
                // only the passive display values are refreshed.
                TaperDefinition definition = new TaperDefinition(m_backTaperLength.Entry, m_backTaperOffset.Entry);
                this.CurrentRule.SetBackTaperDefinition(definition);
                }

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back taper offset value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTaperOffsetValue(SignedDistanceEntry val)
            {
            // this is a bit of a backdoor, and it is a bit late to be worrying about this now.
            if (this.CurrentRule.BackTaperDefinitionMethod.Value == TaperDefinitionMethod.LengthRatio)
                {
                // Reached only when the rule's taper method is LengthRatio. The taper is rebuilt
                // from the current length and offset holders, and any other method leaves the rule
                // untouched.
                TaperDefinition definition = new TaperDefinition(m_backTaperLength.Entry, m_backTaperOffset.Entry);
                this.CurrentRule.SetBackTaperDefinition(definition);
                }

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back taper ratio value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTaperRatioValue(RatioEntry val)
            {
            // this is a bit of a backdoor, and it is a bit late to be worrying about this now.
            if (this.CurrentRule.BackTaperDefinitionMethod.Value == TaperDefinitionMethod.LengthOffset)
                {
                // Reached only when the rule's taper method is LengthOffset. The taper is rebuilt
                // as a length-and-ratio pair from the current holders.
                TaperDefinition definition = new TaperDefinition(m_backTaperLength.Entry, m_backTaperRatio.Entry);
                this.CurrentRule.SetBackTaperDefinition(definition);
                }

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition definition method.
        /// </summary>
        /// <param name="value">The Transition Definition Method enumeration value to set.</param>
        public void SetBackTransitionDefinitionMethod(int value)
            {
            TransitionDefinition definition;
            TransitionDefinition definitionAhead = new TransitionDefinition();

            // The spiral type comes from the base controller and is shared by the back spiral and
            // any ahead spiral built below.
            SpiralType spiralType = this.GetBackSpiralType();

            // For each spiral method the back definition uses the matching back spiral holder. An
            // ahead spiral of the same method is added only when the ahead method is not None.
            // Curve methods pair their value with the transition radius, and unknown values give
            // an empty definition.
            switch ((TransitionDefinitionMethod)value)
                {
                case TransitionDefinitionMethod.SpiralDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, BackTransitionSpiralDeflection.Entry, spiralType);

                    // Starting as an empty definition means a None ahead method, or any curve
                    // method, installs an empty ahead transition.
                    if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
                        definitionAhead = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionAheadSpiralDeflection.Entry, spiralType);
                    break;

                case TransitionDefinitionMethod.SpiralDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, BackTransitionSpiralDeltaR.Entry, spiralType);

                    if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
                        definitionAhead = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionAheadSpiralDeltaR.Entry, spiralType);
                    break;

                case TransitionDefinitionMethod.SpiralLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, BackTransitionSpiralLength.Entry, spiralType);

                    if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
                        definitionAhead = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionAheadSpiralLength.Entry, spiralType);
                    break;

                case TransitionDefinitionMethod.SpiralParameter:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, BackTransitionSpiralParameter.Entry, spiralType);

                    if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
                        definitionAhead = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionAheadSpiralParameter.Entry, spiralType);
                    break;

                case TransitionDefinitionMethod.SpiralRL:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, BackTransitionSpiralRL.Entry, spiralType);
                    if (m_backTransitionAheadSpiralDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
                        definitionAhead = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionAheadSpiralRL.Entry, spiralType);
                    break;

                case TransitionDefinitionMethod.CurveDeflection:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry);
                    break;

                case TransitionDefinitionMethod.CurveDeltaR:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
                    break;

                case TransitionDefinitionMethod.CurveLength:
                    definition = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry);
                    break;

                default:
                    definition = new TransitionDefinition();
                    break;
                }

            // The back definition is installed first, then the ahead definition together with the
            // intermediate element length.
            this.CurrentRule.SetBackTransitionDefinition(definition);

            if (definitionAhead != null)
                this.CurrentRule.SetBackTransitionAheadTransitionDefinition(definitionAhead, this.BackTransitionIntermediateElementLength.Entry);
            }

        /// <summary>
        /// Sets the back transition ahead spiral length value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionAheadSpiralLengthValue(DistanceEntry val)
            {
            // Editing any ahead spiral value rebuilds the whole ahead definition with that value's
            // method. This can switch the ahead spiral's method, for example from SpiralLength to
            // SpiralRL.
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionAheadSpiralLength.Entry, this.GetBackSpiralType());
            this.CurrentRule.SetBackTransitionAheadTransitionDefinition(definition, this.BackTransitionIntermediateElementLength.Entry);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition ahead spiral parameter value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionAheadSpiralParameterValue(DoubleEntry val)
            {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionAheadSpiralParameter.Entry,
                                                                        this.GetBackSpiralType());
            this.CurrentRule.SetBackTransitionAheadTransitionDefinition(definition, this.BackTransitionIntermediateElementLength.Entry);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition ahead spiral RL value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionAheadSpiralRLValue(DoubleEntry val)
            {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionAheadSpiralRL.Entry,
                                                                       this.GetBackSpiralType());
            this.CurrentRule.SetBackTransitionAheadTransitionDefinition(definition, this.BackTransitionIntermediateElementLength.Entry);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition ahead spiral deflection value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionAheadSpiralDeflectionValue(AngleEntry val)
            {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionAheadSpiralDeflection.Entry,
                                                                       this.GetBackSpiralType());
            this.CurrentRule.SetBackTransitionAheadTransitionDefinition(definition, this.BackTransitionIntermediateElementLength.Entry);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition ahead spiral delta r value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionAheadSpiralDeltaRValue(DistanceEntry val)
            {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionAheadSpiralDeltaR.Entry,
                                                                       this.GetBackSpiralType());
            this.CurrentRule.SetBackTransitionAheadTransitionDefinition(definition, this.BackTransitionIntermediateElementLength.Entry);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        public void SetBackTransitioIntermediateElementValue(DistanceEntry val)
            {
            // Unlike the other setters, this one stores val in the holder before passing it to the
            // rule, so the holder and the rule share the same entry.
            m_backTransitionIntermediateElementLength.Entry = val;
            CurrentRule.SetBackTransitionIntermediateElementLength(val);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition radius value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionRadiusValue(RadiusEntry val)
            {
            // don't update the rule in the UI - it is out of date anyway and will cause the rule to throw.  It will be updated with the 
            // next Update call.			
            return;
            }

        /// <summary>
        /// Sets the back transition curve length value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionCurveLengthValue(DistanceEntry val)
            {
            // Editing a curve value rebuilds the back definition with that method, paired with the
            // current transition radius holder. A CurveLength edit therefore makes the rule's
            // method CurveLength.
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, m_backTransitionCurveLength.Entry, m_backTransitionRadius.Entry);
            this.CurrentRule.SetBackTransitionDefinition(definition);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition curve deflection value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionCurveDeflectionValue(AngleEntry val)
            {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeflection, m_backTransitionCurveDeflection.Entry, m_backTransitionRadius.Entry);
            this.CurrentRule.SetBackTransitionDefinition(definition);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back transition curve delta r value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackTransitionCurveDeltaRValue(DistanceEntry val)
            {
            TransitionDefinition definition = new TransitionDefinition(TransitionDefinitionMethod.CurveDeltaR, m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
            this.CurrentRule.SetBackTransitionDefinition(definition);

            // always return passives into the ui.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Sets the back radius ratio value.
        /// </summary>
        /// <param name="val">Value to assign.</param>
        public void SetBackRadiusRatioValue(NaturalRatioEntry val)
            {
            // Order matters here. The ratio is stored first, then the transition radius is
            // recomputed from it, and the arc radius is re-sent last so the rule re-evaluates with
            // both. For example, a radius of 200 with DecimalRatio 2 gives a transition radius of
            // 400.
            this.CurrentRule.SetBackRadiusRatio(m_backRadiusRatio.Entry);
            this.CurrentRule.BackTransitionRadius.Value = this.m_radius.Entry.Value * this.m_backRadiusRatio.Entry.Value.DecimalRatio;
            this.CurrentRule.SetRadius(this.m_radius.Entry);
            }

        public bool ForceNewRuleOnUpdate
            {
            set
                {
                // Write-only. The flag is read and cleared only in UpdateRule.
                m_forceNewRuleOnUpdate = value;
                }
            }

        public void SetTruncateOptionValue(IObjectTracker objectSpace, ElementExtendOrTrimElementOption val)
            {
            // SetTruncateOption is given the object space and the requested option, and the option
            // it returns is stored.
            m_truncateOption.Entry.Value = SetTruncateOption(objectSpace, val);
            }

        /// <summary>
        /// Updates the switchable entries.
        /// </summary>
        /// <remarks>
        /// Just handles maintaining active datapoints.
        /// </remarks>
        public void UpdateSwitchableEntries()
            {
            // At most one of the four arc values is pushed to the rule, chosen by priority: arc
            // length, then sweep angle, then end direction, and otherwise the end point. For
            // example, with arc length passive and sweep active, only the sweep angle is pushed.
            bool arcLength = false;
            bool arcSweep = false;
            bool endPoint = false;
            bool endDirection = false;
            bool radius = false;
            bool thruPoint = false;

            // make sure only one arc value is enabled.
            if (!this.ArcLength.IsPassive)
                arcLength = true;
            else if (!this.ArcSweepAngle.IsPassive)
                arcSweep = true;
            else if (!this.EndDirection.IsPassive)
                endDirection = true;
            else
                {
                // When the other three arc values are passive, the end point is forced active so
                // the arc always has one defining value.
                this.EndPoint.IsPassive = false;
                endPoint = true;
                }

            // check for radius/ throughpoint overfullup too.
            if (!this.Radius.IsPassive)
                radius = true;
            else if (!this.ThruPoint.IsPassive)
                thruPoint = true;

            // Exactly one of the four flags is true at this point, so this guard always passes and
            // the matching value is pushed.
            if (arcLength || arcSweep || endDirection || endPoint)
                {
                if (arcLength)
                    this.CurrentRule.SetArcLength(this.ArcLength.Entry);
                if (arcSweep)
                    this.CurrentRule.SetArcSweepAngle(this.ArcSweepAngle.Entry);
                if (endDirection)
                    this.CurrentRule.SetArcEndTangentDirection(this.EndDirection.Entry);
                if (endPoint)
                    this.CurrentRule.SetEndPoint(this.EndPoint.Entry);
                }

            // Radius takes priority over through point. It is pushed only when the rule already
            // has a through point; otherwise it is left for the other setters.
            if (radius && this.CurrentRule.ThruPoint != null)
                this.CurrentRule.SetRadius(this.Radius.Entry);

            // Reached only when the radius is passive. The through point is pushed only if the
            // rule already holds a radius.
            if (thruPoint && this.CurrentRule.Radius != null)
                this.CurrentRule.SetThroughPoint(this.ThruPoint.Entry);
            }

        #endregion

        #region Inheritance

        /// <summary>
        /// Updates the rule.
        /// </summary>
        public override void UpdateRule()
            {
            // get our transition definition method
            BackTransitionDefinitionMethod.Entry.Value = this.GetBackTransitionDefinitionMethod();

            // get the transition definitions and element lengths
            TaperDefinition backTaper = this.GetTaperDefinition(m_backTaperDefinitionMethod.Entry.Value, m_backTaperLength.Entry, m_backTaperRatio.Entry, m_backTaperOffset.Entry);
            // The ahead definition and intermediate distance stay null unless a double spiral is
            // allowed and chosen, and intermediateDistance stays null in every other case.
            TransitionDefinition backTransition;
            TransitionDefinition backTransitionAhead = null;
            DistanceEntry intermediateDistance = null;
            // Curve, arc-ratio and None methods go through GetCurveTransitionDefinition. None
            // yields an empty definition there.
            if (!IsSpiralBasedTransition(BackTransitionDefinitionMethod.Entry.Value))
                {
                backTransition = this.GetCurveTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, m_backTransitionCurveLength.Entry, m_backTransitionCurveDeflection.Entry,
                                                                   m_backTransitionCurveDeltaR.Entry, m_backTransitionRadius.Entry);
                }
            else
                {
                backTransition = GetSpiralTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, BackTransitionSpiralLength.Entry, this.BackTransitionSpiralParameter.Entry,
                                                               BackTransitionSpiralDeflection.Entry, BackTransitionSpiralDeltaR.Entry, BackTransitionSpiralRL.Entry);

                // Both conditions are needed. The geometry type must be DoubleSpiral, and the back
                // element must allow it, which IsDoubleSpiralBasedTransitionAllowed tests by its
                // curvature at the start point. The ahead spiral reuses the back spiral's method
                // with the ahead holders.
                if (IsDoubleSpiralBasedTransitionAllowed() && this.BackTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.DoubleSpiral)
                    {
                    backTransitionAhead = GetSpiralTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, m_backTransitionAheadSpiralLength.Entry,
                                                                        this.BackTransitionAheadSpiralParameter.Entry, m_backTransitionAheadSpiralDeflection.Entry,
                                                                        m_backTransitionAheadSpiralDeltaR.Entry, m_backTransitionAheadSpiralRL.Entry);
                    intermediateDistance = m_backTransitionIntermediateElementLength.Entry;
                    }
                }

            // The rule is never given a null ahead definition. An empty one stands for no ahead
            // spiral.
            if (backTransitionAhead == null)
                backTransitionAhead = new TransitionDefinition();

            // create a new rule.
            if (null == CurrentRule || this.m_forceNewRuleOnUpdate == true)
                {
                // The arc-ratio rule constructor takes the radius ratio in place of the
                // intermediate distance and the ahead definition. The other constructor is used
                // for every other geometry type.
                if (this.BackTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.ArcRatio)
                    {
                    if (Radius.IsPassive)
                        {
                        // While the arc radius is passive, the transition's radius entry is given
                        // a fixed value of 1000.0 before the rule is built.
                        backTransition.RadiusEntry.Value = 1000.0;
                        }

                    CurrentRule = new ArcFromElementRule(this.CivilModel, this.StartPoint.Entry, this.ThruPoint.Entry, this.EndPoint.Entry,
                                                         this.BackElement, this.BackOffset.Entry, 
                                                         backTaper, backTransition,
                                                         this.BackRadiusRatio.Entry,
                                                         m_mode.Entry, m_hand.Entry, m_isReversedArc.Entry, m_isMajor.Entry, m_isForward.Entry,
                                                         m_truncateOption.Entry,
                                                         LinearEntity2dFactory,
                                                         m_constrainedPointFactory);
                    }
                else
                    {
                    CurrentRule = new ArcFromElementRule(this.CivilModel, this.StartPoint.Entry, this.ThruPoint.Entry, this.EndPoint.Entry,
                                                         this.BackElement, this.BackOffset.Entry, 
                                                         backTaper, backTransition,
                                                         intermediateDistance, backTransitionAhead,
                                                         m_mode.Entry, m_hand.Entry, m_isReversedArc.Entry, m_isMajor.Entry, m_isForward.Entry,
                                                         m_truncateOption.Entry,
                                                         LinearEntity2dFactory,
                                                         m_constrainedPointFactory);
                    }

                // The flag is cleared only after a rule has been built. If either constructor
                // throws, it stays set for the next call.
                m_forceNewRuleOnUpdate = false;
                return;
                }

            // modify the definitions in the rule.
            //      the update code will validate the rule before committing.
            ArcFromElementRule rule = this.CurrentRule;
            // Updating an existing rule replaces the taper, the transition and the ahead
            // transition, in that order, with the definitions built above.
            rule.SetBackTaperDefinition(backTaper);
            rule.SetBackTransitionDefinition(backTransition);
            rule.SetBackTransitionAheadTransitionDefinition(backTransitionAhead, intermediateDistance);

            // The hand is re-sent so the rule picks it up after its definitions change.
            rule.SetHand(this.m_hand.Entry);

            // Finishes by pushing the active arc value and the radius or through point. This step
            // runs only on the update path, not when a new rule is built.
            UpdateSwitchableEntries();
            }
        #endregion Inheritance

        #region Internal Methods

        /// <summary>
        /// Gets the target linear entity2d for the current rule.
        /// </summary>
        internal LinearEntity2d TargetLinearEntity2d
            {
            get
                {
                // No rule means no target entity, so null is returned instead of reading from a
                // null rule.
                if (null == CurrentRule)
                    return null;
                return CurrentRule.TargetLinearEntity;
                }
            }

        /// <summary>
        /// Gets the target fillet arc.  
        /// In the event of component processing, this may be garbage.  
        /// Best use.. fillet arc geometry based ui elements (radius, etc).
        /// </summary>
        private Bentley.RalmeNo.LinearGeometry.LinearElement TargetFillet
            {
            get
                {
                // Returns null unless the rule has a target entity in the Valid state. Callers
                // such as UpdatePassiveEntries skip the fillet-based values when it is null.
                if (null == CurrentRule ||
                    null == CurrentRule.TargetLinearEntity ||
                    CurrentRule.TargetLinearEntity.State != Bentley.RalmeNo.GeometryModel.State.Valid)
                    return null;

                return CurrentRule.TargetLinearEntity.BaseGeometry;
                }
            }

        internal TaperDefinition GetTaperDefinition(TaperDefinitionMethod method, DistanceEntry lengthEntry, RatioEntry ratioEntry, SignedDistanceEntry offsetEntry)
            {
            TaperDefinition definition;

            // Same pairings as SetBackTaperDefinitionMethod, but the definition is returned
            // instead of installed. None or any unknown method gives an empty TaperDefinition.
            switch (method)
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

        internal TransitionDefinition GetSpiralTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, DoubleEntry aEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry)
            {
            Bentley.RalmeNo.Model.Entry backEntry;

            // Picks the single entry that defines the spiral for the given method. Curve methods
            // and None leave it null.
            switch (method)
                {
                case TransitionDefinitionMethod.SpiralParameter:
                    backEntry = aEntry;
                    break;

                case TransitionDefinitionMethod.SpiralLength:
                    backEntry = lengthEntry;
                    break;

                case TransitionDefinitionMethod.SpiralDeflection:
                    backEntry = deflectionEntry;
                    break;

                case TransitionDefinitionMethod.SpiralDeltaR:
                    backEntry = deltaREntry;
                    break;

                case TransitionDefinitionMethod.SpiralRL:
                    backEntry = RLEntry;
                    break;

                default:
                    backEntry = null;
                    break;
                }

            // A null entry means the method is not a spiral method, and an empty definition is
            // returned instead.
            if (null == backEntry)
                return new TransitionDefinition();

            return new TransitionDefinition(method, backEntry, GetBackSpiralType());
            }

        internal TransitionDefinition GetCurveTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, RadiusEntry radiusEntry)
            {
            Bentley.RalmeNo.Model.Entry backEntry;

            // Only the three curve methods select an entry. Spiral methods and None leave it null,
            // and an empty definition is returned.
            switch (method)
                {
                case TransitionDefinitionMethod.CurveLength:
                    backEntry = lengthEntry;
                    break;

                case TransitionDefinitionMethod.CurveDeflection:
                    backEntry = deflectionEntry;
                    break;

                case TransitionDefinitionMethod.CurveDeltaR:
                    backEntry = deltaREntry;
                    break;

                default:
                    backEntry = null;
                    break;
                }

            if (null == backEntry)
                return new TransitionDefinition();

            return new TransitionDefinition(method, backEntry, radiusEntry);
            }

        /// <summary>
        /// Determines whether the given transition definition method describes a spiral.
        /// </summary>
        /// <param name="method">The transition definition method.</param>
        /// <returns><c>true</c> for any spiral based method; otherwise, <c>false</c>.</returns>
        internal bool IsSpiralBasedTransition(TransitionDefinitionMethod method)
            {
            // Exactly five methods count as spiral based. The three curve methods and None return
            // false.
            return method == TransitionDefinitionMethod.SpiralDeflection ||
                   method == TransitionDefinitionMethod.SpiralDeltaR ||
                   method == TransitionDefinitionMethod.SpiralLength ||
                   method == TransitionDefinitionMethod.SpiralParameter ||
                   method == TransitionDefinitionMethod.SpiralRL;
            }

        #endregion Internal Methods

        #region

        private void SetEntries1()
            {
            // Both geometry values start at None and stay None when the back transition method is
            // None.
            ArcTransitionCurveAllowedGeometry geom = ArcTransitionCurveAllowedGeometry.None;
            FilletTransitionGeometry geomNoDoubleSpiral = FilletTransitionGeometry.None;

            // The initial geometry choice is derived from the method. Any spiral method maps to
            // Spiral, or to DoubleSpiral when the rule has a defined ahead spiral. A curve method
            // with a ratio holder maps to ArcRatio, and otherwise to CircularArc. No method maps to None.
            if (this.BackTransitionDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
                {
                if (this.IsSpiralBasedTransition(this.BackTransitionDefinitionMethod.Entry.Value))
                    {
                    // A spiral method maps to DoubleSpiral only when a rule exists and its ahead
                    // spiral definition is defined. With no rule it maps to Spiral.
                    geom = (null != this.CurrentRule && this.CurrentRule.GetBackTransitionAheadSpiralDefinition().IsDefined) ? ArcTransitionCurveAllowedGeometry.DoubleSpiral : ArcTransitionCurveAllowedGeometry.Spiral;
                    geomNoDoubleSpiral = FilletTransitionGeometry.Spiral;
                    }
                else if (null != BackRadiusRatio)
                    {
                    geom = ArcTransitionCurveAllowedGeometry.ArcRatio;
                    geomNoDoubleSpiral = FilletTransitionGeometry.ArcRatio;
                    }
                else
                    {
                    geom = ArcTransitionCurveAllowedGeometry.CircularArc;
                    geomNoDoubleSpiral = FilletTransitionGeometry.CircularArc;
                    }
                }
         
            // Each option holder is created new and marked active, so the option values are always
            // editable. Any earlier holders are replaced.
            m_backTransitionGeometryType = new OptionEntryHolder<OptionEntry<ArcTransitionCurveAllowedGeometry>>(new OptionEntry<ArcTransitionCurveAllowedGeometry>(geom));
            m_backTransitionGeometryType.IsPassive = false;
            
            m_backTransitionGeometryTypeNoDoubleSpiral = new OptionEntryHolder<OptionEntry<FilletTransitionGeometry>>(new OptionEntry<FilletTransitionGeometry>(geomNoDoubleSpiral));
            m_backTransitionGeometryTypeNoDoubleSpiral.IsPassive = false;           

            // The spiral and curve definition options are both filled from the same method. The
            // one that does not apply falls back to Length; for example, a CurveDeltaR method
            // gives DeltaR for the curve option and Length for the spiral option.
            m_backSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>>(new OptionEntry<SpiralTransitionDefinition>(this.GetSpiralTransitionGeometry(this.BackTransitionDefinitionMethod.Entry.Value)));
            m_backSpiralTransitionDefinition.IsPassive = false;

            m_backCurveTransitionDefinition = new OptionEntryHolder<OptionEntry<CurveTransitionDefinition>>(new OptionEntry<CurveTransitionDefinition>(this.GetCurveTransitionGeometry(this.BackTransitionDefinitionMethod.Entry.Value)));
            m_backCurveTransitionDefinition.IsPassive = false;

            // These replace the inline field defaults. IsMajor starts false, IsForward starts
            // true, and both are active.
            m_isMajor = new BoolEntryHolder(new BoolEntry(false));
            m_isMajor.IsPassive = false;

            m_isForward = new BoolEntryHolder(new BoolEntry(true));
            m_isForward.IsPassive = false;
            }

        /// <summary>
        /// Sets the entries.
        /// values that are loaded in from a rule, but not returned by the constructors of the rule
        /// are set here
        /// </summary>
        private void SetEntries()
            {
            // CurrentRule must be non-null here, since it is read without a check. Both callers,
            // the rule-taking constructor and UpdateEntries, work with a loaded rule.
            TaperDefinition backTaper = this.CurrentRule.GetBackTaperDefinition();
            TransitionDefinition backTransition = this.CurrentRule.GetBackTransitionDefinition();
            TransitionDefinition backTransitionAhead = this.CurrentRule.GetBackTransitionAheadSpiralDefinition();

            // Values the rule defines are copied with ShallowCopy into new holders. Values it
            // lacks leave the field as it was, null after NullEntries, for InitializeNullEntries
            // to default.
            if (null != this.CurrentRule.Radius)
                m_radius = new EntryHolder<RadiusEntry>(this.CurrentRule.Radius.ShallowCopy() as RadiusEntry);

            if (null != this.CurrentRule.ArcEndTangentDirection)
                m_endDirection = new EntryHolder<DirectionEntry>(this.CurrentRule.ArcEndTangentDirection.ShallowCopy() as DirectionEntry);

            if (null != this.CurrentRule.ThruPoint)
                this.m_thruPoint = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.ThruPoint, this);

            // The end point is always filled. If the rule has none, it is taken from the current
            // fillet's end point and marked passive, which needs the rule's target entity to have
            // base geometry.
            if (null != this.CurrentRule.EndPoint)
                {
                this.m_endPoint = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.EndPoint, this);
                }
            else
                {
                // create one from the current fillet value
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this.CurrentRule.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates, this, false);
                // Marked passive because the value is derived from the fillet, not chosen by the
                // user.
                this.m_endPoint.IsPassive = true;
                }

            if (null != this.CurrentRule.StartPoint)
                this.m_startPoint = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.StartPoint, this);

            if (null != this.CurrentRule.ArcLength)
                this.m_arcLength = new EntryHolder<DistanceEntry>(this.CurrentRule.ArcLength.ShallowCopy() as DistanceEntry);

            if (null != this.CurrentRule.ArcSweepAngle)
                this.m_arcSweepAngle = new EntryHolder<AngleEntry>(this.CurrentRule.ArcSweepAngle.ShallowCopy() as AngleEntry);				

            if (null != this.CurrentRule.TruncateOption)
                this.m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(CurrentRule.TruncateOption);

            // The back offset is copied unconditionally, so this needs the rule's BackOffset to be
            // non-null.
            this.m_backOffset = new EntryHolder<OffsetEntry>(this.CurrentRule.BackOffset.ShallowCopy() as OffsetEntry);

            // The taper method wraps the rule's own option entry when there is one, and None
            // otherwise.
            if (null != this.CurrentRule.BackTaperDefinitionMethod)
                this.m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(this.CurrentRule.BackTaperDefinitionMethod);
            else
                this.m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));

            // Only the two entries that define the taper method are copied, cast to the types that
            // method uses. For example, LengthRatio copies the length and the ratio and leaves the
            // offset holder for InitializeNullEntries.
            if (null != backTaper)
                {
                switch (this.m_backTaperDefinitionMethod.Entry.Value)
                    {
                    case TaperDefinitionMethod.LengthOffset:
                        this.m_backTaperLength = new EntryHolder<DistanceEntry>((backTaper.Entry1 as DistanceEntry).ShallowCopy() as DistanceEntry);
                        this.m_backTaperOffset = new EntryHolder<SignedDistanceEntry>((backTaper.Entry2 as SignedDistanceEntry).ShallowCopy() as SignedDistanceEntry);
                        break;

                    case TaperDefinitionMethod.LengthRatio:
                        this.m_backTaperLength = new EntryHolder<DistanceEntry>((backTaper.Entry1 as DistanceEntry).ShallowCopy() as DistanceEntry);
                        this.m_backTaperRatio = new EntryHolder<RatioEntry>((backTaper.Entry2 as RatioEntry).ShallowCopy() as RatioEntry);
                        break;

                    case TaperDefinitionMethod.OffsetRatio:
                        this.m_backTaperOffset = new EntryHolder<SignedDistanceEntry>((backTaper.Entry1 as SignedDistanceEntry).ShallowCopy() as SignedDistanceEntry);
                        this.m_backTaperRatio = new EntryHolder<RatioEntry>((backTaper.Entry2 as RatioEntry).ShallowCopy() as RatioEntry);
                        break;
                    }
                }

            // The back transition method is set through the base property, and the matching switch
            // below copies only the entry that method uses.
            if (null != this.CurrentRule.BackTransitionDefinitionMethod)
                this.BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(this.CurrentRule.BackTransitionDefinitionMethod);
            else
                this.BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));

            // Spiral methods fill the base spiral holders. Curve methods also copy the transition
            // radius, since a curve definition needs both values.
            if (null != backTransition)
                {
                switch (this.BackTransitionDefinitionMethod.Entry.Value)
                    {
                    case TransitionDefinitionMethod.SpiralLength:
                        this.BackTransitionSpiralLength = new EntryHolder<DistanceEntry>((backTransition.Entry as DistanceEntry).ShallowCopy() as DistanceEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralParameter:
                        this.BackTransitionSpiralParameter = new EntryHolder<DoubleEntry>((backTransition.Entry as DoubleEntry).ShallowCopy() as DoubleEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralRL:
                        this.BackTransitionSpiralRL = new EntryHolder<DoubleEntry>((backTransition.Entry as DoubleEntry).ShallowCopy() as DoubleEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralDeflection:
                        this.BackTransitionSpiralDeflection = new EntryHolder<AngleEntry>((backTransition.Entry as AngleEntry).ShallowCopy() as AngleEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralDeltaR:
                        this.BackTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>((backTransition.Entry as DistanceEntry).ShallowCopy() as DistanceEntry);
                        break;

                    case TransitionDefinitionMethod.CurveLength:
                        m_backTransitionCurveLength = new EntryHolder<DistanceEntry>((backTransition.Entry as DistanceEntry).ShallowCopy() as DistanceEntry);
                        m_backTransitionRadius = new EntryHolder<RadiusEntry>(backTransition.RadiusEntry.ShallowCopy() as RadiusEntry);
                        break;

                    case TransitionDefinitionMethod.CurveDeflection:
                        m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>((backTransition.Entry as AngleEntry).ShallowCopy() as AngleEntry);
                        m_backTransitionRadius = new EntryHolder<RadiusEntry>(backTransition.RadiusEntry.ShallowCopy() as RadiusEntry);
                        break;

                    case TransitionDefinitionMethod.CurveDeltaR:
                        m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>((backTransition.Entry as DistanceEntry).ShallowCopy() as DistanceEntry);
                        m_backTransitionRadius = new EntryHolder<RadiusEntry>(backTransition.RadiusEntry.ShallowCopy() as RadiusEntry);
                        break;
                    }
                }

            // The ahead method holder is built from the rule's back transition method, the same
            // source as BackTransitionDefinitionMethod above, and is None when the rule has none.
            if (null != this.CurrentRule.BackTransitionDefinitionMethod)
                m_backTransitionAheadSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(this.CurrentRule.BackTransitionDefinitionMethod);
            else
                m_backTransitionAheadSpiralDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));

            // Ahead values are copied according to the ahead definition's own method, so only the
            // one ahead holder it uses is filled.
            if (null != backTransitionAhead)
                {
                switch (backTransitionAhead.DefinitionMethod)
                    {
                    case TransitionDefinitionMethod.SpiralLength:
                        this.m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>((backTransitionAhead.Entry as DistanceEntry).ShallowCopy() as DistanceEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralParameter:
                        this.m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>((backTransitionAhead.Entry as DoubleEntry).ShallowCopy() as DoubleEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralRL:
                        this.m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>((backTransitionAhead.Entry as DoubleEntry).ShallowCopy() as DoubleEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralDeflection:
                        this.m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>((backTransitionAhead.Entry as AngleEntry).ShallowCopy() as AngleEntry);
                        break;

                    case TransitionDefinitionMethod.SpiralDeltaR:
                        this.m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>((backTransitionAhead.Entry as DistanceEntry).ShallowCopy() as DistanceEntry);
                        break;
                    }
                }

            // Get the Back Radius Ratio if set
            if (null != this.CurrentRule.BackRadiusRatio)
                {
                // The ratio holder is set only when the rule has one. This is what lets
                // SetEntries1 tell ArcRatio from CircularArc in the constructor.
                this.m_backRadiusRatio = new EntryHolder<NaturalRatioEntry>(CurrentRule.BackRadiusRatio);
                }
            }

        /// <summary>
        /// Gets the method with which the back rule transition was defined.
        /// </summary>
        /// <returns>The Transition Definition Method.</returns>
        private TransitionDefinitionMethod GetBackTransitionDefinitionMethod()
            {
            // Spiral and DoubleSpiral share the spiral definition option. CircularArc and ArcRatio
            // share the curve definition option, and either may give a curve method.
            if (m_backTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.Spiral ||
                m_backTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.DoubleSpiral)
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
                // Maps the curve option to a method. For example, ArcRatio with Deflection gives
                // CurveDeflection.
                switch (m_backCurveTransitionDefinition.Entry.Value)
                    {
                    case CurveTransitionDefinition.Length:
                        return TransitionDefinitionMethod.CurveLength;

                    case CurveTransitionDefinition.DeltaR:
                        return TransitionDefinitionMethod.CurveDeltaR;

                    case CurveTransitionDefinition.Deflection:
                        return TransitionDefinitionMethod.CurveDeflection;
                    }
                }
            else if (m_backTransitionGeometryType.Entry.Value == ArcTransitionCurveAllowedGeometry.ArcRatio)
                {
                // ArcRatio uses the same mapping as CircularArc. What sets it apart is the
                // ratio-taking rule constructor in UpdateRule, not the method.
                switch ( m_backCurveTransitionDefinition.Entry.Value )
                    {
                    case CurveTransitionDefinition.Length:
                        return TransitionDefinitionMethod.CurveLength;

                    case CurveTransitionDefinition.DeltaR:
                        return TransitionDefinitionMethod.CurveDeltaR;

                    case CurveTransitionDefinition.Deflection:
                        return TransitionDefinitionMethod.CurveDeflection;
                    }
                }

            // Reached when the geometry type is None or an option value is not listed in the
            // matching switch.
            return TransitionDefinitionMethod.None;
            }

        private static FilletTransitionGeometry GetFilletTransitionGeometry(TransitionDefinitionMethod method)
            {
            // None maps to None, the three curve methods map to CircularArc, and every other
            // method maps to Spiral.
            if (method == TransitionDefinitionMethod.None)
                return FilletTransitionGeometry.None;
            else if (method == TransitionDefinitionMethod.CurveDeflection || method == TransitionDefinitionMethod.CurveDeltaR || method == TransitionDefinitionMethod.CurveLength)
                return FilletTransitionGeometry.CircularArc;
            else
                return FilletTransitionGeometry.Spiral;
            }

        private CurveTransitionDefinition GetCurveTransitionGeometry(TransitionDefinitionMethod method)
            {
            // Defaults to Length, so CurveLength, None and any spiral method all give Length.
            CurveTransitionDefinition defType = CurveTransitionDefinition.Length;

            switch (method)
                {
                case TransitionDefinitionMethod.CurveDeflection:
                    defType = CurveTransitionDefinition.Deflection;
                    break;

                case TransitionDefinitionMethod.CurveDeltaR:
                    defType = CurveTransitionDefinition.DeltaR;
                    break;
                }

            return defType;
            }

        private SpiralTransitionDefinition GetSpiralTransitionGeometry(TransitionDefinitionMethod method)
            {
            // Defaults to Length. Only Parameter, DeltaR, Deflection and RL are mapped explicitly.
            SpiralTransitionDefinition defType = SpiralTransitionDefinition.Length;

            switch (method)
                {
                case TransitionDefinitionMethod.SpiralParameter:
                    defType = SpiralTransitionDefinition.Parameter;
                    break;

                case TransitionDefinitionMethod.SpiralDeltaR:
                    defType = SpiralTransitionDefinition.DeltaR;
                    break;

                case TransitionDefinitionMethod.SpiralDeflection:
                    defType = SpiralTransitionDefinition.Deflection;
                    break;

                case TransitionDefinitionMethod.SpiralRL:
                    defType = SpiralTransitionDefinition.RL;
                    break;
                }

            return defType;
            }

        /// <summary>
        /// Initializes the null entries.
        /// </summary>
        private void InitializeNullEntries()
            {
            // The base entries are initialised first. This class's holders below are filled only
            // where still null, so values loaded by SetEntries are kept.
            InitializeBaseEntries();

            if (null != this.CurrentRule)
                {
                if (this.CurrentRule.TargetTwoDSpace == null)
                    {
                    }
                }

            // With a rule, the default comes from the rule's computed value. For example, the
            // radius comes from GetRadius, and without a rule the radius is 0.0.
            if (m_radius == null)
                {
                m_radius = new EntryHolder<RadiusEntry>(null != this.CurrentRule ? new RadiusEntry(this.CurrentRule.GetRadius()) : new RadiusEntry(0.0));
                }

            if (null == m_backOffset)
                {
                m_backOffset = new EntryHolder<OffsetEntry>(null != this.CurrentRule ? new OffsetEntry(this.CurrentRule.BackOffset.Value) : new OffsetEntry(0));
                }

            if (m_endDirection == null)
                m_endDirection = new EntryHolder<DirectionEntry>(null != this.CurrentRule ? new DirectionEntry(this.CurrentRule.GetEndDirection()) : new DirectionEntry(0.00));

            // The point holders are created here if undefined, so every point holder exists before
            // SetPassiveEntries sets IsPassive on them.
            PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);

            if (null == m_arcLength)
                m_arcLength = new EntryHolder<DistanceEntry>(null != this.CurrentRule ? new DistanceEntry(this.CurrentRule.GetArcLength()) : new DistanceEntry(0.00));

            if (null == m_arcSweepAngle)
                m_arcSweepAngle = new EntryHolder<AngleEntry>(null != this.CurrentRule ? new AngleEntry(this.CurrentRule.GetArcSweepAngle()) : new AngleEntry(0.00));

            // Defaults that have no rule source, such as the taper method, the taper values and
            // the transition values, start at None or zero.
            if (null == m_backTaperDefinitionMethod)
                {
                m_backTaperDefinitionMethod = new OptionEntryHolder<OptionEntry<TaperDefinitionMethod>>(new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None));
                }

            if (null == m_backTaperLength)
                {
                m_backTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
                }

            if (null == m_backTaperOffset)
                {
                m_backTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.00));
                }

            if (null == m_backTaperRatio)
                {
                m_backTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Bentley.RalmeNo.Objects.Ratio(0.00)));
                }

            if (null == m_backTransitionRadius)
                {
                m_backTransitionRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.00));
                }

            if (null == m_backTransitionCurveLength)
                {
                m_backTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
                }

            if (null == m_backTransitionCurveDeflection)
                {
                m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.00));
                }

            if (null == m_backTransitionCurveDeltaR)
                {
                m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
                }

            if (null == m_backTransitionAheadSpiralLength)
                {
                m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
                }

            if (null == m_backTransitionIntermediateElementLength)
                {
                m_backTransitionIntermediateElementLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
                }

            if (null == m_backTransitionAheadSpiralParameter)
                {
                m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(0.00));
                }

            if (null == m_backTransitionAheadSpiralRL)
                {
                m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.00));
                }

            if (null == m_backTransitionAheadSpiralDeflection)
                {
                m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.00));
                }

            if (null == m_backTransitionAheadSpiralDeltaR)
                {
                m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
                }

            // The ratio defaults to 1.00, so an arc-ratio transition with no loaded ratio starts
            // with the same radius as the arc.
            if (null == m_backRadiusRatio)
                {
                m_backRadiusRatio = new EntryHolder<NaturalRatioEntry>(new NaturalRatioEntry(new Bentley.RalmeNo.Objects.Ratio(1.00)));
                }

            // Hand defaults to BackRight and the truncate option to None when nothing set them.
            if (null == m_hand)
                {
                m_hand = new OptionEntryHolder<OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand>>(new OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand>(Bentley.RalmeNo.LinearGeometry.Hand.BackRight));
                }

            if (null == m_truncateOption)
                {
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None));
                }

            // These are replaced on every call, whatever they held, so old report values are
            // cleared until UpdatePassiveEntries recomputes them.
            m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
            m_arcTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
            m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.00));
            m_arcDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.00));
            m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.00));
            m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.00));

            // Mode defaults to false only when unset, so a value set through the mode property
            // survives later calls.
            if (null == m_mode)
                {
                m_mode = new BoolEntryHolder(new BoolEntry(false));
                }
            }

        private void NullEntries()
            {
            // Clears the loaded holders so that SetEntries can refill them from the rule. The
            // geometry option holders, the report holders and the bool holders other than mode are
            // not cleared here.
            m_radius = null;
            m_backOffset = null;
            m_endDirection = null;
            m_thruPoint = null;
            m_endPoint = null;
            m_startPoint = null;
            m_arcLength = null;
            m_arcSweepAngle = null;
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
            m_mode = null;
            }

        /// <summary>
        /// Sets the passive entries.
        /// This is a function called by the constructors to make sure that entries defined in the rule are set correctly active 
        /// or passive.
        /// </summary>
        protected override void SetPassiveEntries()
            {
            // Base entry state is set first. Each holder below is then active exactly when the
            // rule defines that value; for example, a rule with ArcLength set makes the arc length
            // holder active.
            InitializeEntryState();

            // These lines read CurrentRule without a null check, so a rule must exist whenever
            // this runs.
            this.m_radius.IsPassive = (null == CurrentRule.Radius);
            this.m_endDirection.IsPassive = (null == CurrentRule.ArcEndTangentDirection);
            this.m_backOffset.IsPassive = false; // defaulted when null.
            this.m_thruPoint.IsPassive = (null == CurrentRule.ThruPoint);
            this.m_endPoint.IsPassive = (null == CurrentRule.EndPoint);
            this.m_startPoint.IsPassive = (null == CurrentRule.StartPoint);
            this.m_arcLength.IsPassive = (null == CurrentRule.ArcLength);
            this.m_arcSweepAngle.IsPassive = (null == CurrentRule.ArcSweepAngle);
            // Every taper and transition holder starts passive. The two switches below reactivate
            // only the holders the current methods use.
            this.m_backTaperLength.IsPassive = true;
            this.m_backTaperOffset.IsPassive = true;
            this.m_backTaperRatio.IsPassive = true;
            this.m_backTransitionIntermediateElementLength.IsPassive = true;
            this.m_backTransitionAheadSpiralLength.IsPassive = true;
            this.m_backTransitionAheadSpiralParameter.IsPassive = true;
            this.m_backTransitionAheadSpiralRL.IsPassive = true;
            this.m_backTransitionAheadSpiralDeflection.IsPassive = true;
            this.m_backTransitionAheadSpiralDeltaR.IsPassive = true;
            this.m_backTransitionRadius.IsPassive = true;
            this.m_backTransitionCurveLength.IsPassive = true;
            this.m_backTransitionCurveDeflection.IsPassive = true;
            this.m_backTransitionCurveDeltaR.IsPassive = true;

            // Activates the two taper values that define the method, such as length and ratio for
            // LengthRatio. None leaves all three passive.
            switch (m_backTaperDefinitionMethod.Entry.Value)
                {
                case TaperDefinitionMethod.LengthOffset:
                    this.m_backTaperLength.IsPassive = false;
                    this.m_backTaperOffset.IsPassive = false;
                    break;

                case TaperDefinitionMethod.LengthRatio:
                    this.m_backTaperLength.IsPassive = false;
                    this.m_backTaperRatio.IsPassive = false;
                    break;

                case TaperDefinitionMethod.OffsetRatio:
                    this.m_backTaperOffset.IsPassive = false;
                    this.m_backTaperRatio.IsPassive = false;
                    break;
                }

            // For the curve methods, the defining value and the transition radius become active.
            // Spiral methods and None leave every curve holder passive.
            switch (this.BackTransitionDefinitionMethod.Entry.Value)
                {
                case TransitionDefinitionMethod.CurveLength:
                    this.BackTransitionCurveLength.IsPassive = false;
                    this.m_backTransitionRadius.IsPassive = false;
                    break;

                case TransitionDefinitionMethod.CurveDeflection:
                    this.m_backTransitionCurveDeflection.IsPassive = false;
                    this.m_backTransitionRadius.IsPassive = false;
                    break;

                case TransitionDefinitionMethod.CurveDeltaR:
                    this.m_backTransitionCurveDeltaR.IsPassive = false;
                    this.m_backTransitionRadius.IsPassive = false;
                    break;
                }

            // Runs after the active and passive flags are final, because it overwrites only
            // holders that are passive.
            UpdatePassiveEntries();
            }

        /// <summary>
        /// Gets a value indicating whether [double spiral transition allowed].
        /// </summary>
        ///<remarks>
        ///If the transition is being applied to an unmoving point, then the spiral type of the
        ///back transition fillet cannot be "double-spiral" as there is no information upon which to
        ///compute a double spiral.
        ///</remarks>
        /// <value>
        ///   <c>true</c> if [double spiral transition is allowed]; otherwise, <c>false</c>.
        /// </value>
        public bool IsDoubleSpiralBasedTransitionAllowed()
            {
            // With no back element, double spiral is allowed. With one, it is allowed only when
            // the back element's curvature is non-zero at the perpendicular projection of the
            // start point, so a straight back element gives false.
            if (null == BackElement)
                return true;

            return BackElement.BaseGeometry.ProjectPointOnPerpendicular(StartPoint.Entry.Value).Curvature != 0.0;
            }

        /// <summary>
        /// Updates the entries.
        /// </summary>
        protected override void UpdateEntries()
            {
            // Same protection as the constructor: if SetEntries fails after NullEntries, the
            // finally block still restores defaults so no holder stays null.
            try
                {
                // Clearing first means values the rule no longer defines fall back to defaults
                // instead of keeping stale copies.
                this.NullEntries();
                this.SetEntries();
                }
            finally
                {    // something may have failed after we modified the m_* vars
                this.InitializeNullEntries();
                }

            // Recomputes the active and passive flags from the freshly loaded rule and refreshes
            // the passive values.
            this.SetPassiveEntries();
            }

        /// <summary>
        /// Updates the passive entries.
        /// </summary>
        private void UpdatePassiveEntries()
            {
            // radius1 and radius2 are the two radii passed into the transition calculators. They
            // are recomputed separately for the back transition and the ahead transition.
            double radius1 = 0.0;
            double radius2 = 0.0;

            TaperDefinition backTaper = this.CurrentRule.GetBackTaperDefinition();
            TransitionDefinition backTransition = this.CurrentRule.GetBackTransitionDefinition();
            TransitionDefinition backTransitionAhead = this.CurrentRule.GetBackTransitionAheadSpiralDefinition();

            // Each passive taper value is replaced by a new holder built from the rule's taper.
            // Active values are left as the user entered them.
            if (null != backTaper)
                {
                if (null != m_backTaperLength && m_backTaperLength.IsPassive)
                    this.m_backTaperLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTaper.GetLength()));

                if (null != m_backTaperOffset && m_backTaperOffset.IsPassive)
                    this.m_backTaperOffset = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(backTaper.GetOffset()));

                if (null != m_backTaperRatio && m_backTaperRatio.IsPassive)
                    this.m_backTaperRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Bentley.RalmeNo.Objects.Ratio(backTaper.GetRatio())));
                }

            // The intermediate arc may be null. Every use below checks for that before reading it.
            CircularArc intermediateArc = this.CurrentRule.GetCurveGeometry();

            if (null != backTransition)
                {
                // radius1 is the back element's radius when it is a circular arc, and 0.0
                // otherwise. radius2 is the intermediate arc's radius.
                radius1 = 0.0;
                if (null != m_backElement && m_backElement.BaseGeometry is CircularArc)
                    radius1 = (m_backElement.BaseGeometry as CircularArc).Radius;

                radius2 = 0.0;
                if (null != intermediateArc)
                    radius2 = intermediateArc.Radius;

                // When the back arc is tighter than the intermediate arc, the two radii are
                // swapped. For example, a back radius of 300 and an arc radius of 800 become
                // radius1 800 and radius2 300, while a straight back element (radius1 0.0) leaves
                // them as they are.
                if (radius1 > 0.0 && radius1 < radius2)
                    {
                    radius2 = radius1;
                    radius1 = intermediateArc.Radius;
                    }

                // The base overload gets the ordered radii first. The curve values below are then
                // computed using radius2 alone.
                UpdatePassiveEntries(radius1, radius2);

                // Passive curve values are recomputed from the rule's transition at radius2,
                // replacing the holder. Active values keep what was entered.
                if (null != this.m_backTransitionCurveLength && this.m_backTransitionCurveLength.IsPassive)
                    this.m_backTransitionCurveLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransition.GetCurveLength(radius2)));

                if (null != this.m_backTransitionCurveDeflection && this.m_backTransitionCurveDeflection.IsPassive)
                    this.m_backTransitionCurveDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransition.GetCurveDeflection(radius2)));

                if (null != this.m_backTransitionCurveDeltaR && this.m_backTransitionCurveDeltaR.IsPassive)
                    this.m_backTransitionCurveDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransition.GetCurveDeltaR(radius2)));
                }

            // The ahead transition repeats the same radius ordering, then recomputes each passive
            // ahead spiral value from both radii.
            if (null != backTransitionAhead)
                {
                radius1 = 0.0;
                if (null != m_backElement && m_backElement.BaseGeometry is CircularArc)
                    radius1 = (m_backElement.BaseGeometry as CircularArc).Radius;

                radius2 = 0.0;
                if (null != intermediateArc)
                    radius2 = intermediateArc.Radius;

                if (radius1 > 0.0 && radius1 < radius2)
                    {
                    radius2 = radius1;
                    radius1 = intermediateArc.Radius;
                    }

                if (null != this.m_backTransitionAheadSpiralLength && this.m_backTransitionAheadSpiralLength.IsPassive)
                    this.m_backTransitionAheadSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionAhead.GetSpiralLength(radius1, radius2)));

                if (null != this.m_backTransitionAheadSpiralParameter && this.m_backTransitionAheadSpiralParameter.IsPassive)
                    this.m_backTransitionAheadSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionAhead.GetSpiralParameter(radius1, radius2)));

                if (null != this.m_backTransitionAheadSpiralRL && this.m_backTransitionAheadSpiralRL.IsPassive)
                    this.m_backTransitionAheadSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionAhead.GetSpiralRL(radius1, radius2)));

                if (null != this.m_backTransitionAheadSpiralDeflection && this.m_backTransitionAheadSpiralDeflection.IsPassive)
                    this.m_backTransitionAheadSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransitionAhead.GetSpiralDeflection(radius1, radius2)));

                if (null != this.m_backTransitionAheadSpiralDeltaR && this.m_backTransitionAheadSpiralDeltaR.IsPassive)
                    this.m_backTransitionAheadSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionAhead.GetSpiralDeltaR(radius1, radius2)));

                // The intermediate element length is refreshed only when the ahead spiral length
                // holder is passive and the rule has intermediate element geometry. Its length is
                // then read from that geometry.
                if (null != this.m_backTransitionIntermediateElementLength && m_backTransitionAheadSpiralLength.IsPassive && (null != CurrentRule.GetBackTransitionIntermediateElementGeometry()))
                    this.m_backTransitionIntermediateElementLength = new EntryHolder<DistanceEntry>(new DistanceEntry(CurrentRule.GetBackTransitionIntermediateElementGeometry().Length));
                }

            // Null unless the rule's target entity is valid, so the total values below stay as
            // last set when the geometry is not valid.
            LinearElement fillet = this.TargetFillet;

            if (null != intermediateArc)
                {
                DPoint3d pi;
                // The arc tangent is the distance from the arc's start to its PI point. If PIPoint
                // fails, the arc tangent keeps its previous value.
                if (intermediateArc.PIPoint(out pi))
                    {
                    Line line = new Line(intermediateArc.StartPoint.Coordinates, pi);

                    this.m_arcTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(line.Length));
                    }

                // The arc deflection is the intermediate arc's sweep angle. The sweep angle also
                // sets the hand further down.
                this.m_arcDeflection = new EntryHolder<AngleEntry>(new AngleEntry(intermediateArc.SweepAngle));
                }

            if (null != fillet)
                {
                // Both tangent lines are made long, at 100 times the fillet length, so that they
                // meet even on a gentle fillet. The total deflection is the angle between their
                // directions.
                Line frontTangent = Line.Create2(fillet.StartPoint.Coordinates, fillet.StartPoint.TangentDirection, fillet.Length * 100.0);
                Line backTangent = Line.Create2(fillet.EndPoint.Coordinates, fillet.EndPoint.TangentDirection, fillet.Length);

                // fix the line to point in the correct direction.
                backTangent = (Line)backTangent.ExtendOrTrimBegin(fillet.Length * 100.0);

                // The totals describe the whole fillet, transitions included, whereas the arc
                // values above describe only the intermediate arc.
                this.m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(BCMath.AngleBetweenDirections(frontTangent.Direction, backTangent.Direction)));
                this.m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(fillet.Length));
                this.m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(fillet.StartPoint.TangentDirection));

                // When the two tangents meet, the total tangent is the distance from the fillet's
                // start to the first intersection. Otherwise it keeps its previous value.
                Bentley.RalmeNo.LinearGeometry.LinearIntersectionCollection intersections = frontTangent.Intersect(backTangent);

                if (intersections.Count > 0)
                    {
                    Line frontLine = new Line(fillet.StartPoint.Coordinates, intersections.Item(0).PointOn1.Coordinates);

                    this.m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(frontLine.Length));
                    }
                }

            // Passive arc values are written into the existing entries with SetParameter, not into
            // new holders. For example, a sweep angle of 0.4 gives BackRight, while zero or a
            // negative sweep gives BackLeft.
            if (null != intermediateArc)
                {
                // adjust the when passive
                if (m_hand.IsPassive)
                    m_hand.Entry.Value = (intermediateArc.SweepAngle > 0.0) ? Hand.BackRight : Hand.BackLeft;

                // The length and sweep angle are taken straight from the intermediate arc, but
                // only while the user has not made them active.
                if (m_arcLength.IsPassive)
                    m_arcLength.Entry.SetParameter(new DistanceParameter(intermediateArc.Length));

                if (m_arcSweepAngle.IsPassive)
                    m_arcSweepAngle.Entry.SetParameter(new AngleParameter(intermediateArc.SweepAngle));

                // The end direction is the arc's tangent direction at its end point, and it is
                // refreshed only while the holder is passive.
                if (m_endDirection.IsPassive)
                    m_endDirection.Entry.SetParameter(new DirectionParameter(intermediateArc.EndPoint.TangentDirection));
                }
            }
        #endregion
        }
    }
