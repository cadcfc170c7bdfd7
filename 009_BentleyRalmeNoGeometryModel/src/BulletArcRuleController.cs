/*
 * Connects the entry holders of the complex transition base controller to a BulletArcRule. It adds
 * a float-element option entry and a cached thru-point construction constraint. UpdateRule turns
 * the back and ahead taper and transition entries into definitions, then either builds a new rule
 * from every entry or pushes those definitions into the existing rule. The constructor that takes
 * a rule must run SetEntries before SetPassiveEntries, because SetPassiveEntries dereferences the
 * float-element holder.
 */
extern alias AliasLINQ_4_3_2;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Internal;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.DgnPlatformNET;

using Bentley.GeometryNET;
#pragma warning disable 1591
namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule controller for a bullet arc complex transition rule. Assists with validating entries and generating the actual rule.
    /// </summary>
    public class BulletArcRuleController : ComplexTransitionRuleController<BulletArcRule>
    {

        #region Properties

        /// <summary>
        /// Holder for the float-element option. It is filled by SetEntries, and UpdateRule copies
        /// its value into the rule.
        /// </summary>
        private OptionEntryHolder<OptionEntry<FloatingElement>> m_floatingElement;
        /// <summary>
        /// Constraint stored by SetThruPointConstraint. While it stays null, the two thru-point
        /// properties below fall back to the Point method and an empty constraint.
        /// </summary>
        ConstructionConstraint m_thruPointConstraint;

        #endregion Properties

        #region ConstructionAndInitialization

        public BulletArcRuleController()
        {
            SetEntries();
        }

        /// <summary>
        /// The base constructor runs first, so CurrentRule is already available when SetEntries
        /// decides whether to wrap the rule's own float-element entry.
        /// </summary>
        public BulletArcRuleController(IObjectTracker objectSpace, BulletArcRule bulletArcRule, SpiralType defaultSpiralType)
            : base(objectSpace, bulletArcRule, defaultSpiralType)
        {
            SetEntries();
            // Must follow SetEntries, since it writes IsPassive on the holder that SetEntries
            // creates.
            SetPassiveEntries();
        }

        #endregion ConstructionAndInitialization

        #region BulletArc Entries

        public OptionEntryHolder<OptionEntry<FloatingElement>> FloatElement
        {
            get { return m_floatingElement; }
        }

        #endregion BulletArc Entries

        #region EntryMethods

        private void SetEntries()
        {          
            // With a rule, the holder wraps the rule's FloatElement entry. Without one, it gets a
            // fresh entry set to FloatingElement.None, so the holder is never left null.
            if (null != CurrentRule) // if there is a rule, preset the entries with current rule
            {
                m_floatingElement = new OptionEntryHolder<OptionEntry<FloatingElement>>(CurrentRule.FloatElement);
            }
            else
            {
                m_floatingElement = new OptionEntryHolder<OptionEntry<FloatingElement>>(new OptionEntry<FloatingElement>(FloatingElement.None));
            }
        }

        /// <summary>
        /// Initializes any entries that could not be initialized in the original constructor
        /// </summary>
        private void InitializeNullEntries()
        {
            if (null != CurrentRule)
            {
                LinearEntity2d reference = CurrentRule.TargetLinearEntity;                
            }
            
            if (null == m_floatingElement)
            {
                m_floatingElement = new OptionEntryHolder<OptionEntry<FloatingElement>>(new OptionEntry<FloatingElement>(FloatingElement.None));
            }
        }

        /// <summary>
        /// Sets the current entries to passive depending on the pre-set attributes
        /// </summary>
        private void SetPassiveEntries()
        {
            // The float element is always left as an active input, whatever the rule holds.
            m_floatingElement.IsPassive = false;
        }

        /// <summary>
        /// Saves the construction constraint when the constraint is resolved
        /// </summary>
        /// <param name="pointConstraint"></param>
        public void SetThruPointConstraint(ConstructionConstraint pointConstraint)
        {
            // Replaces any earlier constraint. Passing null returns the two properties below to
            // their defaults.
            m_thruPointConstraint = pointConstraint;
        }

        /// <summary>
        ///  Get the thru point construction method.
        /// </summary>
        public ConstructionConstraintMethod ThruPointConstraintMethod
        {
            get 
            {
                if (null == m_thruPointConstraint)
                    return ConstructionConstraintMethod.Point;
                else
                    return m_thruPointConstraint.Method;
            }
        }

        /// <summary>
        /// Retrieves the thru point construction constraint, or if not a constraint, just returns a new one without a defined value.
        /// </summary>
        /// <returns></returns>
        public ConstructionConstraint ThruPointConstraint
        {
            get
            {
                // With no stored constraint, each read creates a new instance, so changes made to
                // the returned object are not kept by this controller.
                if (null == m_thruPointConstraint)
                    return new ConstructionConstraint();
                else
                    return m_thruPointConstraint;
            }
        }
        #endregion EntryMethods

        /// <summary>
        /// Builds both taper definitions from the method, length, ratio and offset entries of each
        /// side, then builds each side's transition definition before touching the rule.
        /// </summary>
        public override void UpdateRule()
        {
            TaperDefinition backTaperDefinition = GetTaperDefinition(BackTaperDefinitionMethod.Entry.Value, BackTaperLength.Entry, BackTaperRatio.Entry, BackTaperOffset.Entry);
            TaperDefinition aheadTaperDefinition = GetTaperDefinition(AheadTaperDefinitionMethod.Entry.Value, AheadTaperLength.Entry, AheadTaperRatio.Entry, AheadTaperOffset.Entry);

            TransitionDefinition backTransDef;
            // Each side is decided on its own. For example, if the back method is not spiral
            // based, only the back curve length, deflection, delta R and radius entries are read,
            // and the back spiral entries are ignored.
            if(!IsSpiralBasedTransition(BackTransitionDefinitionMethod.Entry.Value))
                backTransDef = GetCurveTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, BackTransitionCurveLength.Entry, BackTransitionCurveDeflection.Entry, BackTransitionCurveDeltaR.Entry, BackTransitionRadius.Entry);
            else
                backTransDef = GetSpiralTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value, BackTransitionSpiralLength.Entry, BackTransitionSpiralParameter.Entry, BackTransitionSpiralDeflection.Entry, BackTransitionSpiralDeltaR.Entry, BackTransitionSpiralRL.Entry);

            TransitionDefinition aheadTransDef;
            if (!IsSpiralBasedTransition(AheadTransitionDefinitionMethod.Entry.Value))
                aheadTransDef = GetCurveTransitionDefinition(AheadTransitionDefinitionMethod.Entry.Value, AheadTransitionCurveLength.Entry, AheadTransitionCurveDeflection.Entry, AheadTransitionCurveDeltaR.Entry, AheadTransitionRadius.Entry);
            else
                aheadTransDef = GetSpiralTransitionDefinition(AheadTransitionDefinitionMethod.Entry.Value, AheadTransitionSpiralLength.Entry, AheadTransitionSpiralParameter.Entry, AheadTransitionSpiralDeflection.Entry, AheadTransitionSpiralDeltaR.Entry, AheadTransitionSpiralRL.Entry);


            // A new rule receives every entry plus m_factory and m_constrainedPointFactory. The
            // radius-versus-thru-point choice below applies only to an existing rule.
            if (null == CurrentRule)
            {
                CurrentRule = new BulletArcRule(CivilModel,
                                               this.FilletMethod.Entry,
                                               ThruPoint.Entry,
                                               BackElement,
                                               BackOffset.Entry,
                                               backTaperDefinition,
                                               backTransDef,
                                               AheadElement,
                                               AheadOffset.Entry,
                                               aheadTaperDefinition,
                                               aheadTransDef,
                                               TransitionSector.Entry,
                                               FloatElement.Entry,
                                               Radius.Entry,
                                               TruncateOption.Entry,
                                               m_factory,
                                               m_constrainedPointFactory);
            }
            else
            {
                BulletArcRule currentRule = CurrentRule;

                // The freshly built definitions replace the rule's back and ahead taper and
                // transition definitions on each update.
                currentRule.SetBackTaperDefinition(backTaperDefinition);
                currentRule.SetBackTransitionDefinition(backTransDef);
                currentRule.SetAheadTaperDefinition(aheadTaperDefinition);
                currentRule.SetAheadTransitionDefinition(aheadTransDef);

                // Only the option value is copied across. The rule keeps its own float-element
                // entry object.
                currentRule.FloatElement.Value = FloatElement.Entry.Value;

                if (!Radius.IsPassive)  // if we have a radius, we need to set it (could be passive), but only if the thru point is already set
                {
                    // An active radius is applied only when the rule already has a thru point.
                    // With no thru point, the radius entry is not pushed on this update.
                    if (null != currentRule.ThruPoint)
                    {
                        currentRule.SetRadius(Radius.Entry);
                    }
                }
                else        // if radius is only defined entry, we better have a through point
                {
                    // When the radius is passive and the rule already has a thru point, nothing
                    // changes, so an existing thru point is not replaced here.
                    if (null == currentRule.ThruPoint)
                    {
                        currentRule.SetThruPoint(ThruPoint.Entry);
                    }
                }
                                
            }
        }
    }
}
#pragma warning restore 1591
