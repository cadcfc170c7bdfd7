using System;

using System.Collections;

using System.Collections.Generic;

using Bentley.GeometryNET;

using Bentley.RalmeNo.CadSystem.Interfaces;

using Bentley.RalmeNo.Geometry.ParametricCell;

using Bentley.RalmeNo.Dgn;

using Bentley.RalmeNo.Model;

using Bentley.RalmeNo.Objects;

using Bentley.RalmeNo.Objects.RuleManagement;

using Bentley.RalmeNo.Formatting;

using Bentley.RalmeNo.LinearGeometry;

using DPoint3d = Bentley.GeometryNET.DPoint3d;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner

{
    
    /// <summary>

    /// Represents a CurveWidening object inside Civil

    /// </summary>

   
    public sealed class CurveWidening : BaseCorridorElement

    {

        private bool m_useSpiralLengthForTransition;

        /// <summary>
        /// Set by the Enabled setter on a true-to-false change, so the rule can tell "just
        /// disabled" apart from "was already disabled".
        /// </summary>
        private bool m_changedToDisabled;

        private bool m_enabled = true;

        private string m_description = "";

        private string m_pointName = "";

        private double m_transitionOnTangent = 1.0;

        private OptionEntry<CurveWideningOverlap> m_overlap = new OptionEntry<CurveWideningOverlap>(CurveWideningOverlap.ShortenTransitionLengths);


        private int m_priority = 1;

        private string m_wideningTableFileName = "";

        private CurveWidening()
            : base(false)

        {

        }

        internal static CurveWidening Create()
        {
            return new CurveWidening();
        }
        /// <summary>
        /// Creating the rule wires this widening into the model. The result is not stored here; it
        /// is reached later through BaseCorridorElementRule.
        /// </summary>
        internal CurveWidening (CivilModel civilModel, PlanSpace geometricSpace, LinearEntity horizontalReference, DistanceDefinition distanceDefintion)
                : base(civilModel, geometricSpace, horizontalReference, distanceDefintion)
        {
            //by default it sets the tag on the rule. 

            new CurveWideningRule(civilModel, this, this.PartialHorizontal);

            // The tag marks the partial horizontal's rule as belonging to a curve widening.
            PartialHorizontalRule.SetTag(TAG_CurveWideningRule);

        }

        /// <summary>
        /// If this is false, rules that update PointControls will not re-evaluate.
        /// To re-enable re-evaluation, this must be set to true and the rule must be forced to re-evaluate.
        /// </summary>
        public bool Enabled
        {
            get { return m_enabled; }
            // ChangedToDisabled is true only on an enabled-to-disabled change. Any other
            // assignment, including setting false twice, clears it, so it is true for only one
            // change.
            set
            {
                bool wasEnabled = m_enabled;
                // Unlike Enabled, this setter writes the flag without touching ChangedToDisabled.
                ECBinderEnabled = value;
                if (wasEnabled && (!m_enabled))
                {
                    ChangedToDisabled = true;
                }
                else
                {
                    ChangedToDisabled = false;
                }
            }
        }

        public bool ECBinderEnabled

        {
            set
            {
                m_enabled = value;
            }
        }
        public string Description
        {
            get { return m_description; }
            set { m_description = value; }
        }
        public string PointName
        {
            get { return m_pointName; }
            set { m_pointName = value; }
        }

        public double TransitionOnTangent

        {

            get { return m_transitionOnTangent; }

            set { m_transitionOnTangent = value; }

        }
        public bool UseSpiralLengthForTransition

        {

            get { return m_useSpiralLengthForTransition; }

            set { m_useSpiralLengthForTransition = value; }

        }
        public OptionEntry<CurveWideningOverlap> Overlap

        {

            get { return m_overlap; }

            set { m_overlap = value; }

        }


        public int Priority

        {

            get { return m_priority; }

            set { m_priority = value; }

        }
        public string WideningTableFileName

        {

            get { return m_wideningTableFileName; }

            set { m_wideningTableFileName = value; }

        }

        /// <summary>
        ///     This boolean is set to true during BinderRestore, if the widening changed from being enabled to being disabled.
        /// </summary>
        /// <remarks>
        ///     After the rule reevaluates, this is set back to false.
        /// </remarks>
        public bool ChangedToDisabled
        {
            get { return m_changedToDisabled; }
            set { m_changedToDisabled = value; }
        }

        public CurveWideningRule CurveWideningRule
        {
            get { return this.BaseCorridorElementRule as CurveWideningRule; }
        }

        internal void GeneratePointControls(IObjectTracker objectSpace)

        {

            // The current point-control rules are copied first. Whatever stays in this list after
            // AddPointControls runs is removed below, so controls from the previous run do not
            // pile up.
            IList oldPointControlRuleList = new ArrayList();

            foreach (PointControlRule pointControlReference in GetRuleReferences<PointControlRule>())

            {

                oldPointControlRuleList.Add(pointControlReference);

            }

            IList curveInfoList = new ArrayList();
            IList curveList = new ArrayList();
            bool fromRT = false;

            // fromRT is filled by LoadTable and then sent on to GetCurveInfo and AddPointControls,
            // so the table must be loaded before those calls.
            CurveWideningHelpers.LoadTable(WideningTableFileName, curveList, ref fromRT);
            // Check to see if the PointControl + associated Targets should be created

            TemplateDrop widenStartTemplateDrop = CorridorRuleHelpers.FindTemplateDrop(this.BaseCorridorRule, this.StartStation, CorridorRuleHelpers.TemplateDropSearchMethod.IncludeFirstSubsequentDrop);
            // The start search allows the first drop after StartStation and the stop search the
            // first drop before StopStation. Both ends therefore have a template even when no drop
            // falls exactly on the station.
            TemplateDrop widenStopTemplateDrop = CorridorRuleHelpers.FindTemplateDrop(this.BaseCorridorRule, this.StopStation, CorridorRuleHelpers.TemplateDropSearchMethod.IncludeFirstPreviousDrop);
            // New controls are added only when both drops exist and both templates contain
            // PointName. Otherwise the old controls are still removed below, which leaves no
            // widening controls at all.
            if ((widenStartTemplateDrop != null) &&
                (widenStopTemplateDrop != null))
            {
                bool templateDropAtWideningStartStationContainsPoint = TemplateHelpers.ContainsPoint(widenStartTemplateDrop.Template.Value, PointName);
                bool templateDropAtWideningStopStationContainsPoint = TemplateHelpers.ContainsPoint(widenStopTemplateDrop.Template.Value, PointName);
                if (templateDropAtWideningStartStationContainsPoint)
                {
                    if (templateDropAtWideningStopStationContainsPoint)
                    {
                        curveInfoList = CurveWideningHelpers.GetCurveInfo(this, fromRT);
                        CurveWideningHelpers.AddPointControls(this, objectSpace, curveInfoList, curveList, fromRT, oldPointControlRuleList);
                    }
                }
            }
            // Cleanup: 
            // PointControls are owned by Rule objects inside Object model space. 

            // The rule manager is supposed to clean up the unused objects. 

            // But we can shorten the time taken for this cleanup if we delete them immediately here itself.

            foreach (PointControlRule rule in oldPointControlRuleList)
            {
                // Removal happens even when nothing was regenerated, so a widening that no longer
                // fits the templates loses its controls.
                BaseCorridorRule.RemovePointControl(rule.TargetBaseCorridorElement as PointControl);
            }

            // This is reached on every path, so removals are always persisted even when no
            // controls were added.
            objectSpace.PersistChanges(this.BaseCorridorRule);
        }
        #region Internal Members



        internal override void DoNotInheritFromBaseCorridorElementInAnOutsideAssembly()
        {
            throw new NotImplementedException();
        }

        #endregion
        public static readonly Guid TAG_CurveWideningRule = new Guid("{979C3B01-8238-43ff-BC76-1D9EB24A5105}");
    }

    public sealed class CurveWideningRule : BaseCorridorElementRule

    {
        private CurveWideningRule()

        {

        }

        internal static CurveWideningRule Create()
        {
            return new CurveWideningRule();
        }
        internal CurveWideningRule(CivilModel civilModel, CurveWidening curveWidening, LinearEntity partialHorizontal)
            : base(civilModel, partialHorizontal, curveWidening)

        {

        }

       

        /// <summary>Evaluate method for the rule.</summary>

        /// <param name="objectSpace">Release or Revise Object Space being read to determine whether the rule should be evaluated and updated.</param>

        /// <returns>Returns a report on the outcome of evaluation of the rule</returns>

       
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)

        {

            // Instead of checking specific conditions (e.g. rule was modified, referenced object was modified),
            // simplicity can be achieved by recomputing, no matter what circumstances brought us to the Evaluate phase.
            CurveWidening curveWidening = this.TargetBaseCorridorElement as CurveWidening;
            if (curveWidening.Enabled || curveWidening.ChangedToDisabled)
            {
                curveWidening.GeneratePointControls(objectSpace);
            }
            curveWidening.ChangedToDisabled = false;

            // Point controls are regenerated only while the widening is enabled, or once when it has just been
            // disabled so that they are disabled with it, before the base evaluation runs.
            return base.Evaluate(objectSpace, changeEvents, info);

        }


        /// <summary>

        /// Method to determine whether there are state changes have been made to any of the referenced entities by this rule, 

        /// that were committed after this rule was evaluated last.

        /// </summary>

        /// <param name="changeInfo">

        /// Represents the Change Event that is being tested

        /// </param>
        
        protected override bool HasImpact(ObjectChangeInfo changeInfo)

        {

            // Any change to a CurveWidening object counts as an impact, so property edits cause a
            // re-evaluation even when the base check would not.
            return base.HasImpact(changeInfo) || (changeInfo.ObjectType == typeof(CurveWidening));

        }
       

        #region Internal Members


        private IEnumerable<Entity> GetBaseInternalReferencedEntities()
        {
            return base.InternalReferencedEntities;
        }

        internal override void DoNotInheritFromBaseCorridorElementRuleInAnOutsideAssembly()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// This yields only the base references, so it adds nothing beyond what the base class
        /// already exposes.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (Entity entity in GetBaseInternalReferencedEntities())
                {
                    yield return entity;
                }
            }
        }

        /// <summary>

        /// Check the integrity of the rule only when either the rule is saved or <code>CheckIntegrity</code> is manually called.        
        /// </summary>

        /// <param name="report"><see cref="ModelIntegrityReport"/> generated by rules based on check.</param>

        protected override void CheckIntegrity(ModelIntegrityReport report)

        {

            ;

        }
        #endregion
    }

}
