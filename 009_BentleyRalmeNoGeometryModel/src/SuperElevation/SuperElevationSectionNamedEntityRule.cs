/*
 * Ties a superelevation section to a base horizontal element and stores the section's calculator
 * settings. The public constructor does three things: it records the base as a mandatory
 * reference, stores the start and end distances as tagged entries, and may build a rule that cuts
 * the partial horizontal out of the base. It also creates the superelevation name set and links
 * that set back to this rule. The other members read those holders and entries to add, find and
 * remove superelevations, project points onto the base and write the section as XML. Evaluate
 * touches the target section and persists this rule and the target.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// The rule of a superelevation section: it references the base horizontal element and the section's start and end
    /// distances along it, owns the partial horizontal (the base between those distances, made by a
    /// LinElemToLinElemStartEndDistanceRule) and the name set of the section's superelevations, and keeps the
    /// calculator's settings (standards file, design speed, pivot method, e and L selections, runtime variables).
    /// </summary>
    public sealed class SuperElevationSectionNamedEntityRule : EnhancedRule
    {
        /// <summary>
        /// The tag's numeric value is the key that both AddMandatoryReferenceEntity and
        /// GetReferenceEntity use, so both calls must pass the same tag or the base cannot be
        /// found.
        /// </summary>
        private enum ReferenceTag : uint
        {
            BaseHorizontal = 1,
        }

        /// <summary>
        /// AdjustedStartDistance and AdjustedEndDistance read the entries back through GetEntry
        /// with these same keys.
        /// </summary>
        private enum EntryTag : uint
        {
            StartDistance = 1,
            EndDistance = 2,
        }

        /// <summary>
        /// Each getter below reads its holder with an as cast, so an empty holder or one holding
        /// another type yields null instead of throwing.
        /// </summary>
        private IObjectHolder m_targetSuperElevationSectionNamedEntityHolder = new ObjectHolder();
        private IObjectHolder m_superElevationNamedEntitySetHolder = new ObjectHolder();
        private IObjectHolder m_partialHorizontalRuleHolder = new ObjectHolder();
        /// <summary>
        /// The setters below turn null into an empty string, so readers such as GetXml get empty
        /// attributes rather than null.
        /// </summary>
        private string m_ruleFile = string.Empty;
        private string m_designSpeed = string.Empty;
        private string m_pivotMethod = string.Empty;
        private string m_eSelection = string.Empty;
        private string m_lSelection = string.Empty;
        private string m_runtimeVariables = string.Empty;

        /// <summary>
        /// Builds a bare rule with no base reference, no distance entries, no name set and no
        /// partial horizontal.
        /// </summary>
        private SuperElevationSectionNamedEntityRule()
        {
        }

        /// <summary>
        /// Nothing is attached here; from this assembly, the internal holder setters are the way to
        /// attach the target, name set and partial rule.
        /// </summary>
        internal static SuperElevationSectionNamedEntityRule Create()
        {
            return new SuperElevationSectionNamedEntityRule();
        }

        /// <summary>
        /// Passing a null disDef adds no distance entries, and the Adjusted distances then read as
        /// NaN.
        /// </summary>
        internal SuperElevationSectionNamedEntityRule(PlanSpace geometricSpace, CivilModel civilModel, LinearEntity2d reference, DistanceDefinition disDef, string name, IFeatureFactory featureFactory)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.BaseHorizontal, reference);
            if (disDef != null)
            {
                AddEntry((uint)EntryTag.StartDistance, disDef.StartDistance);
                AddEntry((uint)EntryTag.EndDistance, disDef.EndDistance);
            }

            // The partial horizontal is the base between the section's distances, a featurized element of the plan.
            if (reference != null && geometricSpace != null)
                m_partialHorizontalRuleHolder.ObjectReference = new LinElemToLinElemStartEndDistanceRule(civilModel, geometricSpace, reference,
                    disDef, geometricSpace.GetFeaturizedLinearEntity2dInPlanFactory(name, featureFactory), true);

            // The set gets its back-reference to this rule before it is stored in the holder.
            SuperElevationNamedEntitySet set = SuperElevationNamedEntitySet.Create();
            set.ParentSuperElevationSectionNamedEntityRuleHolder.ObjectReference = this;
            m_superElevationNamedEntitySetHolder.ObjectReference = set;
        }

        #region Settings

        /// <summary>
        /// The same null-to-empty rule holds for every setting below.
        /// </summary>
        public string RuleFile { get { return m_ruleFile; } set { m_ruleFile = value ?? string.Empty; } }

        public string DesignSpeed { get { return m_designSpeed; } set { m_designSpeed = value ?? string.Empty; } }

        public string PivotMethod { get { return m_pivotMethod; } set { m_pivotMethod = value ?? string.Empty; } }

        public string ESelection { get { return m_eSelection; } set { m_eSelection = value ?? string.Empty; } }

        public string LSelection { get { return m_lSelection; } set { m_lSelection = value ?? string.Empty; } }

        public string RuntimeVariables { get { return m_runtimeVariables; } set { m_runtimeVariables = value ?? string.Empty; } }

        #endregion

        #region Entities

        /// <summary>
        /// This is null until the target holder is filled; while it is null, Evaluate reports
        /// failure and IsUnresolved returns true.
        /// </summary>
        public SuperElevationSectionNamedEntity TargetSuperElevationSection
        {
            get { return m_targetSuperElevationSectionNamedEntityHolder.ObjectReference as SuperElevationSectionNamedEntity; }
        }

        public SuperElevationNamedEntitySet SuperElevationNameSet
        {
            get { return m_superElevationNamedEntitySetHolder.ObjectReference as SuperElevationNamedEntitySet; }
        }

        /// <summary>The element the section lies along.</summary>
        public LinearEntity2d BaseHorizontal
        {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.BaseHorizontal); }
        }

        /// <summary>The rule making the partial horizontal (its reference is the base horizontal).</summary>
        public LinElemToLinElemStartEndDistanceRule BaseLinEnt2dRule
        {
            get { return m_partialHorizontalRuleHolder.ObjectReference as LinElemToLinElemStartEndDistanceRule; }
        }

        /// <summary>The base between the section's start and end distances.</summary>
        public LinearEntity2d PartialHorizontal
        {
            // The check avoids dereferencing a missing partial rule, which happens when the
            // constructor had no reference or no plan space.
            get { return BaseLinEnt2dRule == null ? null : BaseLinEnt2dRule.TargetLinearEntity; }
        }

        internal IObjectHolder TargetSuperElevationSectionNamedEntityHolder
        {
            get { return m_targetSuperElevationSectionNamedEntityHolder; }
            // The setter replaces the holder object itself, not just its reference, so the old
            // holder no longer shares state with this rule.
            set { m_targetSuperElevationSectionNamedEntityHolder = value; }
        }

        internal IObjectHolder SuperElevationNamedEntitySetHolder
        {
            get { return m_superElevationNamedEntitySetHolder; }
            set { m_superElevationNamedEntitySetHolder = value; }
        }

        internal IObjectHolder PartialHorizontalRuleHolder
        {
            get { return m_partialHorizontalRuleHolder; }
            set { m_partialHorizontalRuleHolder = value; }
        }

        #endregion

        #region Distances

        /// <summary>The section's start along the base (its distance entry); NaN without one.</summary>
        public double AdjustedStartDistance
        {
            get
            {
                // A missing entry, or an entry that is not a DistanceAlongEntry, gives NaN.
                DistanceAlongEntry entry = GetEntry((uint)EntryTag.StartDistance) as DistanceAlongEntry;
                return entry != null ? entry.Value : double.NaN;
            }
        }

        /// <summary>The section's start along the base's extended stationing.</summary>
        public double StartDistance
        {
            // There is no null check here, so reading this needs a resolved base horizontal; it
            // converts the base-relative start into the base's extended stationing.
            get { return BaseHorizontal.AdjustDistanceAlongBaseToDistanceAlongExtended(AdjustedStartDistance); }
        }

        /// <summary>The section's end along the base (its distance entry); NaN without one.</summary>
        public double AdjustedEndDistance
        {
            get
            {
                DistanceAlongEntry entry = GetEntry((uint)EntryTag.EndDistance) as DistanceAlongEntry;
                return entry != null ? entry.Value : double.NaN;
            }
        }

        /// <summary>The section's end along the base's extended stationing.</summary>
        public double EndDistance
        {
            // This has the same precondition as StartDistance: the base horizontal must be
            // resolved.
            get { return BaseHorizontal.AdjustDistanceAlongBaseToDistanceAlongExtended(AdjustedEndDistance); }
        }

        #endregion

        #region Superelevations

        public SuperElevationNamedEntity AddSuperElevation(string name, OptionEntry<SuperElevationType> type,
            OptionEntry<Bentley.RalmeNo.Geometry.Side> side, DistanceEntry insideEdgeOffset, DistanceEntry width, SlopeEntry normalCrossSlope)
        {
            // Passes null start and stop distances, leaving their handling to the
            // SuperElevationNamedEntity constructor.
            return AddSuperElevation(name, type, side, insideEdgeOffset, width, null, null, normalCrossSlope);
        }

        /// <summary>Makes a superelevation on the base horizontal and adds it to the section's name set under the name.</summary>
        public SuperElevationNamedEntity AddSuperElevation(string name, OptionEntry<SuperElevationType> type,
            OptionEntry<Bentley.RalmeNo.Geometry.Side> side, DistanceEntry insideEdgeOffset, DistanceEntry width, DistanceAlongEntry startDistance,
            DistanceAlongEntry stopDistance, SlopeEntry normalCrossSlope)
        {
            SuperElevationNamedEntitySet set = SuperElevationNameSet;
            // Without a name set, no superelevation is created and null is returned.
            if (set == null)
                return null;
            // The base is cast with as, so a base that is not a LinearEntity2dInPlan reaches the
            // new superelevation as null.
            SuperElevationNamedEntity super = new SuperElevationNamedEntity(CivilModel, type, side, insideEdgeOffset, width,
                startDistance, stopDistance, normalCrossSlope, BaseHorizontal as LinearEntity2dInPlan);
            // The result is whatever the set's Add returns for this name and entity.
            return set.Add(name, super);
        }

        /// <summary>The superelevation whose inside and outside edges lie at the offsets (within the point tolerance).</summary>
        public SuperElevationNamedEntity GetSuperElevationByEdgesOffsets(double insideEdgeOffset, double outsideEdgeOffset)
        {
            if (SuperElevationNameSet == null)
                return null;
            // Returns the first match in set order, and both offsets must differ by strictly less
            // than the tolerance. For example, a stored pair of 3.0 and 6.0 matches a query of 3.0
            // and 6.0, but matches nothing when either value is off by the full tolerance.
            foreach (SuperElevationNamedEntity super in SuperElevationNameSet.SuperElevations)
                if (Math.Abs(super.InsideEdgeOffset - insideEdgeOffset) < LinearGeometry.Base.__TOL__ && Math.Abs(super.OutsideEdgeOffset - outsideEdgeOffset) < LinearGeometry.Base.__TOL__)
                    return super;
            return null;
        }

        /// <summary>The first transition of the section's superelevations with the name.</summary>
        public SuperElevationTransitionEntity GetSuperElevationTransitionByName(string name)
        {
            if (SuperElevationNameSet == null)
                return null;
            // Searches superelevations in set order, then each superelevation's transitions. Null
            // transitions are skipped, and names compare by exact, case-sensitive string equality.
            foreach (SuperElevationNamedEntity super in SuperElevationNameSet.SuperElevations)
                foreach (SuperElevationTransitionEntity transition in super.SuperTransitions)
                    if (transition != null && transition.Name == name)
                        return transition;
            return null;
        }

        public void RemoveSuperElevation(string name)
        {
            // The ExistName guard makes removing an absent name, or removing with no set, do
            // nothing.
            if (SuperElevationNameSet != null && SuperElevationNameSet.ExistName(name))
                SuperElevationNameSet.Remove(name);
        }

        /// <summary>Drops the transitions of every superelevation of the section.</summary>
        public void RemoveTransitions()
        {
            if (SuperElevationNameSet == null)
                return;
            // Only superelevations that have a rule lose their transitions; the others are left as
            // they are.
            foreach (SuperElevationNamedEntity super in SuperElevationNameSet.SuperElevations)
                if (super.Rule != null)
                    super.Rule.RemoveSuperTransitions();
        }

        #endregion

        #region Geometry

        /// <summary>The signed offset of the edge's start from the base horizontal; NaN without either.</summary>
        public double GetOffsetFromBaseLine(LinearEntity edge)
        {
            // The offset is measured at the edge's plan start point only. It is NaN when the edge,
            // its plan geometry or the base is missing, or when the projection returns no point.
            if (edge == null || edge.PlanGeometry == null || BaseHorizontal == null)
                return double.NaN;
            LinearPoint point = BaseHorizontal.BaseGeometry.ProjectPointOnPerpendicular(edge.PlanGeometry.StartPoint.Coordinates);
            return point == null ? double.NaN : point.Offset;
        }

        /// <summary>The point's projection on the base horizontal (its station and offset there).</summary>
        public LinearPoint ProjectPointToSuperStation(DPoint3d point)
        {
            if (BaseHorizontal == null)
                return null;
            // The returned LinearPoint carries the station and offset on the base; it is null
            // without a base.
            return BaseHorizontal.BaseGeometry.ProjectPointOnPerpendicular(point);
        }

        /// <summary>The point of the element across from the base horizontal's station.</summary>
        public LinearPoint ProjectSuperStationToLinearElement(double station, LinearElement element)
        {
            if (BaseHorizontal == null || element == null)
                return null;
            // Takes the point on the base at the station with zero offset, then projects it
            // perpendicularly onto the element. Either step returning null gives null.
            LinearPoint basePoint = BaseHorizontal.BaseGeometry.GetPointAtDistanceOffset(station, 0.0);
            return basePoint == null ? null : element.ProjectPointOnPerpendicular(basePoint.Coordinates);
        }

        public bool IsUnresolved(IObjectTracker objectSpace)
        {
            // objectSpace is dereferenced first and is not checked for null. The section also
            // counts as unresolved when its base or target is missing.
            return objectSpace.IsObjectUnresolved(this) || BaseHorizontal == null || TargetSuperElevationSection == null;
        }

        #endregion

        /// <summary>
        /// Writes the section (name, settings, distances) and the transition points of its superelevations under the
        /// parent node (the document when there is none).
        /// </summary>
        public void GetXml(IObjectTracker objectSpace, XmlDocument xmlDocument, XmlNode parentNode)
        {
            XmlElement section = xmlDocument.CreateElement("SuperElevationSection");
            SuperElevationSectionNamedEntity target = TargetSuperElevationSection;
            // Without a target section, the name is written as an empty string.
            section.SetAttribute("name", target != null ? target.Name : string.Empty);
            section.SetAttribute("standardsFile", RuleFile);
            section.SetAttribute("designSpeed", DesignSpeed);
            section.SetAttribute("pivotMethod", PivotMethod);
            section.SetAttribute("eSelection", ESelection);
            section.SetAttribute("lSelection", LSelection);
            // These are the adjusted, base-relative distances, not the extended ones, written in
            // invariant culture. A missing entry is written as NaN.
            section.SetAttribute("startDistance", AdjustedStartDistance.ToString(CultureInfo.InvariantCulture));
            section.SetAttribute("endDistance", AdjustedEndDistance.ToString(CultureInfo.InvariantCulture));
            if (SuperElevationNameSet != null)
            {
                foreach (SuperElevationNamedEntity super in SuperElevationNameSet.SuperElevations)
                {
                    XmlElement superElement = xmlDocument.CreateElement("SuperElevation");
                    superElement.SetAttribute("name", super.Name);
                    superElement.SetAttribute("insideEdgeOffset", super.InsideEdgeOffset.ToString(CultureInfo.InvariantCulture));
                    superElement.SetAttribute("outsideEdgeOffset", super.OutsideEdgeOffset.ToString(CultureInfo.InvariantCulture));
                    // Each superelevation gets a fresh dictionary, which GetXmlPointData fills by
                    // ref. The Transition elements follow the dictionary's enumeration order.
                    Dictionary<string, TransitionData> points = new Dictionary<string, TransitionData>();
                    super.GetXmlPointData(ref points);
                    foreach (KeyValuePair<string, TransitionData> point in points)
                    {
                        XmlElement pointElement = xmlDocument.CreateElement("Transition");
                        pointElement.SetAttribute("name", point.Key);
                        pointElement.SetAttribute("type", point.Value.PointType.ToString());
                        pointElement.SetAttribute("station", point.Value.Station.ToString(CultureInfo.InvariantCulture));
                        pointElement.SetAttribute("value", point.Value.Value.ToString(CultureInfo.InvariantCulture));
                        superElement.AppendChild(pointElement);
                    }
                    // The superelevation element is appended to the section only after all its
                    // transitions have been added.
                    section.AppendChild(superElement);
                }
            }
            (parentNode ?? xmlDocument).AppendChild(section);
        }

        #region Rule

        /// <summary>
        /// Evaluation does no geometric work; it only marks and persists.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            try
            {
                // A null tracker, null change events or a missing target section fails the
                // evaluation before anything is touched.
                if (objectSpace == null || changeEvents == null || TargetSuperElevationSection == null)
                    return new RuleEvaluationReport(RuleProcessingStatus.Failure);
                // The section follows its base: touched, so what reads it computes again.
                TargetSuperElevationSection.Touch();
                // Both this rule and the touched target are handed to the tracker for persistence.
                objectSpace.PersistChanges(this);
                objectSpace.PersistChanges(TargetSuperElevationSection);
                return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }
            catch (Exception e)
            {
                // Any exception becomes a failure report carrying error severity, the exception's
                // source and its message, so Evaluate does not throw to its caller.
                return new RuleEvaluationReport(RuleProcessingStatus.Failure, LogSeverity.Error, e.Source, e.Message);
            }
        }

        #endregion
    }
}
