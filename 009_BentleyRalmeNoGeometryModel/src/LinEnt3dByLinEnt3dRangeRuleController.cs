/*
 * Edits the start and end distances that cut a range out of a reference linear entity, and turns
 * them into a rule that builds a 3D linear entity. Two distance entries and two method options
 * (EntireElement or GivenDistance) are held as fields. UpdateDistanceDefinition clamps them
 * against the reference's plan length, caches the resulting DistanceDefinition, and then either
 * creates a rule through UpdateRule or pushes the definition into the existing rule. When the
 * controller is built around an existing rule, SetEntries copies that rule's reference, methods
 * and distances into the fields. Install must run before a rule is created, because the factory it
 * stores is handed to the rule's constructor.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LinEnt3dByLinEnt3dRangeRuleController : GeometricRuleController<BaseLinEnt3dRule>
    {
        /// <summary>
        /// User-edited distance entries. Both default to 0; the end is set to the reference length
        /// when it is loaded from a rule or normalised as EntireElement.
        /// </summary>
        private EntryHolder<DistanceAlongEntry> m_startDistance;
        private EntryHolder<DistanceAlongEntry> m_endDistance;

        /// <summary>
        /// Reference the range is measured along. Its runtime type (plan 2D or 3D) decides which
        /// rule UpdateRule creates, and m_profileElement is only passed on with a plan reference.
        /// </summary>
        internal LinearEntity m_refLinearEntity;
        internal ProfileEntity m_profileElement;

        /// <summary>
        /// Set only by Install and returned by the GeometricSpace override.
        /// </summary>
        private GeometricSpace m_geometricSpace;

        /// <summary>
        /// Factory passed to whichever rule UpdateRule creates; null until Install runs.
        /// </summary>
        private ILinearEntity3dFactory m_factory;

        /// <summary>
        /// Whether each end is the element's own end (EntireElement) or a user distance
        /// (GivenDistance); both default to EntireElement.
        /// </summary>
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod;

        /// <summary>
        /// Cached definition, built lazily by CurrentDistanceDefinition and replaced on every
        /// UpdateDistanceDefinition call.
        /// </summary>
        private DistanceDefinition m_distanceDefinition;

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public LinEnt3dByLinEnt3dRangeRuleController()
        {
            // Fields must be filled before InitEntries runs, because InitEntries dereferences the
            // distance holders.
            InitializeNullEntries();
            InitEntries();
        }

        /// <summary>
        /// Constructor for internal use.
        /// </summary>
        public LinEnt3dByLinEnt3dRangeRuleController(IObjectTracker objectSpace, LinEnt3dByPlanProfileRangeRule rule)
          : base(objectSpace, rule)
        {
            // The finally block makes all four entry fields non-null even if reading the rule
            // throws; the exception still propagates to the caller.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            // Runs only after the fields are filled, and does nothing unless the rule has a valid
            // target.
            SetPassiveEntries();
        }

        /// <summary>
        /// Constructor for internal use.
        /// </summary>
        public LinEnt3dByLinEnt3dRangeRuleController(IObjectTracker objectSpace, LinEnt3dByLinEnt3dRangeRule rule)
          : base(objectSpace, rule)
        {
            // Same sequence as the plan/profile constructor: load from the rule, fill gaps with
            // defaults, then refresh passive entries.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }
        #endregion

        /// <summary>
        /// Must be called before UpdateRule can create a rule, because the factory stored here goes
        /// into the rule's constructor.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, GeometricSpace space, ILinearEntity3dFactory factory)
        {
            m_factory = factory;
            m_geometricSpace = space;
            InstallInternal(objectSpace, civilModel);
        }

        /// <summary>
        /// Carry out the final rule creation, when all the entries are populated. When the current rule is set, 
        /// then it is not updated since we are editing rather than creating a new rule.
        /// </summary>
        public override void UpdateRule()
        {
            // When the reference matches neither type (including a null reference), no rule is
            // created and CurrentRule stays null.
            if (CurrentRule == null)
            {
                if (m_refLinearEntity is LinearEntity2dInPlan)
                    CurrentRule = new LinEnt3dByPlanProfileRangeRule(CivilModel, m_refLinearEntity as LinearEntity2dInPlan, m_profileElement, CurrentDistanceDefinition, m_factory, false);
                else if (m_refLinearEntity is LinearEntity3d)
                    CurrentRule = new LinEnt3dByLinEnt3dRangeRule(CivilModel, m_refLinearEntity as LinearEntity3d, CurrentDistanceDefinition, m_factory);
            }
        }

        #region Entries for distances along plan geometry

        public EntryHolder<DistanceAlongEntry> StartDistance
        {
            get { return m_startDistance; }
        }

        public EntryHolder<DistanceAlongEntry> EndDistance
        {
            get { return m_endDistance; }
        }
        #endregion

        #region Boolean setters and getters

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
        }

        public DistanceDefinitionMethod StartDistanceDefinitionMethodValue
        {
            get { return m_startDistanceMethod.Entry.Value; }
        }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> EndDistanceMethod
        {
            get { return m_endDistanceMethod; }
        }

        public DistanceDefinitionMethod EndDistanceDefinitionMethodValue
        {
            get { return m_endDistanceMethod.Entry.Value; }
        }

        public void SetStartDistanceMethodByEntireElementToggle(bool value)
        {
            // Only flips the option. The distance values and the cached definition stay as they
            // are until UpdateDistanceDefinition runs.
            if (value)
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            else
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
        }

        public void SetEndDistanceMethodByEntireElementToggle(bool value)
        {
            if (value)
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            else
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
        }
        #endregion

        /// <summary>
        /// Get the current distance definition.
        /// </summary>
        public DistanceDefinition CurrentDistanceDefinition
        {
            get
            {
                // Built once from the current entries and then reused. Later edits to the entries
                // are not reflected until UpdateDistanceDefinition replaces the cache.
                if (m_distanceDefinition == null)
                {
                    DistanceDefinition distDef = new DistanceDefinition();

                    distDef.SetDistanceByStartDistance(m_startDistance.Entry, m_startDistanceMethod.Entry.Value);
                    distDef.SetDistanceByEndDistance(m_endDistance.Entry, m_endDistanceMethod.Entry.Value);

                    m_distanceDefinition = distDef;
                }

                return m_distanceDefinition;
            }
        }

        /// <summary>
        /// When the distance is given by the reference curve length, then setup the end entry.
        /// </summary>
        public void SetStartDistance(DistanceAlongEntry val)
        {
            // A start within tolerance of zero, or a GivenDistance start at or below zero, means
            // the range starts at the element start. Example: GivenDistance with val = -2 sets val
            // to 0 and switches the start to EntireElement; val = 15 keeps GivenDistance. The
            // definition is rebuilt from m_startDistance, not from val.
            if ((m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && val.Value <= 0.0) || ComparisonHelpers.DistancesNearEqual(val.Value, 0.0))
            {
                val.Value = 0.0;
                UpdateDistanceDefinition(DistanceDefinitionMethod.EntireElement, m_endDistanceMethod.Entry.Value);
            }
            else
                UpdateDistanceDefinition(DistanceDefinitionMethod.GivenDistance, m_endDistanceMethod.Entry.Value);
        }

        /// <summary>
        /// When the distance is given by the reference curve length, then setup the start entry.
        /// </summary>
        public void SetEndDistance(DistanceAlongEntry val)
        {
            // Clamps to the plan length L of ReferenceElement, which must already be set. With L =
            // 100, val = 130, or a value within tolerance of 100, becomes 100.
            if (val.Value > ReferenceElement.PlanGeometry.Length || ComparisonHelpers.DistancesNearEqual(val.Value, ReferenceElement.PlanGeometry.Length))
                val.Value = ReferenceElement.PlanGeometry.Length;

            // A given end that reaches L is treated as the element's end and switches to
            // EntireElement. Any other case requests GivenDistance, and UpdateDistanceDefinition
            // then re-checks the stored end value.
            if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && val.Value >= ReferenceElement.PlanGeometry.Length)
            {
                val.Value = ReferenceElement.PlanGeometry.Length;
                UpdateDistanceDefinition(m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.EntireElement);
            }
            else
                UpdateDistanceDefinition(m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance);
        }

        /// <summary>
        /// The current rule is not touched. The reference matters when UpdateRule creates a new
        /// rule and whenever distances are clamped to its plan length.
        /// </summary>
        public void SetReferenceElement(LinearEntity referenceElement)
        {
            m_refLinearEntity = referenceElement;
        }

        public void SetProfileEntity(ProfileEntity element)
        {
            m_profileElement = element;
            // Forwards the profile to an existing plan/profile rule so it takes effect at once; a
            // 3D-by-3D rule receives nothing.
            if (CurrentRule != null && CurrentRule is LinEnt3dByPlanProfileRangeRule)
                (CurrentRule as LinEnt3dByPlanProfileRangeRule).SetReferenceProfile(element);
        }

        public void SetLinearEntity3d(LinearEntity3d element)
        {
            m_refLinearEntity = element;
        }

        /// <summary>
        /// Normalises both ends against the reference's plan length L, builds a new definition and
        /// hands it to the rule. Example with L = 100: GivenDistance start 150 becomes start 0 with
        /// EntireElement; GivenDistance end 100 becomes end 100 with EntireElement; start 20 and
        /// end 60 stay as given.
        /// </summary>
        public void UpdateDistanceDefinition(DistanceDefinitionMethod startDefMethod, DistanceDefinitionMethod endDefMethod)
        {
            DistanceDefinition distDef = new DistanceDefinition();

            switch (startDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    {
                        // EntireElement always puts the start at 0, whatever value was typed.
                        m_startDistance.Entry.Value = 0.0;

                        distDef.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    }
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    {
                        // Negative, near-zero or beyond-L starts fall back to the element start.
                        if (m_startDistance.Entry.Value < 0.0 || ComparisonHelpers.DistancesNearEqual(m_startDistance.Entry.Value, 0.0) || m_startDistance.Entry.Value > ReferenceElement.PlanGeometry.Length)
                        {
                            m_startDistance.Entry.Value = 0.0;
                            startDefMethod = DistanceDefinitionMethod.EntireElement;
                        }

                        distDef.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    }
                    break;
            }

            switch (endDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    {
                        // EntireElement always puts the end at L.
                        m_endDistance.Entry.Value = ReferenceElement.PlanGeometry.Length;

                        distDef.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    }
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    {
                        // An end at or past L (within tolerance) is the element end, so it is
                        // rewritten as EntireElement.
                        if (m_endDistance.Entry.Value > ReferenceElement.PlanGeometry.Length || ComparisonHelpers.DistancesNearEqual(m_endDistance.Entry.Value, ReferenceElement.PlanGeometry.Length))
                        {
                            endDefMethod = DistanceDefinitionMethod.EntireElement;
                            m_endDistance.Entry.Value = ReferenceElement.PlanGeometry.Length;
                        }

                        distDef.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    }
                    break;
            }

            // Cached before UpdateRule, so a newly created rule picks up this definition through
            // CurrentDistanceDefinition.
            m_distanceDefinition = distDef;

            UpdateRule();

            // A rule that already existed, or one just created above, receives the new definition
            // through the setter matching its type.
            if (CurrentRule == null)
                UpdateRule();
            else if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
                (CurrentRule as LinEnt3dByPlanProfileRangeRule).SetDistanceDefinition(distDef);
            else if(CurrentRule is LinEnt3dByLinEnt3dRangeRule)
                (CurrentRule as LinEnt3dByLinEnt3dRangeRule).SetDistanceDefinition(distDef);
        }

        /// <summary>
        /// Supplies defaults only for null fields: both distances 0 and both methods EntireElement.
        /// Fields already loaded from a rule are kept.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_startDistance == null)
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));

            if (m_endDistance == null)
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));

            if (m_startDistanceMethod == null)
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));

            if (m_endDistanceMethod == null)
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
        }

        /// <summary>
        /// Clears all four entries so UpdateEntries rebuilds them from the rule instead of keeping
        /// the old holders.
        /// </summary>
        private void NullEntries()
        {
            m_startDistance = null;
            m_endDistance = null;

            m_startDistanceMethod = null;
            m_endDistanceMethod = null;
        }

        /// <summary>
        /// Marks both distance entries as editable (not passive). The holders must be non-null
        /// before this is called.
        /// </summary>
        private void InitEntries()
        {
            m_startDistance.IsPassive = false;
            m_endDistance.IsPassive = false;
        }

        private void SetEntries()
        {
            // With no rule there is nothing to load, and callers rely on InitializeNullEntries for
            // defaults.
            if (CurrentRule == null)
                return;

            // Any rule that is not plan/profile is read as a 3D-by-3D rule here and in the
            // branches below.
            if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
            {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByPlanProfileRangeRule).StartDistanceMethod);
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByPlanProfileRangeRule).EndDistanceMethod);
            }
            else
            {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByLinEnt3dRangeRule).StartDistanceMethod);
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByLinEnt3dRangeRule).EndDistanceMethod);
            }
            if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
            {
                m_refLinearEntity = (CurrentRule as LinEnt3dByPlanProfileRangeRule).ReferenceLinearEntity2dInPlan;
                m_profileElement = (CurrentRule as LinEnt3dByPlanProfileRangeRule).ReferenceProfileEntity;
            }
            else
            {
                m_refLinearEntity = (CurrentRule as LinEnt3dByLinEnt3dRangeRule).ReferenceLinearEntity3d;
            }
            // The start is taken from the rule through ShallowCopy only when its method is not
            // EntireElement; otherwise it is reset to 0.
            if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
            {
                if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
                {
                    m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)(CurrentRule as LinEnt3dByPlanProfileRangeRule).StartDistance.ShallowCopy());
                }
                else
                { m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)(CurrentRule as LinEnt3dByLinEnt3dRangeRule).StartDistance.ShallowCopy()); }
            }
            else
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));

            // The end is taken from the rule only for GivenDistance; otherwise it is set to the
            // reference's base geometry length, the element end.
            if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
            {
                if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
                {
                    m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)(CurrentRule as LinEnt3dByPlanProfileRangeRule).EndDistance.ShallowCopy());
                }
                else
                { m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)(CurrentRule as LinEnt3dByLinEnt3dRangeRule).EndDistance.ShallowCopy()); }
            }
                
            else if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry((CurrentRule as LinEnt3dByPlanProfileRangeRule).ReferenceLinearEntity2dInPlan.BaseGeometry.Length));
            }
            else
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry((CurrentRule as LinEnt3dByLinEnt3dRangeRule).ReferenceLinearEntity3d.BaseGeometry.Length));
            }
            // The method holders are rebuilt from the rule once more after the distances are read.
            if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
            {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByPlanProfileRangeRule).StartDistanceMethod);
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByPlanProfileRangeRule).EndDistanceMethod);
            }
            else
            {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByLinEnt3dRangeRule).StartDistanceMethod);
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>((CurrentRule as LinEnt3dByLinEnt3dRangeRule).EndDistanceMethod);
            }
            
            InitEntries();
        }

        private void SetPassiveEntries()
        {
            // Passive entries are refreshed only when the rule has a valid target.
            if (TargetElement == null)
                return;

            UpdatePassiveEntries();
        }

        public LinearGeometry.LinearElement TargetElement
        {
            get
            {
                // Null unless a rule exists and its target 3D entity exists and is in the Valid
                // state; in that case the target's base geometry is returned.
                if (CurrentRule == null || CurrentRule.TargetLinearEntity3d == null || CurrentRule.TargetLinearEntity3d.State != Bentley.RalmeNo.GeometryModel.State.Valid)
                    return null;
                else
                { return CurrentRule.TargetLinearEntity3d.BaseGeometry; }
            }
        }

        public LinearEntity ReferenceElement
        {
            get
            {
                return m_refLinearEntity;
            }
        }

        public ProfileEntity ReferenceProfileElement
        {
            get
            {
                return m_profileElement;
            }
        }

        /// <summary>
        /// Reloads the controller from the current rule, and does nothing while no rule exists.
        /// </summary>
        protected override void UpdateEntries()
        {
            if (CurrentRule == null)
                return;

            try
            {
                // Clearing first means any field SetEntries does not reload is reset to its
                // default by the finally block, rather than keeping a stale value.
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
            var targetElement = TargetElement;
        }

        /// <summary>
        /// Null until Install supplies the space.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
