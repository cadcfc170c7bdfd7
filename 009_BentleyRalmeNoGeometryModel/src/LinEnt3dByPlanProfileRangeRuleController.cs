/*
 * Edits a start/end distance range over either a plan (2D) reference with a profile or a 3D
 * reference, and produces a rule that builds a 3D linear entity from that range. The plan and 3D
 * references are stored in separate fields, and ReferencePlanElement prefers the plan one; its
 * plan length bounds both distances. UpdateDistanceDefinition normalises the distances and methods
 * and caches the definition. It then either creates a rule via UpdateRule or passes the definition
 * to the current rule, found through the typed views CurrentPlanProfileRule and
 * CurrentLinEnt3dRule. A controller built on an existing rule first loads that rule's references,
 * methods and distances in SetEntries.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LinEnt3dByPlanProfileRangeRuleController : GeometricRuleController<BaseGeometricRule>
    {
        /// <summary>
        /// Distance entries, both 0 until they are loaded from a rule or normalised.
        /// </summary>
        private EntryHolder<DistanceAlongEntry> m_startDistance;
        private EntryHolder<DistanceAlongEntry> m_endDistance;

        /// <summary>
        /// Plan and 3D references are kept apart. When both are set, the plan one wins in
        /// UpdateRule and in ReferencePlanElement.
        /// </summary>
        internal LinearEntity2dInPlan m_planElement;
        internal LinearEntity3d m_threedElement;
        /// <summary>
        /// Profile paired with the plan reference; also forwarded to an existing plan/profile rule.
        /// </summary>
        internal ProfileEntity m_profileElement;

        private GeometricSpace m_geometricSpace;

        /// <summary>
        /// Null until Install runs; handed to the rule UpdateRule creates.
        /// </summary>
        private ILinearEntity3dFactory m_factory;

        /// <summary>
        /// Both default to EntireElement.
        /// </summary>
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod;
        /// <summary>
        /// Built lazily by CurrentDistanceDefinition and replaced on each UpdateDistanceDefinition
        /// call.
        /// </summary>
        private DistanceDefinition m_distanceDefinition;

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public LinEnt3dByPlanProfileRangeRuleController()
        {
            // Defaults must exist before InitEntries dereferences the distance holders.
            InitializeNullEntries();
            InitEntries();
        }

        /// <summary>
        /// Constructor for internal use.
        /// </summary>
        public LinEnt3dByPlanProfileRangeRuleController(IObjectTracker objectSpace, LinEnt3dByPlanProfileRangeRule rule)
          : base(objectSpace, rule)
        {
            // The finally block fills any field SetEntries left null, even when it throws; the
            // exception still reaches the caller.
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
        /// Must precede rule creation, since the stored factory and space are used by UpdateRule
        /// and by GeometricSpace.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, GeometricSpace space,ILinearEntity3dFactory factory)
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
            // When neither reference is set, the else branch runs with a null plan element.
            if (CurrentRule == null)
            {
                // A plan reference wins over a 3D reference. The plan branch also needs a profile;
                // a null profile is passed through unchanged.
                if (m_planElement == null && m_threedElement != null)
                    CurrentRule = new LinEnt3dByLinEnt3dRangeRule(CivilModel, m_threedElement, CurrentDistanceDefinition, m_factory);
                else
                    CurrentRule = new LinEnt3dByPlanProfileRangeRule(CivilModel, m_planElement, m_profileElement, CurrentDistanceDefinition, m_factory, false);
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

        /// <summary>
        /// Only changes the option. The distances and the cached definition stay as they are until
        /// UpdateDistanceDefinition runs.
        /// </summary>
        public void SetStartDistanceMethodByEntireElementToggle(bool value)
        {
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
                // Built once from the entries, then reused until UpdateDistanceDefinition replaces
                // it.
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
            // A start within tolerance of 0, or a GivenDistance start at or below 0, collapses to
            // the element start. Example: GivenDistance with val = -1 sets val to 0 and switches
            // to EntireElement; val = 8 keeps GivenDistance. UpdateDistanceDefinition validates
            // the stored m_startDistance, not val.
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
            // ReferencePlanElement must be set, because its plan length L caps the end. With L =
            // 50, val = 70 becomes 50.
            if (val.Value > ReferencePlanElement.PlanGeometry.Length || ComparisonHelpers.DistancesNearEqual(val.Value, ReferencePlanElement.PlanGeometry.Length))
                val.Value = ReferencePlanElement.PlanGeometry.Length;

            // A given end that reaches L becomes EntireElement. Any other case requests
            // GivenDistance and lets UpdateDistanceDefinition re-check the stored end.
            if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && val.Value >= ReferencePlanElement.PlanGeometry.Length)
            {
                val.Value = ReferencePlanElement.PlanGeometry.Length;
                UpdateDistanceDefinition(m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.EntireElement);
            }
            else
                UpdateDistanceDefinition(m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance);
        }

        /// <summary>
        /// Each type goes to its own field without clearing the other, so a plan reference set
        /// earlier still takes precedence over a later 3D one. An entity of neither type sets the
        /// 3D field to null.
        /// </summary>
        public void SetReferenceElement(LinearEntity referenceElement)
        {
            if (referenceElement is LinearEntity2dInPlan)
                m_planElement = referenceElement as LinearEntity2dInPlan;
            else
                m_threedElement = referenceElement as LinearEntity3d;
        }

        public void SetProfileEntity(ProfileEntity element)
        {
            m_profileElement = element;
            // Only an existing plan/profile rule receives the profile; otherwise the stored
            // profile is used when UpdateRule creates a rule.
            if (CurrentPlanProfileRule != null)
                CurrentPlanProfileRule.SetReferenceProfile(element);
        }

        /// <summary>
        /// Typed view of CurrentRule, null when there is no rule or the rule is of the other type;
        /// CurrentLinEnt3dRule below works the same way.
        /// </summary>
        public LinEnt3dByPlanProfileRangeRule CurrentPlanProfileRule
        {
            get
            {
                if (CurrentRule is LinEnt3dByPlanProfileRangeRule)
                    return CurrentRule as LinEnt3dByPlanProfileRangeRule;

                return null;
            }
        }

        public LinEnt3dByLinEnt3dRangeRule CurrentLinEnt3dRule
        {
            get
            {
                if (CurrentRule is LinEnt3dByLinEnt3dRangeRule)
                    return CurrentRule as LinEnt3dByLinEnt3dRangeRule;

                return null;
            }
        }

        /// <summary>
        /// Normalises both ends against L, the plan length of ReferencePlanElement, then caches the
        /// definition and delivers it. Example with L = 80: GivenDistance start -5 becomes 0 with
        /// EntireElement; GivenDistance end 80 becomes EntireElement at 80; start 10 and end 30 are
        /// kept.
        /// </summary>
        public void UpdateDistanceDefinition(DistanceDefinitionMethod startDefMethod, DistanceDefinitionMethod endDefMethod)
        {
            DistanceDefinition distDef = new DistanceDefinition();

            switch (startDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    {
                        // EntireElement forces the start to 0.
                        m_startDistance.Entry.Value = 0.0;

                        distDef.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    }
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    {
                        // Starts below 0, near 0 or beyond L fall back to the element start.
                        if (m_startDistance.Entry.Value < 0.0 || ComparisonHelpers.DistancesNearEqual(m_startDistance.Entry.Value, 0.0) || m_startDistance.Entry.Value > ReferencePlanElement.PlanGeometry.Length)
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
                        // EntireElement forces the end to L.
                        m_endDistance.Entry.Value = ReferencePlanElement.PlanGeometry.Length;

                        distDef.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    }
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    {
                        // An end at or beyond L (within tolerance) is rewritten as EntireElement.
                        if (m_endDistance.Entry.Value > ReferencePlanElement.PlanGeometry.Length || ComparisonHelpers.DistancesNearEqual(m_endDistance.Entry.Value, ReferencePlanElement.PlanGeometry.Length))
                        {
                            endDefMethod = DistanceDefinitionMethod.EntireElement;
                            m_endDistance.Entry.Value = ReferencePlanElement.PlanGeometry.Length;
                        }

                        distDef.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    }
                    break;
            }

            // Cached before UpdateRule, so a rule created here reads this definition through
            // CurrentDistanceDefinition.
            m_distanceDefinition = distDef;

            // With no rule, one is created; otherwise the existing rule of either type receives
            // the new definition.
            if (CurrentRule == null)
                UpdateRule();
            else if (CurrentPlanProfileRule != null)
                CurrentPlanProfileRule.SetDistanceDefinition(distDef);
            else if (CurrentLinEnt3dRule != null)
                CurrentLinEnt3dRule.SetDistanceDefinition(distDef);
        }

        /// <summary>
        /// Leaves loaded fields alone and supplies defaults for null ones: distances 0, methods
        /// EntireElement.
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
        /// Marks both distance entries editable. The holders must already exist.
        /// </summary>
        private void InitEntries()
        {
            m_startDistance.IsPassive = false;
            m_endDistance.IsPassive = false;
        }

        private void SetEntries()
        {
            // References and methods come from whichever rule type is current; with no rule,
            // nothing is loaded here. Fields are not cleared first, so a value the rule does not
            // supply, such as the profile for a 3D rule, keeps its previous content.
            if (CurrentLinEnt3dRule != null)
            {
                m_threedElement = CurrentLinEnt3dRule.ReferenceLinearEntity3d;
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentLinEnt3dRule.StartDistanceMethod);
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentLinEnt3dRule.EndDistanceMethod);
            }
            else if (CurrentPlanProfileRule != null)
            {
                m_planElement = CurrentPlanProfileRule.ReferenceLinearEntity2dInPlan;
                m_profileElement = CurrentPlanProfileRule.ReferenceProfileEntity;
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentPlanProfileRule.StartDistanceMethod); 
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentPlanProfileRule.EndDistanceMethod);
            }

            if (CurrentLinEnt3dRule != null)
            {
                // The start is taken from the rule through ShallowCopy only when its method is not
                // EntireElement; otherwise it is 0.
                if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                    m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentLinEnt3dRule.StartDistance.ShallowCopy());
                else
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));

                // The end is taken from the rule for GivenDistance; otherwise it is the 3D
                // reference's plan length.
                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                    m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentLinEnt3dRule.EndDistance.ShallowCopy());
                else
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentLinEnt3dRule.ReferenceLinearEntity3d.PlanGeometry.Length));

                // Method holders are rebuilt from the rule again after the distances are read.
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentLinEnt3dRule.StartDistanceMethod);
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentLinEnt3dRule.EndDistanceMethod);

            }
            else if (CurrentPlanProfileRule != null)
            {
                if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                    m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentPlanProfileRule.StartDistance.ShallowCopy());
                else
                    m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));

                // For the plan rule, the default end is the plan reference's base geometry length.
                if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance)
                    m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentPlanProfileRule.EndDistance.ShallowCopy());
                else
                    m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(CurrentPlanProfileRule.ReferenceLinearEntity2dInPlan.BaseGeometry.Length));

                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentPlanProfileRule.StartDistanceMethod);
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentPlanProfileRule.EndDistanceMethod);
            }
            
            InitEntries();
        }

        private void SetPassiveEntries()
        {
            // Passive entries are refreshed only when a target exists.
            if (TargetElement == null)
                return;

            UpdatePassiveEntries();
        }

        public LinearGeometry.LinearElement TargetElement
        {
            get
            {
                // Returns the plan geometry of the current rule's target 3D entity for either rule
                // type, and null when there is no rule.
                if (CurrentLinEnt3dRule != null)
                    return CurrentLinEnt3dRule.TargetLinearEntity3d.PlanGeometry;
                else if (CurrentPlanProfileRule != null)
                    return CurrentPlanProfileRule.TargetLinearEntity3d.PlanGeometry;

                return null;
            }
        }

        public LinearEntity ReferencePlanElement
        {
            get
            {
                // Plan reference first, else the 3D one; null when neither is set. This is the
                // length source for all distance clamping.
                if (m_planElement != null)
                    return m_planElement;

                return m_threedElement;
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
        /// Reloads references, methods and distances from the current rule, fills gaps with
        /// defaults, then refreshes passive entries.
        /// </summary>
        protected override void UpdateEntries()
        {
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

        private void UpdatePassiveEntries()
        {
            var targetElement = TargetElement;
        }

        public override GeometricSpace GeometricSpace
        {
            // Null until Install supplies the space.
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
