/*
 * Connects the fillet editing options to the FilletRule they create or change. SetEntries runs in
 * both constructors and reads the base class's back and ahead transition method entries. It splits
 * each method into a geometry choice (spiral, circular arc or arc ratio), a spiral definition
 * choice and a curve definition choice, and it turns FilletMethod into a loop flag. UpdateRule
 * goes the other way: it folds those choices back into the base entries. It then builds a new
 * FilletRule when there is no current rule or a forced rebuild was requested, and otherwise edits
 * the current rule in place. m_forceNewRuleOnUpdate is the only state carried between calls, and
 * the creation path clears it.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule controller for Fillet
    /// </summary>
    public class FilletRuleController : ComplexTransitionRuleController<FilletRule>
    {
        /// <summary>
        /// Back and ahead sides each have three holders. The geometry type picks whether the spiral
        /// or the curve definition holder is read when the method is rebuilt.
        /// </summary>
        private OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> m_backTransitionGeometryType;
        private OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> m_backSpiralTransitionDefinition;
        private OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> m_backCurveTransitionDefinition;
        private OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> m_aheadTransitionGeometryType;
        private OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> m_aheadSpiralTransitionDefinition;
        private OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> m_aheadCurveTransitionDefinition;
        /// <summary>
        /// True when the fillet method is Loop. GetFilletConstructionMethod turns it back into Loop
        /// or Curve.
        /// </summary>
        private BoolEntryHolder m_loopOption;
        /// <summary>
        /// Set through ForceNewRuleOnUpdate. Cleared only after UpdateRule has built a new rule.
        /// </summary>
        private bool m_forceNewRuleOnUpdate;

        /// <summary>
        /// Default constructor
        /// </summary>
        public FilletRuleController()
            : base()
        {
            SetEntries();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public FilletRuleController(IObjectTracker objectSpace, FilletRule filletRule, SpiralType defaultSpiralType)
            : base(objectSpace, filletRule, defaultSpiralType)
        {
            SetEntries();
        }

        /// <summary>
        /// Back transition type
        /// </summary>
        public OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> BackTransitionGeometryType
        {
            get { return m_backTransitionGeometryType; }

        }
        /// <summary>
        /// Ahead transition type
        /// </summary>
        public OptionEntryHolder<OptionEntry<FilletTransitionGeometry>> AheadTransitionGeometryType
        {
            get { return m_aheadTransitionGeometryType; }

        }

        /// <summary>
        /// Back spiral definition
        /// </summary>
        public OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> BackSpiralTransitionDefinition
        {
            get { return m_backSpiralTransitionDefinition; }
        }

        /// <summary>
        /// Ahead spiral definition
        /// </summary>
        public OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> AheadSpiralTransitionDefinition
        {
            get { return m_aheadSpiralTransitionDefinition; }
        }
        
        /// <summary>
        /// Back curve definition
        /// </summary>
        public OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> BackCurveTransitionDefinition
        {
            get { return m_backCurveTransitionDefinition; }
            
        }

        /// <summary>
        /// Ahead curve definition
        /// </summary>
        public OptionEntryHolder<OptionEntry<CurveTransitionDefinition>> AheadCurveTransitionDefinition
        {
            get { return m_aheadCurveTransitionDefinition;  }
            
        }

        /// <summary>
        /// Loop option
        /// </summary>
        public BoolEntryHolder LoopOption
        {
            get { return m_loopOption; }
        }


        /// <summary>
        /// Force new rule on update
        /// </summary>
        public bool ForceNewRuleOnUpdate
        {
            // The flag takes the assigned value; UpdateRule turns it off again after use.
            set { m_forceNewRuleOnUpdate = value; }
        }



        /// <summary>
        /// Delegates to the base overload with true, while UpdateRule calls the same overload with
        /// false.
        /// </summary>
        public TransitionDefinition GetAheadTransitionDefinition()

        {
            return GetAheadTransitionDefinition(true);
        }

        public TransitionDefinition GetBackTransitionDefinition()
        {
            return GetBackTransitionDefinition(true);
        }

        /// <summary>
        /// Maps the ahead geometry and definition choices to a TransitionDefinitionMethod. For
        /// example, Spiral with RL gives SpiralRL, and ArcRatio with DeltaR gives CurveDeltaR.
        /// CircularArc and ArcRatio read the same curve holder and map the same way. Any other
        /// geometry (such as None), or a definition value with no case, falls through to None.
        /// </summary>
        private TransitionDefinitionMethod GetAheadTransitionDefinitionMethod()
        {
            if (m_aheadTransitionGeometryType.Entry.Value == FilletTransitionGeometry.Spiral)
            {
                switch (m_aheadSpiralTransitionDefinition.Entry.Value)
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
            else 
            {
                if (m_aheadTransitionGeometryType.Entry.Value == FilletTransitionGeometry.CircularArc)
                {
                     switch (m_aheadCurveTransitionDefinition.Entry.Value)
                     {
                           case CurveTransitionDefinition.Length:
                               return TransitionDefinitionMethod.CurveLength;
                           case CurveTransitionDefinition.DeltaR:
                               return TransitionDefinitionMethod.CurveDeltaR;
                           case CurveTransitionDefinition.Deflection:
                               return TransitionDefinitionMethod.CurveDeflection;
                      }
                }
                else
                {
                    if (m_aheadTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
                        switch (m_aheadCurveTransitionDefinition.Entry.Value)
                        {
                            case CurveTransitionDefinition.Length:
                               return TransitionDefinitionMethod.CurveLength;
                           case CurveTransitionDefinition.DeltaR:
                               return TransitionDefinitionMethod.CurveDeltaR;
                           case CurveTransitionDefinition.Deflection:
                               return TransitionDefinitionMethod.CurveDeflection;
                      }
                    }
                }
            }

            return TransitionDefinitionMethod.None;
        }

        /// <summary>
        /// Mirror of GetAheadTransitionDefinitionMethod for the back side. It reads the back
        /// holders and yields None for unmatched combinations.
        /// </summary>
        private TransitionDefinitionMethod GetBackTransitionDefinitionMethod()
        {
            if (m_backTransitionGeometryType.Entry.Value == FilletTransitionGeometry.Spiral)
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
            else
            {
                if (m_backTransitionGeometryType.Entry.Value == FilletTransitionGeometry.CircularArc)
                {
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
                else
                {
                    if (m_backTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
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
                }
            }


            return TransitionDefinitionMethod.None;                

        }

        /// <summary>
        /// Builds every option holder from the current base entries, so those entries must already
        /// be set when a constructor calls this. Each holder is created with IsPassive false.
        /// </summary>
        private void SetEntries()
        {

            // A None method keeps the geometry None. A spiral-based method gives Spiral. Any other
            // method gives ArcRatio when the current rule has a back radius ratio, and CircularArc
            // otherwise.
            FilletTransitionGeometry geometryType = FilletTransitionGeometry.None;
            if (BackTransitionDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
            {
                if (IsSpiralBasedTransition(BackTransitionDefinitionMethod.Entry.Value))
                {
                    geometryType = FilletTransitionGeometry.Spiral;
                }
                else if (CurrentRule != null && CurrentRule.BackRadiusRatio != null)
                {
                    geometryType = FilletTransitionGeometry.ArcRatio;
                }
                else
                {
                    geometryType = FilletTransitionGeometry.CircularArc;

                }
            }

            m_backTransitionGeometryType = new OptionEntryHolder<OptionEntry<FilletTransitionGeometry>>(new OptionEntry<FilletTransitionGeometry>(geometryType)); 
            m_backTransitionGeometryType.IsPassive = false;

            // Same derivation for the ahead side, using AheadRadiusRatio.
            FilletTransitionGeometry aGeometryType = FilletTransitionGeometry.None;
            if (AheadTransitionDefinitionMethod.Entry.Value != TransitionDefinitionMethod.None)
            {
                if (IsSpiralBasedTransition(AheadTransitionDefinitionMethod.Entry.Value))
                {
                    aGeometryType = FilletTransitionGeometry.Spiral;
                }
                else if (CurrentRule != null && CurrentRule.AheadRadiusRatio != null)
                {
                    aGeometryType = FilletTransitionGeometry.ArcRatio;
                }
                else
                {
                    aGeometryType = FilletTransitionGeometry.CircularArc;

                }

            }
            m_aheadTransitionGeometryType = new OptionEntryHolder<OptionEntry<FilletTransitionGeometry>>(new OptionEntry<FilletTransitionGeometry>(aGeometryType));
            m_aheadTransitionGeometryType.IsPassive = false;

            // Both the spiral and the curve holders are filled from the same method, and each
            // falls back to Length outside its own family. For example, CurveDeltaR gives a curve
            // choice of DeltaR and a spiral choice of Length.
            SpiralTransitionDefinition back = GetSpiralTransitionGeometry(BackTransitionDefinitionMethod.Entry.Value);
            m_backSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>>(new OptionEntry<SpiralTransitionDefinition>(back));
            m_backSpiralTransitionDefinition.IsPassive = false;

            SpiralTransitionDefinition ahead = GetSpiralTransitionGeometry(AheadTransitionDefinitionMethod.Entry.Value);
            m_aheadSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>>(new OptionEntry<SpiralTransitionDefinition>(ahead));
            m_aheadSpiralTransitionDefinition.IsPassive = false;

            CurveTransitionDefinition curveBack = GetCurveTransitionGeometry(BackTransitionDefinitionMethod.Entry.Value);
            m_backCurveTransitionDefinition = new OptionEntryHolder<OptionEntry<CurveTransitionDefinition>>(new OptionEntry<CurveTransitionDefinition>(curveBack));
            m_backCurveTransitionDefinition.IsPassive = false;

            CurveTransitionDefinition curveAhead = GetCurveTransitionGeometry(AheadTransitionDefinitionMethod.Entry.Value);
            m_aheadCurveTransitionDefinition = new OptionEntryHolder<OptionEntry<CurveTransitionDefinition>>(new OptionEntry<CurveTransitionDefinition>(curveAhead));
            m_aheadCurveTransitionDefinition.IsPassive = false;

            // The loop flag is true only when the fillet method is Loop.
            m_loopOption = new BoolEntryHolder(new BoolEntry(FilletMethod.Entry.Value == GeometryModel.FilletMethod.Loop));
            m_loopOption.IsPassive = false;
        }

        /// <summary>
        /// None maps to None, the three curve methods map to CircularArc, and every other method
        /// maps to Spiral.
        /// </summary>
        private static ArcTransitionCurveAllowedGeometry GetFilletTransitionGeometry(TransitionDefinitionMethod method)
        {
            if (method == TransitionDefinitionMethod.None)
                return ArcTransitionCurveAllowedGeometry.None;

            if (method == TransitionDefinitionMethod.CurveDeflection ||
                method == TransitionDefinitionMethod.CurveDeltaR ||
                method == TransitionDefinitionMethod.CurveLength)
                return ArcTransitionCurveAllowedGeometry.CircularArc;
            else
                return ArcTransitionCurveAllowedGeometry.Spiral;
        }

        /// <summary>
        /// Only CurveDeflection and CurveDeltaR change the result. Every other method, spiral ones
        /// included, gives Length.
        /// </summary>
        private CurveTransitionDefinition GetCurveTransitionGeometry(TransitionDefinitionMethod method)
        {
            CurveTransitionDefinition type = CurveTransitionDefinition.Length;

            switch (method)
            {
                case TransitionDefinitionMethod.CurveDeflection:
                    type = CurveTransitionDefinition.Deflection;
                    break;
                case TransitionDefinitionMethod.CurveDeltaR:
                    type = CurveTransitionDefinition.DeltaR;
                    break;
                default:
                    break;
            }

            return type;
        }

        /// <summary>
        /// Every method outside the four listed spiral cases, SpiralLength and curve methods
        /// included, gives Length.
        /// </summary>
        private SpiralTransitionDefinition GetSpiralTransitionGeometry(TransitionDefinitionMethod method)
        {
            SpiralTransitionDefinition type = SpiralTransitionDefinition.Length;

            switch (method)
            {
                case TransitionDefinitionMethod.SpiralParameter:
                    type = SpiralTransitionDefinition.Parameter;
                    break;
                case TransitionDefinitionMethod.SpiralDeltaR:
                    type = SpiralTransitionDefinition.DeltaR;
                    break;
                case TransitionDefinitionMethod.SpiralDeflection:
                    type = SpiralTransitionDefinition.Deflection;
                    break;
                case TransitionDefinitionMethod.SpiralRL:
                    type = SpiralTransitionDefinition.RL;
                    break;
                default:
                    break;
            }

            return type;
        }

        private FilletMethod GetFilletConstructionMethod()
        {
            return (m_loopOption.Entry.Value == true) ? GeometryModel.FilletMethod.Loop : GeometryModel.FilletMethod.Curve;
        }

        /// <summary>
        /// Writes the edited choices back into the base entries, then builds tapers and transitions
        /// and either creates or updates the rule.
        /// </summary>
        public override void UpdateRule()
        {
            // These base entries are written before the element check below, so they change even
            // when the method returns without touching a rule.
            this.FilletMethod.Entry.Value = GetFilletConstructionMethod();

            BackTransitionDefinitionMethod.Entry.Value = GetBackTransitionDefinitionMethod();
            AheadTransitionDefinitionMethod.Entry.Value = GetAheadTransitionDefinitionMethod();

            TaperDefinition backTaperDefinition = GetTaperDefinition(BackTaperDefinitionMethod.Entry.Value, BackTaperLength.Entry, BackTaperRatio.Entry, BackTaperOffset.Entry, BackTaperOffsetRelatedToBaseElement.Entry);
            TaperDefinition aheadTaperDefinition = GetTaperDefinition(AheadTaperDefinitionMethod.Entry.Value, AheadTaperLength.Entry, AheadTaperRatio.Entry, AheadTaperOffset.Entry, AheadTaperOffsetRelatedToBaseElement.Entry);

            TransitionDefinition backTransition = GetBackTransitionDefinition(false);
            TransitionDefinition aheadTransition = GetAheadTransitionDefinition(false);


            // Without both elements no rule is created or changed. The entries written above stay
            // as they are.
            if (BackElement == null || AheadElement == null)
            {
                return;
            }
            // A new rule is built when none exists or a rebuild was forced. An active Radius
            // selects the radius-based constructors, and otherwise ThruPoint is used.
            if ((CurrentRule == null) || m_forceNewRuleOnUpdate == true)
            {
                if (Radius.IsPassive == false)
                {
                    // Four constructor forms are chosen by which sides use ArcRatio. A radius
                    // ratio entry is passed only for those sides. For example, only back ArcRatio
                    // passes BackRadiusRatio but not AheadRadiusRatio.
                    if (BackTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio &&
                        AheadTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, Radius.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                               BackRadiusRatio.Entry, AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, AheadRadiusRatio.Entry, TransitionSector.Entry, TruncateOption.Entry, m_factory, this.m_constrainedPointFactory);
                    }
                    else if (BackTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, Radius.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                                BackRadiusRatio.Entry, AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, TransitionSector.Entry, TruncateOption.Entry, m_factory, m_constrainedPointFactory);
                    }
                    else if (AheadTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, Radius.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                               AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, AheadRadiusRatio.Entry, TransitionSector.Entry, TruncateOption.Entry,m_factory, m_constrainedPointFactory);
                    }
                    else
                    {
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, Radius.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                                AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, TransitionSector.Entry, TruncateOption.Entry,m_factory, m_constrainedPointFactory);
                    }

                }
                else
                {
                    // In the through-point forms, each ArcRatio side has its transition radius set
                    // to 1000.0 before the rule is constructed.
                    if (BackTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio &&
                        AheadTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
                        backTransition.RadiusEntry.Value = 1000.0;
                        aheadTransition.RadiusEntry.Value = 1000.0;
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, ThruPoint.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                               BackRadiusRatio.Entry, AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, AheadRadiusRatio.Entry, TransitionSector.Entry, TruncateOption.Entry,m_factory, m_constrainedPointFactory);
                    }
                    else if (BackTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
                        backTransition.RadiusEntry.Value = 1000.0;
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, ThruPoint.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                                BackRadiusRatio.Entry, AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, TransitionSector.Entry, TruncateOption.Entry,m_factory, m_constrainedPointFactory);
                    }
                    else if (AheadTransitionGeometryType.Entry.Value == FilletTransitionGeometry.ArcRatio)
                    {
                        aheadTransition.RadiusEntry.Value = 1000.0;
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, ThruPoint.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                               AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, AheadRadiusRatio.Entry, TransitionSector.Entry, TruncateOption.Entry,m_factory, m_constrainedPointFactory);
                    }
                    else
                    {
                        CurrentRule = new FilletRule(CivilModel, this.FilletMethod.Entry, ThruPoint.Entry, BackElement, BackOffset.Entry, backTaperDefinition, backTransition,
                                AheadElement, AheadOffset.Entry, aheadTaperDefinition, aheadTransition, TransitionSector.Entry, TruncateOption.Entry, m_factory, m_constrainedPointFactory);
                    }


                }

                // Cleared here so that later updates edit the new rule instead of rebuilding it
                // again.
                m_forceNewRuleOnUpdate = false;
            }
            else
            {
                // Edits the current rule in place through its setters rather than replacing the
                // object. The radius is passed on only while the Radius entry is active.
                FilletRule ruleToUpdate = CurrentRule;
                ruleToUpdate.SetBackTaperDefinition(backTaperDefinition);
                ruleToUpdate.SetBackTransitionDefinition(backTransition);
                ruleToUpdate.SetAheadTaperDefinition(aheadTaperDefinition);
                ruleToUpdate.SetAheadTransitionDefinition(aheadTransition);
                ruleToUpdate.TransitionSector.Value = TransitionSector.Entry.Value;
                ruleToUpdate.FilletType.Value = FilletMethod.Entry.Value;
                if (Radius.IsPassive == false)
                {
                   ruleToUpdate.SetRadius(Radius.Entry);
               }
                UpdateSwitchableEntries();
               
            }
        }

        /// <summary>
        /// Returns a complex rule only when the target entity has no complex rule references, and
        /// the back and ahead amend rules are the same non-null object, compared by reference. In
        /// every other case it returns null. It also returns null when that rule is not a
        /// ComplexLinElemToLinearEntity2dRule, because of the as cast.
        /// </summary>
        protected override ComplexLinElemToLinearEntity2dRule GetCompexRuleToInsertOnTrimmingBoth()
        {
            IComplexRule complexRuleToInsert = null;
            // CurrentRule is dereferenced without a null check, so a current rule must exist
            // before this is called.
            if (!CurrentRule.TargetLinearEntity.HasComplexRuleReferences)
            {
                IComplexRule back = GetCompexRuleToAmendOnTrimmingBack();
                IComplexRule ahead = GetCompexRuleToAmendOnTrimmingAhead();
                if (back == ahead)
                {
                    if (back != null)
                        complexRuleToInsert = back;
                }
            }

            return complexRuleToInsert as ComplexLinElemToLinearEntity2dRule;
        }
    }
}
