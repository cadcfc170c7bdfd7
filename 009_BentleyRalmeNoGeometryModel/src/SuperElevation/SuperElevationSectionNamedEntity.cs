/*
 * Wraps a superelevation section whose data and behaviour live in a separate rule object reached
 * through an object holder; almost every member forwards to that rule and returns a neutral value
 * (null, 0.0, NaN or false) when no rule is held. Lanes can be generated from a template's points,
 * or from the template dropped on a corridor near this section, and each lane is added through the
 * rule. Transition values are found by projecting a point onto the section and asking the named
 * superelevation. A nesting counter brackets compute passes, setting transition compute flags on
 * entry and resetting them when the outermost pass ends.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Metadata;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.InstanceManager;
using Bentley.RalmeNo.Instancing;
using Bentley.RalmeNo.Project;
using Bentley.RalmeNo.Geometry;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.Civil;
using Bentley.Civil.RoadwayDesigner.Core;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using System.Xml;
using Bentley.RalmeNo.Geometry.Utilities;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// Section entity whose state is held by a SuperElevationSectionNamedEntityRule; callers must
    /// expect null or default results whenever that rule is absent.
    /// </summary>
    public class SuperElevationSectionNamedEntity : FeaturizedEntity
    {
        /// <summary>
        /// Counter changed only through Touch and the TouchCount property.
        /// </summary>
        private int m_touchCount = 0;
        /// <summary>
        /// Nesting depth of BeginCompute/EndCompute pairs, not a boolean; zero means no compute
        /// pass is active.
        /// </summary>
        private int m_bComputing = 0;
        /// <summary>
        /// Holds the section's rule; the Rule property reads it back with a type check, so any
        /// other object here makes Rule null.
        /// </summary>
        private IObjectHolder m_superElevationSectionNamedEntityRuleHolder = new ObjectHolder();
        /// <summary>
        /// Text kept for callers through XmlComputationFragment; starts as an empty string.
        /// </summary>
        string m_computationXmlFragment = string.Empty;
        #region Constructor(s)
        /// <summary>
        /// Default constructor.
        /// </summary>
        protected SuperElevationSectionNamedEntity() : base(false)
        {
        }     
        #endregion
        
        /// <summary>
        /// Creates a new instance of the SuperElevationSectionNamedEntity class
        /// </summary>
        /// <returns>The new instance of the SuperElevationSectionNamedEntity class</returns>
        internal static SuperElevationSectionNamedEntity Create()
        {
            // Uses the protected constructor, which gives the holder no rule, so Rule stays null
            // until a holder is assigned through SuperElevationSectionNamedEntityRuleHolder.
            return new SuperElevationSectionNamedEntity();
        }

        internal SuperElevationSectionNamedEntity(PlanSpace geometricSpace, LinearEntity2d reference, DistanceDefinition disDef, string name, Bentley.RalmeNo.Model.IFeatureFactory featureFactory)
            : base (false)
        {
            // The rule is given both the geometric space and that space's civil model, taken from
            // geometricSpace.GeometricModel.
            m_superElevationSectionNamedEntityRuleHolder.ObjectReference = new SuperElevationSectionNamedEntityRule(
                                        geometricSpace, geometricSpace.GeometricModel.CivilModel, reference, disDef, name, featureFactory);

            // Object settings are copied from the partial horizontal only when both the rule and
            // that horizontal exist; otherwise the base defaults stand.
            if (Rule != null && Rule.PartialHorizontal != null)
            {
                this.ObjectSettings = Rule.PartialHorizontal.ObjectSettings;
            }
        }

        /// <summary>
        /// Gets the super elevation section set this entity belongs to.
        /// </summary>
        public SuperElevationSectionNamedEntitySet ParentSet
            {
            get 
                { 
                // The as-cast yields null when the entity belongs to no set or to a set of another
                // type.
                return this.NamedEntitySet as SuperElevationSectionNamedEntitySet; 
                } 
        }

        /// <summary>
        /// Gets the super named entity set this entity references.
        /// </summary>
        public SuperElevationNamedEntitySet SuperElevationNameSet
        {
            get
            {
                if (Rule == null)
                {
                    return null;
                }

                return Rule.SuperElevationNameSet;
            }
        }

        /// <summary>
        /// Gets the base/primary 2dHorizontal element that is referenced by this entity.
        /// </summary>
        public LinearEntity2d BaseHorizontal2d
        {
            get
            {
                if (Rule == null)
                {
                    return null;
                }

                return Rule.BaseHorizontal;
            }
        }

        /// <summary>
        /// Gets the base/primary 2dHorizontal element that is referenced by this entity.
        /// </summary>
        public LinearEntity2dInPlan BaseHorizontal
        {
            get
            {
                if (Rule == null)
                {
                    return null;
                }

                // Unlike BaseHorizontal2d, this returns null when the base horizontal exists but
                // is not a LinearEntity2dInPlan.
                return Rule.BaseHorizontal as LinearEntity2dInPlan;
            }
        }

        /// <summary>
        /// Returns the rule.
        /// </summary>
        public SuperElevationSectionNamedEntityRule Rule
        {
            get 
            {
                // Every forwarding member below tests this property first, so a missing or wrongly
                // typed holder reference quietly turns them into no-ops.
                return m_superElevationSectionNamedEntityRuleHolder.ObjectReference as SuperElevationSectionNamedEntityRule;
            }
        }

        /// <summary>
        /// Gets the Adjusted start distance of this entity.
        /// </summary>
        public double AdjustedStartDistance
        {
            get
            {
                if (Rule == null)
                {
                    // A missing rule reports 0.0, which cannot be told apart from a real distance
                    // of zero without checking Rule.
                    return 0.0;
                }

                return Rule.AdjustedStartDistance;
            }
        }

        /// <summary>
        /// Gets the start distance of this entity.
        /// </summary>
        public double StartDistance
        {
            get
            {
                if (Rule == null)
                {
                    return 0.0;
                }

                return Rule.StartDistance;
            }
        }

        /// <summary>
        /// Gets the Adjusted end distance of this section.
        /// </summary>
        public double AdjustedEndDistance
        {
            get
            {
                if (Rule == null)
                {
                    return 0.0;
                }

                return Rule.AdjustedEndDistance;
            }
        }

        /// <summary>
        /// Gets the end distance of this section.
        /// </summary>
        public double EndDistance
        {
            get
            {
                if (Rule == null)
                {
                    return 0.0;
                }

                return Rule.EndDistance;
            }
        }

        /// <summary>
        /// Plain storage; nothing in this class reads or writes the fragment itself.
        /// </summary>
        public string XmlComputationFragment
        {
            get { return m_computationXmlFragment; }
            set { m_computationXmlFragment = value; }
        }

        /// <summary>
        /// Creates a new super elevation entity and adds it into the list of superelevations
        /// </summary>
        /// <param name="name">Name of the new superelevation</param>
        /// <param name="type">The type of super elevation: Primary or Transition</param>
        /// <param name="side">Which side this superelevation is on: Left or Right</param>
        /// <param name="insideEdgeOffset">The offset from the centerline to the inside edge of this super</param>
        /// <param name="width">The width of this superelevation</param>
        /// <param name="normalCrossSlope">The normal cross slope value for this super</param>
        /// <returns>The superelevation entity that is created</returns>
        public SuperElevationNamedEntity AddSuperElevation(string name, OptionEntry<SuperElevationType> type,
            OptionEntry<Side> side, DistanceEntry insideEdgeOffset, DistanceEntry width, SlopeEntry normalCrossSlope)
        {
            if (Rule == null)
            {
                return null;
            }

            return Rule.AddSuperElevation(name, type, side, insideEdgeOffset, width, normalCrossSlope);
        }

        /// <summary>
        /// Creates a new super elevation entity and adds it into the list of superelevations
        /// </summary>
        /// <param name="name">Name of the new superelevation</param>
        /// <param name="type">The type of super elevation: Primary or Transition</param>
        /// <param name="side">Which side this superelevation is on: Left or Right</param>
        /// <param name="insideEdgeOffset">The offset from the centerline to the inside edge of this super</param>
        /// <param name="width">The width of this superelevation</param>
        /// <param name="startDistance">The start distance along the section of this super</param>
        /// <param name="stopDistance">The stop distance along the section of this super</param>
        /// <param name="normalCrossSlope">The normal cross slope value for this super</param>
        /// <returns>The superelevation entity that is created</returns>
        public SuperElevationNamedEntity AddSuperElevation(string name, OptionEntry<SuperElevationType> type,
            OptionEntry<Side> side, DistanceEntry insideEdgeOffset, DistanceEntry width, DistanceAlongEntry startDistance,
            DistanceAlongEntry stopDistance, SlopeEntry normalCrossSlope)
        {
            if (Rule == null)
            {
                return null;
            }

            return Rule.AddSuperElevation(name, type, side, insideEdgeOffset, width, startDistance, stopDistance, normalCrossSlope);
        }

        /// <summary>
        /// Finds a template drop on the corridor's base rule covering this section and builds lanes
        /// from its template; returns false when the corridor is null or no drop is found.
        /// </summary>
        public bool AddLanesByCorridor(Corridor corridor)
        {
            if (corridor != null)
            {
                // Midpoint of the section, e.g. start 100 and end 300 give 200; the midpoint is
                // tried first, then the start, then the end.
                double midstation = (this.EndDistance + this.StartDistance) / 2.0f;
                
                TemplateDrop tdrop;
                tdrop = CorridorRuleHelpers.FindTemplateDrop(corridor.BaseRule, midstation);
                if (tdrop == null)
                {
                    tdrop = CorridorRuleHelpers.FindTemplateDrop(corridor.BaseRule, this.StartDistance);
                }
                if (tdrop == null)
                {
                    tdrop = CorridorRuleHelpers.FindTemplateDrop(corridor.BaseRule, this.EndDistance);
                }

                if (tdrop != null)
                {
                    // The result is AddLanesByTemplate's, so it is true only if at least one lane
                    // was added.
                    return AddLanesByTemplate(tdrop.Template);
                }
            }
            return false;
        }

        /// <summary>
        /// Does not test Rule for null before use, unlike the other members.
        /// </summary>
        public bool AutoAddAndProcessXMLEngine(Bentley.RalmeNo.Objects.IObjectSpace activeObjectSpace, string superFileName)
        {

            // The rule file name is set before the calculator is built from the rule, so the
            // calculator is built from a rule that already names that file.
            Rule.RuleFile = superFileName;
            SuperelevationCalculator sep = new SuperelevationCalculator(Rule);
            // Four settings are copied from the calculator's corridor creation settings onto the
            // rule before the engine runs on it.
            Rule.ESelection = sep.CreationByCorridorSettings.ESelection;
            Rule.LSelection = sep.CreationByCorridorSettings.LSelection;
            Rule.DesignSpeed = sep.CreationByCorridorSettings.DesignSpeed;
            Rule.PivotMethod = sep.CreationByCorridorSettings.PivotMethod;
            // The return value is the engine's result.
            return SuperElevationHelpers.RunEngine(activeObjectSpace, Rule);
        }
        /// <summary>
        /// Turns adjacent template points into Primary lanes, sorted left to right by X; returns
        /// true if any lane was added, false for a null template or when none were.
        /// </summary>
        public bool AddLanesByTemplate(Template template)
        {
            bool retval = false;
            if (template != null)
            {
                TemplateHelpers.SetDelimitor();
                ICollection pointNames = TemplateHelpers.GetTemplatePointNames(template.Value, true);

                List<SuperPoint> superPointsList = new List<SuperPoint>();

                foreach (string pointName in pointNames)
                {
                    double pointX = 0.0;
                    double pointY = 0.0;
                    // Points whose coordinates cannot be read are left out of the list.
                    if (TemplateHelpers.GetPointCoordinates(template.Value, pointName, ref pointX, ref pointY))
                    {
                        SuperPoint newSuperPoint = new SuperPoint(pointName, pointX, pointY);
                        // Insertion sort by X: a new point goes before the first point with a
                        // larger X, so points with equal X keep their read order.
                        if (superPointsList.Count == 0)
                        {
                            superPointsList.Add(newSuperPoint);
                        }
                        else
                        {
                            int i;
                            for (i = 0; i < superPointsList.Count; ++i)
                            {
                                if (newSuperPoint.X < superPointsList[i].X)
                                {
                                    superPointsList.Insert(i, newSuperPoint);
                                    break;
                                }
                            }
                            if (i == superPointsList.Count) //Reached the end
                            {
                                superPointsList.Add(newSuperPoint);
                            }
                        }
                    }
                }
                // Every lane made here is typed Primary.
                OptionEntry<SuperElevationType> type = new OptionEntry<SuperElevationType>(SuperElevationType.Primary);
                for (int i = 1; i < superPointsList.Count; ++i)
                {
                    SuperPoint sp2 = superPointsList[i];
                    SuperPoint sp1 = superPointsList[i - 1];
                    double offset = 0.0f;
                    double width = 0.0f;
                    double slope = 0.0f;
                    string name = "";
                    OptionEntry<Side> side;
                    // Left lane when the outer point of the pair is at or near X = 0; e.g. sp1
                    // (-12, -0.24) and sp2 (0, 0) give offset 0, width 12 and slope (-0.24 - 0) /
                    // 12 = -0.02, named inner point first.
                    if (sp2.X < 0.0f || ComparisonHelpers.DistancesNearEqual(sp2.X, 0.0f))
                    {
                        name = sp2.Name;
                        name += " - ";
                        name += sp1.Name;
                        side = new OptionEntry<Side>(Side.Left);
                        offset = -sp2.X;
                        width = sp2.X - sp1.X;
                        // Width cannot be zero here for distinct X values, but two points with
                        // equal X give a zero width; such a pair is skipped below.
                        slope = (sp1.Y - sp2.Y) / width;
                    }
                    else if (sp1.X > 0.0f || ComparisonHelpers.DistancesNearEqual(sp1.X, 0.0f))
                    {
                        // Right lane when the inner point is at or near X = 0 or beyond; e.g. sp1
                        // (0, 0) and sp2 (12, -0.24) give offset 0, width 12 and slope -0.02, so
                        // both sides measure slope outward from the centerline.
                        name = sp1.Name;
                        name += " - ";
                        name += sp2.Name;
                        side = new OptionEntry<Side>(Side.Right);
                        offset = sp1.X;
                        width = sp2.X - sp1.X;
                        slope = (sp2.Y - sp1.Y) / width;
                    }
                    else
                    {
                        // A pair that straddles the centerline (sp1 left of it, sp2 right of it)
                        // yields no lane.
                        continue;
                    }

                    // A pair with no width, such as a vertical face, is not turned into a lane.
                    if (ComparisonHelpers.DistancesNearEqual(width, 0.0f))
                    {
                        continue;
                    }

                    DistanceEntry offsetEntry = new DistanceEntry(offset);
                    DistanceEntry widthEntry = new DistanceEntry(width);
                    SlopeEntry slopeEntry = new SlopeEntry(slope);
                    widthEntry.Value = width;

                    // A null result from AddSuperElevation (such as when no rule is held) does not
                    // stop the loop; later pairs are still tried.
                    if (AddSuperElevation(name, type, side, offsetEntry, widthEntry, slopeEntry) != null)
                    {
                        retval = true;

                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Gets the superelevation by its left and right offset from centerline
        /// </summary>
        /// <param name="insideEdgeOffset">Inside edge</param>
        /// <param name="outsideEdgeOffset">Outside edge</param>
        public SuperElevationNamedEntity GetSuperElevationByEdgeOffsets(double insideEdgeOffset, double outsideEdgeOffset)
        {
            if (Rule == null)
            {
                return null;
            }

            // Forwards both offsets unchanged to the rule's edge-offset lookup.
            return Rule.GetSuperElevationByEdgesOffsets(insideEdgeOffset, outsideEdgeOffset );
        }
       
        /// <summary>
        /// Gets the superelevation by its name
        /// </summary>
        public SuperElevationNamedEntity GetSuperElevationByName(string name)
        {
            if (SuperElevationNameSet != null)
            {
                // Checking ExistName first means a name not in the set returns null instead of
                // reaching Get.
                if (SuperElevationNameSet.ExistName(name))
                {
                    return (SuperElevationNameSet.Get(name) as SuperElevationNamedEntity);
                }
            }

            return null;
        }

        /// <summary>
        /// Returns null when no rule is held, otherwise the rule's lookup result.
        /// </summary>
        public SuperElevationTransitionEntity  GetSuperElevationTransitionByName(string name)
        {
            if (Rule == null)
            {
                return null;
            }

            return Rule.GetSuperElevationTransitionByName(name);
        }

        public double GetOffsetFromBaseLine(LinearEntity edge )
        {
            if (Rule == null)
            {
                // NaN marks a missing rule; callers must test with double.IsNaN, since ordinary
                // comparisons with NaN are always false.
                return double.NaN;
            }

            return Rule.GetOffsetFromBaseLine(edge );
        }

        public bool GetTransitionValue(string name, DPoint3d point, out double value)
        {
            // Debug.Assert only runs in debug builds; in release a null set simply leads to a
            // false return below.
            System.Diagnostics.Debug.Assert(SuperElevationNameSet != null, "Cannot get transition value, SuperElevationNameSet is null.");

            // When the name is not found the output stays 0.0 and the method returns false.
            value = 0.0;
            SuperElevationNamedEntity super = GetSuperElevationByName(name);

            if (super != null)
            {
                value = super.NormalCrossSlope;
                // The superelevation's normal cross slope is written into value first so that it
                // is the answer whenever the projection does not reach the section.
                LinearPoint linearPoint = ProjectPointToSuperStation(point);

                // Off the section or on its extension the normal cross slope applies
                if (linearPoint == null || linearPoint.IsOnExtension)
                {
                    return true;
                }

                // On the section, the superelevation supplies both the value and the success flag
                // for the projected distance along.
                return super.GetTransitionValue(linearPoint.DistanceAlong, out value);
            }

            return false;
        }

        /// <summary>
        /// Produces the rule's XML as a string; with no rule the result is the OuterXml of an empty
        /// document.
        /// </summary>
        public string GetXml(IObjectTracker objectSpace)
        {
            XmlDocument xmldoc = new XmlDocument();
            if (Rule != null)
            {
                // XML generation is bracketed by a compute pass on the target section, with the
                // compute flags set at the start, and the pass is closed again afterwards.
                if (Rule.TargetSuperElevationSection != null)
                    Rule.TargetSuperElevationSection.BeginCompute(true);

                Rule.GetXml(objectSpace, xmldoc, null);

                if (Rule.TargetSuperElevationSection != null)
                    Rule.TargetSuperElevationSection.EndCompute();

            }
            return xmldoc.OuterXml;
        }


        /// <summary>
        /// True when every Primary superelevation on each side shares one normal cross slope within
        /// SlopesNearEqual tolerance; Transition entries are ignored and the two sides may differ.
        /// </summary>
        public bool IsCrossSlopeConstant()
        {
            List<SuperElevationNamedEntity> leftSide = new List<SuperElevationNamedEntity>();
            List<SuperElevationNamedEntity> rightSide = new List<SuperElevationNamedEntity>(); 
 
            foreach( SuperElevationNamedEntity e in this.SuperElevationNameSet )
            {
            	if( e.Type == SuperElevationType.Primary )
                {
                    // Anything whose side is not Left is grouped with the right side.
                    if(e.SideOfCenterline == Side.Left )
                    {
                        leftSide.Add(e);
                    }
                    else
                    {
                        rightSide.Add(e);
                    }
                }	                
            }

            if (leftSide.Count > 1)
            {
                for(int i=1; i<leftSide.Count; ++i)
                {
                    // Each entry is compared with the first one on its side, not with its
                    // neighbour, so drift cannot add up along the list.
                    if (!ComparisonHelpers.SlopesNearEqual(leftSide[0].NormalCrossSlope, leftSide[i].NormalCrossSlope))
                    {
                        return false;
                    }
                }
            }

            if (rightSide.Count > 1)
            {
                for (int i = 1; i < rightSide.Count; ++i)
                {
                    if (!ComparisonHelpers.SlopesNearEqual(rightSide[0].NormalCrossSlope, rightSide[i].NormalCrossSlope))
                    {
                        return false;
                    }
                }
            }

            // A side with zero or one Primary entry never causes a false result.
            return true;
        }

        /// <summary>
        /// Same test as the parameterless overload, but hands back the grouped Primary lists.
        /// </summary>
        public bool IsCrossSlopeConstant(ref List<SuperElevationNamedEntity> leftSide, ref List<SuperElevationNamedEntity> rightSide)
        {
            // The caller's lists are replaced by new ones, and both are filled completely before
            // any comparison can return.
            leftSide = new List<SuperElevationNamedEntity>();
            rightSide = new List<SuperElevationNamedEntity>();

            foreach (SuperElevationNamedEntity e in this.SuperElevationNameSet)
            {
                if (e.Type == SuperElevationType.Primary)
                {
                    if (e.SideOfCenterline == Side.Left)
                    {
                        leftSide.Add(e);
                    }
                    else
                    {
                        rightSide.Add(e);
                    }
                }
            }

            if (leftSide.Count > 1)
            {
                for (int i = 1; i < leftSide.Count; ++i)
                {
                    if (!ComparisonHelpers.SlopesNearEqual(leftSide[0].NormalCrossSlope, leftSide[i].NormalCrossSlope))
                    {
                        return false;
                    }
                }
            }

            if (rightSide.Count > 1)
            {
                for (int i = 1; i < rightSide.Count; ++i)
                {
                    if (!ComparisonHelpers.SlopesNearEqual(rightSide[0].NormalCrossSlope, rightSide[i].NormalCrossSlope))
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        public bool IsUnresolved(IObjectTracker objectSpace)
        {
            // A missing rule counts as unresolved.
            return Rule == null || Rule.IsUnresolved(objectSpace);
        }

        /// <summary>
        /// Tries to determine the number of LinElemToLinElemStartEndDistanceRule for a horzEnt
        /// </summary>
        /// <param name="horzEnt">The horizontal element whose rule references are counted</param>
        /// <returns>The number of LinElemToLinElemStartEndDistanceRule references</returns>
        public static int GetNumberOfLinElemToLinElemStartEndDistanceRule(LinearEntity2dInPlan horzEnt)
        {
            // Counts by enumerating the strict rule references; a null element gives 0.
            int numberRule = 0;
            if (horzEnt != null)
            {
                foreach (var linearRule in horzEnt.GetRuleReferencesStrict<LinElemToLinElemStartEndDistanceRule>())
                {
                    numberRule++;
                }
            }

            return numberRule;
        }

        /// <summary>
        /// Returns null when no rule is held; GetTransitionValue treats a null projection like a
        /// point off the section.
        /// </summary>
        public LinearPoint ProjectPointToSuperStation(DPoint3d point)
        {
            if (Rule == null)
            {
                return null;
            }

            return Rule.ProjectPointToSuperStation(point);
        }

        /// <summary>
        /// Returns null when no rule is held, otherwise the rule's projection of the station onto
        /// the element.
        /// </summary>
        public LinearPoint ProjectSuperStationToLinearElement(double station, LinearElement element)
        {
            if (Rule == null)
            {
                return null;
            }

            return Rule.ProjectSuperStationToLinearElement(station, element);
        }

        /// <summary>
        /// Deletes every superelevation of this section through the object space, then persists the
        /// section; does nothing when objectSpace is null.
        /// </summary>
        public void RemoveAllSuperElevations(IObjectTracker objectSpace)
        {
            if (objectSpace != null)
            {
                // Names are collected first so the set is not being enumerated while its entries
                // are marked for deletion.
                List<string> names = new List<string>();
                foreach (SuperElevationNamedEntity super in this.SuperElevationNameSet)
                {
                    names.Add(super.Name);
                }

                foreach (var name in names)
                {
                    // Each entity is looked up again by name and skipped if the lookup no longer
                    // finds it.
                    SuperElevationNamedEntity super = GetSuperElevationByName(name);
                    if (super != null)
                    {
                        objectSpace.MarkForDeletion(super);
                        objectSpace.PersistChanges(super);
                    }
                }
                // The section is persisted after all its superelevations have been marked and
                // persisted.
                objectSpace.PersistChanges(this);
            }
        }

        /// <summary>
        /// Does nothing when no rule is held.
        /// </summary>
        public void RemoveSuperElevation(string name)
        {
            if (Rule != null)
            {
                Rule.RemoveSuperElevation(name);
            }
        }

        /// <summary>
        /// Does nothing when no rule is held.
        /// </summary>
        public void RemoveTransitions()
        {
            if (Rule != null)
            {
                Rule.RemoveTransitions();
            }
        }

        /// <summary>
        /// Gets a list of the names of all superelevations in this section
        /// </summary>
        public List<string> GetSuperElevationNames()
        {
            // Names come back in the set's enumeration order.
            List<string> names = new List<string>();
            foreach(SuperElevationNamedEntity super in this.SuperElevationNameSet)
            {
                names.Add(super.Name);
            }

            return names;
        }

        /// <summary>
        /// Gets a list of point names from all the superelevations in this section
        /// </summary>
        public List<string> GetSuperElevationPointNames()
        {
            List<string> pointNames = new List<string>();
            foreach (SuperElevationNamedEntity super in this.SuperElevationNameSet)
            {
                // Point names of all superelevations are concatenated; duplicates across
                // superelevations are kept.
                pointNames.AddRange(super.GetPointNames());
            }

            return pointNames;
        }

        /// <summary>
        /// Enters a possibly nested compute pass; each call must be matched by an EndCompute.
        /// </summary>
        public void BeginCompute( bool bSetComputed )
        {
            m_bComputing++;

            // Flags are set only on the outermost call, so a nested BeginCompute(true) inside a
            // pass opened with false sets nothing.
            if (bSetComputed && m_bComputing == 1)
            {
                foreach (SuperElevationNamedEntity seNE in this.SuperElevationNameSet)
                {
                    foreach (SuperElevationTransitionEntity se in seNE.SuperTransitions)
                    {
                        se.Rule.DistanceComputed = true;
                        se.Rule.CrossSlopeComputed = true;
                    }
                }
            }
        }

        public void EndCompute()
        {
            m_bComputing--;

            // Extra EndCompute calls clamp the depth at zero instead of letting it go negative.
            if (m_bComputing < 0)
            {
                m_bComputing = 0;
            }

            // Flags on all transition rules are reset when the outermost pass ends, and again on
            // any extra call made at depth zero.
            if (m_bComputing == 0)
            {
                ResetTransitionComputeFlags();
            }
        }

        /// <summary>
        /// True while at least one BeginCompute has not been matched by EndCompute.
        /// </summary>
        public Boolean IsComputing
        {
            get { return m_bComputing > 0; }
        }

        /// <summary>
        /// Resets the compute flag on the rule of every transition of every superelevation in the
        /// set.
        /// </summary>
        private void ResetTransitionComputeFlags()
        {
            foreach (SuperElevationNamedEntity se in this.SuperElevationNameSet)
            {
                foreach (SuperElevationTransitionEntity seTrans in se.SuperTransitions)
                {
                    seTrans.Rule.ResetComputeFlag();
                }
            }
        }

        #region Helper Functions
        /// <summary>
        /// Raw access to the counter that Touch increments; setting it replaces the count.
        /// </summary>
        internal int TouchCount
        {
            set
            {
                this.m_touchCount = value;
            }

            get
            {
                return this.m_touchCount;
            }
        }

        internal void Touch()
        {
            this.m_touchCount++;
        }

        /// <summary>
        /// Replacing the holder changes what Rule returns, and so what every forwarding member
        /// does.
        /// </summary>
        internal IObjectHolder SuperElevationSectionNamedEntityRuleHolder
        {
            set
            {
                this.m_superElevationSectionNamedEntityRuleHolder = value;
            }

            get
            {
                return this.m_superElevationSectionNamedEntityRuleHolder;
            }
        }
        #endregion

        /// <summary>
        /// Gets the ApplicationFeatureDefinition type
        /// </summary>
        public override Type ApplicationFeatureDefinitionType
        {
            // Settings type this entity uses for its application feature definition.
            get { return typeof(SuperElevationObjectSettings); }
        }

        /// <summary>
        /// Gets all items to delete for the SuperElevationSectionNamedEntity.
        /// </summary>
        public override IEnumerable<Entity> GetAllItemsForDeletion()
        {
            // Lazy iterator: nothing is checked until the result is enumerated, and it yields
            // either the base horizontal or nothing.
            LinearEntity horz = this.BaseHorizontal;
            bool del = false;
            // Only a base horizontal of the Construction class can be deleted with this section;
            // with no start/end distance rules on it, it is always yielded.
            if (horz != null && horz.GeometryClass == GeometryClass.Construction)
            {
                del = true;
                foreach (var linearRule in horz.GetRuleReferences<LinElemToLinElemStartEndDistanceRule>())
                {
                    LinearEntity linElem = linearRule.TargetLinearEntity;
                    // Only internal construction targets are checked for other users.
                    if ((linElem != null) &&
                        (linElem.GeometryClass == GeometryClass.InternalConstruction))
                    {
                        foreach (var ssne in linElem.GetRuleReferences<SuperElevationSectionNamedEntityRule>())
                        {
                            // Any section rule on the target other than this one keeps the
                            // horizontal alive, because another section still relies on that
                            // geometry.
                            if (ssne != this.Rule)
                            {
                                del = false;
                                break;
                            }
                        }

                        if (!del)
                        {
                            break;
                        }
                    }
                }
            }

            // Reached with del still true only when no other section rule was found on any checked
            // target.
            if(del)
            {
                yield return horz;
            }
        }
    }
}
