/*
 * Abstract base for a rule that builds a corridor along a base horizontal (a plan 2d entity or a
 * 3d linear entity), an optional vertical profile and an ordered list of corridor drops (template
 * drops and transitions), plus point controls, parametric constraints and target aliases. Editing
 * methods keep the drop list sorted by start station, trim or split drops they overlap, then call
 * UpdateReference3dLimits to create or resize the range rule that cuts the base line to the drops'
 * extent. On change events, HasImpact filters what matters and Evaluate serializes the rule with
 * GetXml, hands the XML to RDManager's active corridor, and evaluates it interval by interval.
 * Results come back through SendFeature and SendSurfaceFeature, which write into the target
 * corridor. m_isEvaluating is true only inside Evaluate and changes what BaseHorizontal returns
 * for construction-class references.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.Civil.RoadwayDesigner;
using Bentley.EC.Persistence;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;
using System.Xml;
using Bentley.RalmeNo.Objects.Data;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
	//--------------------------------------------------------------------------
	public abstract class BaseCorridorRule : EnhancedRule, ILinearEntity3dFactory
	{
        #region REFERENCES_TAGS
        /// <summary>
        /// Each value is cast to uint and used as the key of a reference group in the base rule's
        /// storage, so GetReferenceEntity, AddMandatoryOwnedReferenceEntity,
        /// AddNotMandatoryReferenceEntity and RemoveReferenceEntity keep the generated base line
        /// and the external references apart.
        /// </summary>
        private enum ReferenceTag : int
        {
            ReferenceLinearEntity3d = 1,
            ExternalReferences = 2,
            InternalReferences = 3,
        }
        #endregion REFERENCES_TAGS

        /// <summary>
        /// Leaves every holder as a new, empty ObjectHolder, so TargetCorridor, BaseHorizontal,
        /// Vertical and TargetAliases all read as null until the holders are filled through their
        /// internal accessors.
        /// </summary>
        internal BaseCorridorRule() : base() { }

        /// <summary>
        /// Records the base horizontal and the corridor and starts with an empty alias set; no
        /// drops exist yet, so no generated base line is created here.
        /// </summary>
        internal BaseCorridorRule(CivilModel civilModel, Corridor corridor, LinearEntity baseReference)
            : base(civilModel)
        {
            // Goes through the private setter, which stores the underlying 3d entity when the
            // given 3d entity is a representation of another one.
            this.BaseHorizontal = baseReference;
            this.m_targetCorridorHolder.ObjectReference = corridor;

            // A fresh alias set here means TargetAliases is not null for GetTargetAliasesXML and
            // SetTargetAliasesXML on a newly built rule.
            this.m_targetAliasNameSetHolder.ObjectReference = TargetAliasNameSet.Create();
        }

        //--------------------------------------------------------------------------
        public abstract string GetXml(IObjectTracker objectSpace);

        //--------------------------------------------------------------------------
        public LinearEntity3d ReferenceLinearEntity3d
        {
            // The generated base line stored under reference tag 1 by UpdateReference3dLimits; it
            // stays null until the rule has at least one corridor drop and is removed again when
            // the last drop goes.
            get { return this.GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferenceLinearEntity3d); }
        }

        //--------------------------------------------------------------------------
        public Corridor TargetCorridor { get { return this.m_targetCorridorHolder.ObjectReference as Corridor; } }

        //--------------------------------------------------------------------------
        public LinearEntity TrueBaseHorizontal
        {
            // When the stored reference is a 2d entity produced by a range rule, it only stands in
            // for another element, so the element that rule was built from is returned instead;
            // otherwise the 2d entity itself comes back, and null when the reference is not 2d.
            get
            {
                if (this.BaseHorizontal2d == null)
                    return null;

                // The rule that generated the 2d reference decides which element lies behind it.
                var baseGeometricRule = this.BaseHorizontal2d.GeometricRule;
                if (baseGeometricRule is LinElemToLinElemStartEndDistanceRule)
                {
                    var castedBaseGeometricRule = (LinElemToLinElemStartEndDistanceRule)baseGeometricRule;
                    // A start/end distance rule with no linear element falls through to the 2d
                    // entity itself; Evaluate detects this by comparing the result with
                    // BaseHorizontal2d.
                    if (castedBaseGeometricRule.LinearElementReference != null)
                        return castedBaseGeometricRule.LinearElementReference;
                }
                else if (baseGeometricRule is LinEnt3dByLinEnt3dRangeRule)
                {
                    var castedBaseGeometricRule = (LinEnt3dByLinEnt3dRangeRule)baseGeometricRule;
                    // Same idea for a 3d range rule: its source 3d entity is the real base, unless
                    // that reference is missing.
                    if (castedBaseGeometricRule.ReferenceLinearEntity3d != null)
                        return castedBaseGeometricRule.ReferenceLinearEntity3d;
                }

                // Case (LinEnt3dByPlanProfileRangeRule)
                return this.BaseHorizontal2d;
            }
        }

        //--------------------------------------------------------------------------
        private bool IsHorizontalAccessedByProxy
        {
            // True when the 2d reference was generated by one of the two range rules that
            // TrueBaseHorizontal looks through, meaning the stored horizontal is a proxy. Evaluate
            // uses this to delete the proxy together with the rule and to report a missing
            // controlling element.
            get
            {
                if (this.BaseHorizontal2d == null)
                    return false;

                var baseGeometricRule = this.BaseHorizontal2d.GeometricRule;
                if (baseGeometricRule is LinElemToLinElemStartEndDistanceRule)
                    return true;
                
                if (baseGeometricRule is LinEnt3dByLinEnt3dRangeRule)
                    return true;

                return false;
            }
        }

        //--------------------------------------------------------------------------
        public LinearEntity BaseHorizontal
        {
            // Returns the stored reference, except while the rule is evaluating and that reference
            // has Construction geometry class: then the element behind it (TrueBaseHorizontal) is
            // used when one exists. TrueBaseHorizontal reads BaseHorizontal2d, not this property,
            // so there is no recursion.
            get
            {
                if (this.m_referenceLinearEntityHolder.ObjectReference != null)
                {
                    // The direct cast expects the holder to contain a LinearEntity whenever it is
                    // non-null.
                    if (((LinearEntity) this.m_referenceLinearEntityHolder.ObjectReference).GeometryClass == GeometryClass.Construction)
                    {
                        if (this.m_isEvaluating && this.TrueBaseHorizontal != null)
                            return this.TrueBaseHorizontal;
                    }

                    return this.m_referenceLinearEntityHolder.ObjectReference as LinearEntity;
                }

                return null;
            }
            // A 3d entity that is the representation of another 3d entity is replaced by that
            // other entity before storing, so the rule refers to the underlying element; any other
            // value, including null or a 2d entity, is stored as given.
            private set
            {
                if (value is LinearEntity3d)
                {
                    var baseHorizontal = (LinearEntity3d)value;
                    if (baseHorizontal.RepresentationOf is LinearEntity3d)
                        this.m_referenceLinearEntityHolder.ObjectReference = baseHorizontal.RepresentationOf;
                    else
                        this.m_referenceLinearEntityHolder.ObjectReference = value;
                }
                else
                {
                    this.m_referenceLinearEntityHolder.ObjectReference = value;
                }
            }
        }

        //--------------------------------------------------------------------------
        internal bool Has2dHorizontal { get { return this.BaseHorizontal2d != null; } }

        //--------------------------------------------------------------------------
        public LinearEntity2d BaseHorizontal2d
        {
            // Null when the stored reference is missing or is not 2d; the holder itself is checked
            // because its internal setter can assign null.
            get
            {
                return m_referenceLinearEntityHolder == null ? null : m_referenceLinearEntityHolder.ObjectReference as LinearEntity2d;
            }
        }

        /// <summary>
        /// Picks the geometry the corridor runs over: the 3d range rule's range when that rule
        /// exists (even if its range is null), else the 2d range rule's range when it is set, else
        /// the whole plan geometry of BaseHorizontal, which must then be non-null.
        /// </summary>
        public LinearElement RangeGeometry
        {
            get
            {
                if (BaseRuleAsPartialLinEnt3dRule != null)
                    return BaseRuleAsPartialLinEnt3dRule.RangeGeometry;
                else if (BaseRuleAsPartialLinEnt2dRule?.RangeGeometry != null)
                    return BaseRuleAsPartialLinEnt2dRule.RangeGeometry;
                else
                    // return the entire element
                    return BaseHorizontal.PlanGeometry;
            }
        }

        #region TEMPORARY CODE

        /// <summary>
        /// Keeps the 2d range rule's reference profile in step with UseActiveDesignProfile: a null
        /// profile makes that rule follow the active design profile, otherwise it gets the resolved
        /// Vertical. Does nothing when the base line comes from a 3d range rule or does not exist.
        /// </summary>
        private void UpdateLinEnt3dByPlanProfileRangeRule()
        {
            LinEnt3dByPlanProfileRangeRule rule2d = BaseRuleAsPartialLinEnt2dRule;

            if (rule2d != null)
            {
                if (UseActiveDesignProfile)
                    rule2d.SetReferenceProfile(null);
                else
                    rule2d.SetReferenceProfile(Vertical);
            }
        }
        #endregion TEMPORARY CODE

        //--------------------------------------------------------------------------
        public bool Perpendicular
        {
            // Written to the corridor XML as the perpendicular attribute by GetXml.
            get { return m_isPerpendicular; }
            set { m_isPerpendicular = value; }
        }

        //--------------------------------------------------------------------------
        public bool UseActiveDesignProfile
        {
            // The internal setter only changes the flag; SetUseActiveDesignProfile also updates
            // the 2d range rule.
            get { return m_useActiveDesignProfile; }
            internal set { m_useActiveDesignProfile = value; }
        }

        //--------------------------------------------------------------------------
        public void SetUseActiveDesignProfile(bool val)
        {
            // The flag must change first, because UpdateLinEnt3dByPlanProfileRangeRule reads it to
            // choose between a null profile and Vertical.
            UseActiveDesignProfile = val;

            UpdateLinEnt3dByPlanProfileRangeRule();
        }

        //--------------------------------------------------------------------------
        public ProfileByProjectingLinEnt3dRule TrueVerticalRule
        {
            // With an explicit vertical in use, returns that vertical's projection rule when it
            // has one; in every other case scans the base horizontal's rule references and returns
            // the first projection rule found, or null. The scan requires BaseHorizontal to be
            // non-null.
            get
            {
                //We are using a (possibly proxy) Horizontal/ActiveVertical
                if (!UseActiveDesignProfile && Vertical != null && (Vertical.GeometricRule as ProfileByProjectingLinEnt3dRule) != null)
                    return (ProfileByProjectingLinEnt3dRule)Vertical.GeometricRule;
                //We are using a Horizontal/ActiveVertical combo
                else
                {
                    // The first matching rule in AllRuleReferences order wins; later projection
                    // rules are not considered.
                    foreach (IRule rule in BaseHorizontal.AllRuleReferences)
                    {
                        if (rule is ProfileByProjectingLinEnt3dRule)
                        {
                            return (ProfileByProjectingLinEnt3dRule)rule;
                        }
                    }
                    //There is no Horizontal/ActiveVertical combo
                    return null;
                }
            }
        }

        //--------------------------------------------------------------------------
        public ProfileEntity TrueVertical
        {
            // With an explicit vertical in use, a projected profile is resolved to the profile it
            // was projected from (null if that is missing) and any other profile is returned as
            // is. Otherwise the active profile of the true base horizontal is used when that is a
            // plan 2d entity; anything else gives null.
            get
            {
                //We are using a (possibly proxy) Horizontal/ActiveVertical
                if (!UseActiveDesignProfile && ReferencedProfileEntity != null)
                {
                    // A projected profile without a source profile yields null here, and Vertical
                    // then falls back to the projected profile itself.
                    if (ReferencedProfileEntity.GeometricRule as ProfileByProjectingLinEnt3dRule != null)
                    {
                        ProfileByProjectingLinEnt3dRule rule = (ProfileByProjectingLinEnt3dRule)ReferencedProfileEntity.GeometricRule;
                        if (rule.ToProjectReferenceProfileEntity != null)
                            return rule.ToProjectReferenceProfileEntity;
                        else
                            return null;
                    }
                    else
                        return ReferencedProfileEntity;
                }
                else if (TrueBaseHorizontal != null && TrueBaseHorizontal is LinearEntity2dInPlan)
                    return ((LinearEntity2dInPlan)TrueBaseHorizontal).ActiveProfileEntity;
                return null;
            }
            // Only acts when an explicit vertical is in use and is a projected profile: the
            // projection source is switched to the given profile. In every other case the value is
            // dropped without effect.
            set
            {
                //We are using a (possibly proxy) Horizontal/ActiveVertical
                if (!UseActiveDesignProfile && ReferencedProfileEntity != null)
                {
                    if (ReferencedProfileEntity.GeometricRule as ProfileByProjectingLinEnt3dRule != null)
                    {
                        ProfileByProjectingLinEnt3dRule rule = (ProfileByProjectingLinEnt3dRule)ReferencedProfileEntity.GeometricRule;
                        // The projection rule's 2d reference is removed before the new source
                        // profile is set, so the rule ends up projecting from the profile only.
                        if (rule.ToProjectReferenceLinearEntity2d != null)
                            rule.RemoveReferenceEntity(rule.ToProjectReferenceLinearEntity2d);
                        
                        rule.SetToProjectReferenceProfileEntity(value);
                    }
                }
            }
        }

        //--------------------------------------------------------------------------
        public ProfileEntity Vertical
        {
            // Resolution order: TrueVertical, then the explicitly assigned profile when not
            // following the active profile, then the active profile of BaseHorizontal when it is a
            // plan entity. Example: an explicit projected profile whose rule has no source gives
            // null from TrueVertical, so the projected profile itself is returned.
            get 
            {
                if (TrueVertical != null)
                    return TrueVertical;
                else if(!UseActiveDesignProfile && ReferencedProfileEntity != null)
                    return ReferencedProfileEntity;
                else if(BaseHorizontal != null && BaseHorizontal is LinearEntity2dInPlan)
                    return ((LinearEntity2dInPlan)BaseHorizontal).ActiveProfileEntity;
                return null;
            }
            set
            {
                // While UseActiveDesignProfile is true any assigned value is discarded, so callers
                // must switch the flag off with SetUseActiveDesignProfile(false) before assigning
                // a vertical.
                if (UseActiveDesignProfile)
                    m_verticalHolder.ObjectReference = null;
                else
                    m_verticalHolder.ObjectReference = value;
                // The 2d range rule must see the new vertical, or the base line would keep using
                // the old profile.
                UpdateLinEnt3dByPlanProfileRangeRule();
            }
        }

        //--------------------------------------------------------------------------
        private ProfileEntity ReferencedProfileEntity { get { return m_verticalHolder.ObjectReference as ProfileEntity; } }

        //--------------------------------------------------------------------------
        public double StartStation
        {
            // Start of the corridor in base-horizontal distance: a range rule's start distance
            // when its method is not EntireElement (3d range rule checked before 2d), otherwise
            // distance 0 of a 2d horizontal mapped onto its base, otherwise 0.
            get
            {
                if (BaseRuleAsPartialLinEnt3dRule != null && BaseRuleAsPartialLinEnt3dRule.StartDistanceMethod.Value != DistanceDefinitionMethod.EntireElement)
                    return BaseRuleAsPartialLinEnt3dRule.StartDistance.Value;
                if (BaseRuleAsPartialLinEnt2dRule != null && BaseRuleAsPartialLinEnt2dRule.StartDistanceMethod.Value != DistanceDefinitionMethod.EntireElement)
                    return BaseRuleAsPartialLinEnt2dRule.StartDistance.Value;

                // Distance 0 along the 2d entity is converted to the matching distance along its
                // base, so the result uses the same stationing as the range-rule branches.
                if (Has2dHorizontal)
                    return BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(0.0);
                return 0.0;
           }
        }

        //--------------------------------------------------------------------------
        // Start distance adjusted to the extended horizontal, so that corridors begin where they are asked to begin.
        public double AdjustedStartStation
        {
            get
            {
                if (Has2dHorizontal)
                {
                    // Converts from base stationing to stationing along the extended geometry;
                    // Evaluate compares element stations in this extended form, and SetStationEle
                    // applies the same conversion when writing XML.
                    double result = BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(this.StartStation);
                    return result;
                }
                else
                    return this.StartStation;
            }
        }

        //--------------------------------------------------------------------------
        public DistanceDefinitionMethod StartDistanceDefinition
        {
            // The start method of whichever range rule exists, 3d first; with no generated base
            // line the corridor covers the entire element.
            get
            {
                if (BaseRuleAsPartialLinEnt3dRule != null)
                    return BaseRuleAsPartialLinEnt3dRule.StartDistanceMethod.Value;
                
                if (BaseRuleAsPartialLinEnt2dRule != null)
                    return BaseRuleAsPartialLinEnt2dRule.StartDistanceMethod.Value;

                return DistanceDefinitionMethod.EntireElement;
            }
        }
        
        //--------------------------------------------------------------------------
        public double StopStation
        {
            // Mirrors StartStation: a range rule's end distance when its method is not
            // EntireElement, otherwise the full plan length of the horizontal, mapped to base
            // stationing for a 2d horizontal. The last two branches require BaseHorizontal to be
            // non-null.
            get
            {
                if (BaseRuleAsPartialLinEnt3dRule != null && BaseRuleAsPartialLinEnt3dRule.EndDistanceMethod.Value != DistanceDefinitionMethod.EntireElement)
                    return BaseRuleAsPartialLinEnt3dRule.EndDistance.Value;
                if (BaseRuleAsPartialLinEnt2dRule != null && BaseRuleAsPartialLinEnt2dRule.EndDistanceMethod.Value != DistanceDefinitionMethod.EntireElement)
                    return BaseRuleAsPartialLinEnt2dRule.EndDistance.Value;
                    
				//If the horizontal is a 2dInPlan and the 3d rule defining the 2dInPlan is not a startendrule
                if (Has2dHorizontal)
                    return BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(BaseHorizontal.PlanGeometry.Length);
				
				//If the horizontal is a normal element
                return BaseHorizontal.PlanGeometry.Length;
            }
        }

        //--------------------------------------------------------------------------
        // Stop distance adjusted to the extended horizontal, so that corridors end where they are asked to end.
        public double AdjustedStopStation
        {
            get
            {
                if (Has2dHorizontal)
                {
                    // Same conversion as AdjustedStartStation, applied to StopStation.
                    double result = BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(this.StopStation);
                    return result;
                }
                else
                    return this.StopStation;
            }
        }
        
        //--------------------------------------------------------------------------
        public DistanceDefinitionMethod EndDistanceDefinition
        {
            get
            {
                // Same precedence as StartDistanceDefinition, for the end method.
                if (BaseRuleAsPartialLinEnt3dRule != null)
                    return BaseRuleAsPartialLinEnt3dRule.EndDistanceMethod.Value;

                if (BaseRuleAsPartialLinEnt2dRule != null)
                    return BaseRuleAsPartialLinEnt2dRule.EndDistanceMethod.Value;

                return DistanceDefinitionMethod.EntireElement;
            }
        }

        //--------------------------------------------------------------------------
        public ICollection TemplateDrops { get { return this.TemplateDropList; } }

        //--------------------------------------------------------------------------
        public TargetAliasNameSet TargetAliases 
        { 
            get 
            {
                // Null when the holder is empty, for example on a rule made with the parameterless
                // constructor before SetTargetAliasesXML runs.
                return m_targetAliasNameSetHolder.ObjectReference as TargetAliasNameSet;
            }
            private set
            {
                m_targetAliasNameSetHolder.ObjectReference = value;
            }
        }

        //--------------------------------------------------------------------------
        public ICollection PointControls { get { return this.PointControlList; } }

        //--------------------------------------------------------------------------
        public ICollection ParametricConstraints {get { return this.ParametricConstraintList; } }

        //--------------------------------------------------------------------------
        public static uint ExternalReferencesTag { get { return (uint)ReferenceTag.ExternalReferences; } }

        //--------------------------------------------------------------------------
        public string GetTargetAliasesXML(IObjectTracker objectTracker)
        {
            // Builds a TargetAliases element with one TargetAlias child per alias that has at
            // least one non-null entity; each Alias child carries the entity name and its tracker
            // key. When the alias set is null or empty but the older holder has a fragment, that
            // fragment fills the element instead. The result is never an empty string: at least
            // the empty root element is returned.
            XmlDocument doc = new XmlDocument();
            XmlElement eleList = doc.CreateElement("TargetAliases");

            if (this.TargetAliases != null && this.TargetAliases.Count > 0)
            {
                foreach (TargetAlias as1 in this.TargetAliases)
                {
                    XmlElement outerNode = doc.CreateElement("TargetAlias");
                    outerNode.SetAttribute("name", as1.Name);
                    // Underscores in the enum name become spaces, and SetTargetAliasesXML converts
                    // them back before Enum.Parse; a value named Two_Words would be written as Two
                    // Words.
                    outerNode.SetAttribute("type", as1.TargetAliasType.ToString().Replace('_', ' '));
                    // Written as True or False, which bool.TryParse accepts on the way back in.
                    outerNode.SetAttribute("useClosest", as1.UseClosest.ToString(CultureInfo.InvariantCulture));

                    bool aliasAdded = false;
                    foreach (Entity entity in as1.Aliases)
                    {
                        if (entity != null)
                        {
                            XmlElement aliasEle = doc.CreateElement("Alias");
                            // Every alias entity is expected to implement INamedEntity.
                            aliasEle.SetAttribute("aliasName", ((INamedEntity)entity).Name);
                            // The key is the tracker's dynamic instance id of the entity;
                            // SetTargetAliasesXML resolves it back through
                            // InstanceIdHelper.GetObjectKey.
                            aliasEle.SetAttribute("key", objectTracker.GetDynamicInstanceId(objectTracker.GetObjectKey(entity)));

                            ProfileEntity asVert = entity as ProfileEntity;
                            if (asVert != null)
                            {
                                // A profile also records the horizontal it hangs from as
                                // parentKey, when it has one.
                                Entity parent = asVert.HorizontalReference;
                                if (parent != null)
                                {
                                    aliasEle.SetAttribute("parentKey", objectTracker.GetDynamicInstanceId(objectTracker.GetObjectKey(parent)));
                                }
                            }

                            outerNode.AppendChild(aliasEle);
                            aliasAdded = true;
                        }
                    }

                    // An alias whose entities are all null produces no element at all.
                    if (aliasAdded)
                    {
                        eleList.AppendChild(outerNode);
                    }
                }
            }
            else if (m_targetAliasesHolder.ObjectReference != null)
            {
                ((XMLFragment)m_targetAliasesHolder.ObjectReference).SetXmlElement(eleList);
            }

            return eleList.OuterXml;
        }

        //--------------------------------------------------------------------------
        public void SetTargetAliasesXML(IObjectTracker objectTracker, string xml)
        {
            // The alias set is replaced by a new, persisted, empty set before parsing, so a null
            // or empty xml clears all aliases, and any element in the xml starts from nothing.
            TargetAliasNameSet targetAliasSet = TargetAliasNameSet.Create();
            objectTracker.PersistChanges(targetAliasSet);
            this.m_targetAliasNameSetHolder.ObjectReference = targetAliasSet;

            if (!string.IsNullOrEmpty(xml))
            {

                XmlDocument doc = new XmlDocument();
                doc.LoadXml(xml);

                XmlNodeList targetAliasItemList = doc.GetElementsByTagName("TargetAlias");
                List<string> aliasesFound = new List<string>();
                // One pass per TargetAlias element; name, type and useClosest are read from its
                // attributes and its Alias children supply the entities.
                foreach (XmlElement targetAliasItem in targetAliasItemList)
                {
                    TargetAlias targetAlias;

                    string name = targetAliasItem.GetAttribute("name");
                    aliasesFound.Add(name);

                    // Because the set was just emptied, the lookup only finds an alias when the
                    // same name occurs earlier in this xml; the later element then merges into
                    // that alias.
                    if (!this.TargetAliases.TryGetTargetAlias(name, out targetAlias))
                    {

                        targetAlias = this.TargetAliases.Add(name);
                    }
                    // Spaces are turned back into underscores before parsing. A missing or unknown
                    // type makes Enum.Parse throw, which ends the load after the alias set has
                    // already been replaced.
                    targetAlias.TargetAliasType = (TargetAliasType)Enum.Parse(typeof(TargetAliasType), targetAliasItem.GetAttribute("type").Replace(' ', '_'));
                    bool useClosest;
                    // An absent or unreadable useClosest leaves the alias's existing value.
                    if (bool.TryParse(targetAliasItem.GetAttribute("useClosest"), out useClosest))
                    {
                        targetAlias.UseClosest = useClosest;
                    }
                    // Every key is recorded, including empty ones, so the removal pass below
                    // compares against exactly what the xml listed.
                    List<string> foundKeys = new List<string>();
                    XmlNodeList aliasItemList = targetAliasItem.GetElementsByTagName("Alias");
                    foreach (Object aliasItem in aliasItemList)
                    {
                        string key = ((XmlElement)aliasItem).GetAttribute("key");
                        foundKeys.Add(key);
                        if (!string.IsNullOrEmpty(key))
                        {
                            // Keys that do not resolve to an Entity in the tracker are skipped, so
                            // the alias silently lacks that member.
                            Entity entity = objectTracker.GetObject(InstanceIdHelper.GetObjectKey(key)) as Entity;
                            if (entity != null)
                            {
                                targetAlias.Add(entity);
                            }
                        }
                    }

                    // Remove anything that has been removed from xml
                    if (foundKeys.Count < targetAlias.Count)
                    {
                        // Runs only when the alias holds more entries than the xml listed keys.
                        // Walking from the end lets RemoveAt delete entries without shifting the
                        // ones still to be visited.
                        for (int index = targetAlias.Count - 1; index >= 0; index--)
                        {
                            Object aliasTarget = targetAlias[index];

                            // Each entry's object key is turned into an instance id string so it
                            // can be compared with the key strings read from the xml.
                            string key = InstanceIdHelper.GetInstanceId(objectTracker.GetObjectKey(aliasTarget));
                            if (!foundKeys.Contains(key))
                            {
                                targetAlias.RemoveAt(index);
                            }
                        }
                    }
                    // Each alias is persisted as soon as it is complete.
                    objectTracker.PersistChanges(targetAlias);
                }
            }

            // Once aliases live in the alias set, the older fragment is cleared, and the rule
            // itself is persisted because one of its holders changed.
            if (m_targetAliasesHolder.ObjectReference != null)
            {
                this.m_targetAliasesHolder.ObjectReference = null;
                objectTracker.PersistChanges(this);
            }
        }

        //--------------------------------------------------------------------------
        public bool TopMeshDisplayed
        {
            // Copied from the object settings at the start of each evaluation; when false,
            // SendSurfaceFeature changes top meshes (type 4) to type 6 instead of dropping them.
            get { return m_topMeshDisplayed; }
            set { m_topMeshDisplayed = value; }
        }

        //--------------------------------------------------------------------------
        public string TopMeshStyle
        {
            // An empty string means no override; otherwise SendSurfaceFeature applies this style
            // to top meshes.
            get { return m_topMeshStyle; }
            set { m_topMeshStyle = value; }
        }

        //--------------------------------------------------------------------------
        public bool BottomMeshDisplayed
        {
            // When false, SendSurfaceFeature drops bottom meshes (type 5) entirely.
            get { return m_bottomMeshDisplayed; }
            set { m_bottomMeshDisplayed = value; }
        }

        //--------------------------------------------------------------------------
        public string BottomMeshStyle
        {
            // An empty string means no override; otherwise SendSurfaceFeature applies this style
            // to bottom meshes.
            get { return m_bottomMeshStyle; }
            set { m_bottomMeshStyle = value; }
        }

        //--------------------------------------------------------------------------
        public bool ComponentsDisplayed
        {
            // When false, SendSurfaceFeature drops component meshes; a corridor rule still passes
            // types 7 and 8.
            get { return m_componentsDisplayed; }
            set { m_componentsDisplayed = value; }
        }

        //--------------------------------------------------------------------------
        public bool LinearFeaturesDisplayed
        {
            // When false, SendFeature gives non-null linear features the Construction geometry
            // class instead of Normal.
            get { return m_linearFeaturesDisplayed; }
            set { m_linearFeaturesDisplayed = value; }
        }

        //--------------------------------------------------------------------------
        public bool NullFeaturesDisplayed
        {
            // When false, SendFeature gives null-type features the Construction geometry class.
            get { return m_nullFeaturesDisplayed; }
            set { m_nullFeaturesDisplayed = value; }
        }

        //--------------------------------------------------------------------------
        public bool HasUnresolvedReference
        {
            get
            {
                // The base horizontal reference is checked first; only when it resolves are the
                // base rule's mandatory references consulted.
                bool isReferenceUnresolved = m_referenceLinearEntityHolder.IsReferenceUnresolved;

                if (!isReferenceUnresolved)
                    isReferenceUnresolved = HasMandatoryReferenceUnresolved;

                return isReferenceUnresolved;
            }
        }

        //--------------------------------------------------------------------------
        public Transition AddTransition(DistanceDefinition distanceDefinition, DistanceEntry interval,
                                        Template startTemplate, Template stopTemplate, string description)
        {
            // Appends the transition at the end of the list with no ordering or overlap handling,
            // unlike the overload that takes two drops.
            Transition transition = new Transition(CivilModel, TargetCorridor, BaseHorizontal, distanceDefinition,
                                                        interval, startTemplate, stopTemplate, description);

            TemplateDropList.Add(transition);

            return transition;
        }

        //--------------------------------------------------------------------------
        public Transition AddTransition(CorridorDrop startTD, CorridorDrop endTD, string description)
        {
            // The transition spans from where startTD ends to where endTD starts, keeping each
            // side's definition method. Example: drops at 0 to 100 and 150 to 300 give a
            // transition from 100 to 150.
            DistanceDefinition distanceDefinition = new DistanceDefinition(
                startTD.EndDistanceDefinitionMethod, startTD.EndDistanceEntry,
                endTD.StartDistanceDefinitionMethod, endTD.StartDistanceEntry);

            // The interval is taken from the drop before the gap.
            DistanceEntry interval = new DistanceEntry(startTD.Interval);

            double transitionStart = distanceDefinition.StartDistance.Value;
            double transitionEnd = distanceDefinition.EndDistance.Value;

            // The start template comes from what is in force at the end of startTD: a transition's
            // stop template or a drop's own template. Any drop that is not a Transition is cast to
            // TemplateDrop.
            Template startTemplate = startTD is Transition ? 
                new Template(((Transition)startTD).StopTemplate, true) :
                new Template(((TemplateDrop)startTD).Template, true);

            // Likewise the stop template is what is in force at the start of endTD.
            Template stopTemplate = endTD is Transition ?
                new Template(((Transition)endTD).StartTemplate, true) :
                new Template(((TemplateDrop)endTD).Template, true);

            // Drops lying wholly inside the transition's range, ends included, are removed;
            // inserting each index at the front puts the list in descending order so RemoveAt does
            // not shift indices still to be removed.
            List<int> removeIndices = new List<int>();
            foreach (CorridorDrop corridorDrop in TemplateDropList)
            {
                if ((transitionStart <= corridorDrop.StartStation) && (transitionEnd >= corridorDrop.StopStation))
                {
                    removeIndices.Insert(0, TemplateDropList.IndexOf(corridorDrop));
                }
            }

            foreach (int i in removeIndices)
                TemplateDropList.RemoveAt(i);

            // The transition is built on startTD's base horizontal, not on this rule's current
            // BaseHorizontal.
            Transition transition = new Transition(CivilModel, TargetCorridor, startTD.BaseHorizontal, distanceDefinition,
                                                        interval, startTemplate, stopTemplate, description);

            // Placed directly before endTD, so list order still follows station order.
            TemplateDropList.Insert(TemplateDropList.IndexOf(endTD), transition);

            return transition;
        }

        // Only called from ImportFromIRD
        //--------------------------------------------------------------------------
        public Transition AddTransitionForImportIRD(DistanceDefinition distanceDefinition, DistanceEntry interval,
                                        Template startTemplate, CorridorDrop endTD, IObjectTracker objectSpace, string description)
        {
            // Places the transition after the last drop whose start lies before the transition
            // start, which assumes the list is sorted. Example: drops starting at 0, 100 and 200
            // with a transition starting at 150 give position 2. No overlapping drops are removed
            // here.
            double transitionStart = distanceDefinition.StartDistance.Value;

            Template stopTemplate = endTD is Transition ?
                new Template(((Transition)endTD).StartTemplate, true) :
                new Template(((TemplateDrop)endTD).Template, true);

            int position = -1;
            foreach (CorridorDrop corridorDrop in TemplateDropList)
            {
                if (transitionStart > corridorDrop.StartStation)
                {
                    position = TemplateDropList.IndexOf(corridorDrop) + 1;
                }
            }

            Transition transition = new Transition(CivilModel, TargetCorridor, BaseHorizontal, distanceDefinition,
                                                        interval, startTemplate, stopTemplate, description);

            // Position stays -1 only when no drop starts before the transition, which puts it
            // first.
            if (position > -1)
                TemplateDropList.Insert(position, transition);
            else
                TemplateDropList.Insert(0, transition);

            // The list changed, so the generated base line's range is recomputed.
            UpdateReference3dLimits(objectSpace);

            return transition;
        }

        // Only called from ImportFromIRD
        //--------------------------------------------------------------------------
        public Transition AddTransitionForImportIRD(CorridorDrop startTD, CorridorDrop endTD, IObjectTracker objectSpace, string description)
        {
            // Combines the drop-pair overload's distances, interval and templates with the
            // station-based placement of the other import overload; drops covered by the
            // transition are kept.
            DistanceDefinition distanceDefinition = new DistanceDefinition(
                startTD.EndDistanceDefinitionMethod, startTD.EndDistanceEntry,
                endTD.StartDistanceDefinitionMethod, endTD.StartDistanceEntry);

            DistanceEntry interval = new DistanceEntry(startTD.Interval);

            double transitionStart = distanceDefinition.StartDistance.Value;

            Template startTemplate = startTD is Transition ?
                new Template(((Transition)startTD).StopTemplate, true) :
                new Template(((TemplateDrop)startTD).Template, true);

            Template stopTemplate = endTD is Transition ?
                new Template(((Transition)endTD).StartTemplate, true) :
                new Template(((TemplateDrop)endTD).Template, true);
            
            int position = -1;
            foreach (CorridorDrop corridorDrop in TemplateDropList)
            {
                if (transitionStart > corridorDrop.StartStation)
                {
                    position = TemplateDropList.IndexOf(corridorDrop) + 1;
                }
            }

            Transition transition = new Transition(CivilModel, TargetCorridor, startTD.BaseHorizontal, distanceDefinition,
                                                        interval, startTemplate, stopTemplate, description);

            if (position > -1)
                TemplateDropList.Insert(position, transition);
            else
                TemplateDropList.Insert(0, transition);
            UpdateReference3dLimits(objectSpace);

            return transition;
        }

        //--------------------------------------------------------------------------
        public TemplateDrop AddTemplateDropAtCrossSectionStation(double activeStation, double activeInterval, Template template, 
            double activeMinStartTransition, double activeMinStopTransition, IObjectTracker objectSpace, string description)
        {
            // A single-station drop: start and end are both the given station.
            DistanceDefinition definition = new DistanceDefinition(DistanceDefinitionMethod.GivenDistance,
                new DistanceAlongEntry(activeStation), DistanceDefinitionMethod.GivenDistance,
                new DistanceAlongEntry(activeStation));

            definition.StartDistance.Format = 4; // Station
            definition.EndDistance.Format = 4; // Station

            // A zero activeInterval makes AddTemplateDrop replace an existing zero-interval drop
            // at the same station instead of adding a second one.
            return AddTemplateDrop(definition, new DistanceEntry(activeInterval),
                template, new DistanceEntry(activeMinStartTransition), new DistanceEntry(activeMinStopTransition),
                objectSpace, description);
        }

        //--------------------------------------------------------------------------
        public void RemoveTemplateDrop(TemplateDrop templateDrop)
        {
            // Only removes from the list; the generated base line keeps its range until
            // UpdateReference3dLimits runs again.
            TemplateDropList.Remove(templateDrop);
        }

        //--------------------------------------------------------------------------
        public void RemoveTransition(Transition transition)
        {
            TemplateDropList.Remove(transition);
        }

        //--------------------------------------------------------------------------
        public PointControl AddPointControl(DistanceDefinition distanceDefinition)
        {
			// Requires a target corridor with a geometric model; the control is built on the
			// current BaseHorizontal and appended without any ordering.
			PointControl newPointControl = new PointControl(this.CivilModel, this.TargetCorridor.GeometricSpace.GeometricModel.PlanSpace, this.BaseHorizontal, distanceDefinition);
            this.m_pointControlList.Add(newPointControl);
            return newPointControl;
        }

        //--------------------------------------------------------------------------
        public void RemovePointControl(PointControl pointControl)
        {
            this.m_pointControlList.Remove(pointControl);
        }

        //--------------------------------------------------------------------------
        public ParametricConstraint AddParametricConstraint(DistanceDefinition distanceDefinition, string label, ParametricConstraint.ParametricConstraintType type, double startValue, double stopValue)
        {
            // Same requirements as AddPointControl; constraints are appended in call order.
            ParametricConstraint newConstraint = new ParametricConstraint(CivilModel, TargetCorridor.GeometricSpace.GeometricModel.PlanSpace, this.BaseHorizontal, distanceDefinition, label, type, startValue, stopValue);
            this.m_parametricConstraintList.Add(newConstraint);
            return newConstraint;
        }

        //--------------------------------------------------------------------------
        public void RemoveParametricConstraint(ParametricConstraint parametricConstraint)
        {
            this.m_parametricConstraintList.Remove(parametricConstraint);
        }

        /// <summary>
        /// Adds a template drop while keeping the list sorted by start station, and removes,
        /// shortens or splits drops it overlaps. For overlap tests the new drop is widened by its
        /// minimum start and stop transitions. When it has a non-zero interval and minimum
        /// transitions, transitions are then added to its nearest neighbours, and finally the base
        /// line range is refreshed.
        /// </summary>
        protected TemplateDrop AddTemplateDrop(DistanceDefinition distanceDefinition, DistanceEntry interval, Template template, 
            DistanceEntry minStartTransition, DistanceEntry minStopTransition, IObjectTracker objectSpace, string description)
        {
            DistanceDefinition definition;

            // No definition means the whole element, with zero distance entries.
            if (distanceDefinition == null)
            {
                definition = new DistanceDefinition(DistanceDefinitionMethod.EntireElement,
                                                           new DistanceAlongEntry(0.0), DistanceDefinitionMethod.EntireElement,
                                                           new DistanceAlongEntry(0.0));
            }
            else
            {
                definition = distanceDefinition;
            }

            // Start and end are read from the definition before the drop is built and widened
            // below.
            double newTdStart = definition.StartDistance.Value;
            double newTdEnd = definition.EndDistance.Value;

            TemplateDrop newTd = new TemplateDrop(CivilModel, TargetCorridor, this, BaseHorizontal, definition, interval,
                                                  template, objectSpace, description);

            // Both minimum transition entries must be non-null.
            newTd.MinimumStartTransition = minStartTransition.Value;
            newTd.MinimumStopTransition = minStopTransition.Value;

            // Example: a drop from 100 to 200 with minimum transitions 10 and 20 claims 90 to 220
            // for the overlap and placement tests.
            newTdStart -= newTd.MinimumStartTransition;
            newTdEnd += newTd.MinimumStopTransition;

            List<int> removeIndices = new List<int>();
            // index becomes the insertion point; backwardOverlappingTransition holds the tail of a
            // drop the new one splits.
            int index = -1;
            CorridorDrop backwardOverlappingTransition = null;
            foreach (CorridorDrop templateDrop in TemplateDropList)
            {
                // A zero-interval drop landing on the start of another zero-interval drop (within
                // station tolerance) replaces it: that drop's index is reused and the scan stops.
                if (interval.Value == 0 && ComparisonHelpers.StationsNearEqual(newTdStart, templateDrop.StartStation) && templateDrop.Interval == 0)
                {
                    // We want to overwrite just this item
                    index = TemplateDropList.IndexOf(templateDrop);
                    removeIndices.Insert(0, TemplateDropList.IndexOf(templateDrop));
                    break;
                }
                else if (newTdStart > templateDrop.StartStation)
                {
                    // Insertion point just after the last drop that starts before the widened
                    // start.
                    index = TemplateDropList.IndexOf(templateDrop) + 1;
                }
                // Only a drop with a non-zero interval changes its neighbours; a single-station
                // drop leaves them alone apart from the replacement above.
                if (interval.Value > 0)
                {
                    // The old drop lies wholly inside the widened range, so it is removed.
                    // Example: 90 to 220 covers 100 to 200.
                    if (ComparisonHelpers.StationsNearEqual(newTdStart, templateDrop.StartStation) || newTdStart < templateDrop.StartStation)
                    {
                        if (ComparisonHelpers.StationsNearEqual(newTdEnd, templateDrop.StopStation) || newTdEnd > templateDrop.StopStation)
                        {
                            // We are overwriting this object so remove it.
                            removeIndices.Insert(0, TemplateDropList.IndexOf(templateDrop));
                            continue;
                        }
                    }
                    // The new range starts at or before the old drop and ends inside it, so the
                    // old drop's start moves to the new end. Example: old 150 to 300 with new 90
                    // to 220 becomes 220 to 300.
                    if (ComparisonHelpers.StationsNearEqual(newTdStart, templateDrop.StartStation) || newTdStart < templateDrop.StartStation)
                    {
                        if (newTdEnd > templateDrop.StartStation)
                        {
                            // Shorten the begining
                            DistanceAlongEntry newTSStart = new DistanceAlongEntry(newTdEnd, 4);
                            // The new start is a given distance with format 4; the old end method
                            // and entry are kept.
                            DistanceDefinition newTsDistanceDefinistion = new DistanceDefinition(DistanceDefinitionMethod.GivenDistance, newTSStart, templateDrop.EndDistanceDefinitionMethod, templateDrop.EndDistanceEntry);
                            templateDrop.SetDistanceDefinition(newTsDistanceDefinistion);
                            continue;
                        }
                    }

                    // The new range starts inside the old drop and runs to or past its end, so the
                    // old end moves back to the new start. Example: old 0 to 120 with new 90 to
                    // 220 becomes 0 to 90.
                    if (newTdStart < templateDrop.StopStation)
                    {
                        if (ComparisonHelpers.StationsNearEqual(newTdEnd, templateDrop.StopStation) || newTdEnd > templateDrop.StopStation)
                        {
                            // We need to shorten the end of this one.
                            DistanceAlongEntry newTSEnd = new DistanceAlongEntry(newTdStart, 4);
                            DistanceDefinition newTsDistanceDefinistion = new DistanceDefinition(templateDrop.StartDistanceDefinitionMethod, templateDrop.StartDistanceEntry, DistanceDefinitionMethod.GivenDistance, newTSEnd);
                            templateDrop.SetDistanceDefinition(newTsDistanceDefinistion);
                            continue;
                        }
                    }

                    // The new range lies strictly inside the old drop, so it is split. Example:
                    // old 0 to 500 with new 90 to 220 becomes 0 to 90, plus a copy covering 220 to
                    // 500.
                    if (newTdStart > templateDrop.StartStation && newTdEnd < templateDrop.StopStation)
                    {
                        // Split this one
                        // The second part of the old we are adding
                        DistanceAlongEntry newTSStart = new DistanceAlongEntry(newTdEnd, 4);
                        DistanceAlongEntry newTSEnd = new DistanceAlongEntry(templateDrop.StopStation, 4);
                        // The tail runs from the new drop's end to the old drop's stop and keeps
                        // the old interval.
                        DistanceDefinition newTSDD = new DistanceDefinition(newTSStart, newTSEnd);
                        DistanceEntry newTsInterval = new DistanceEntry(templateDrop.Interval);

                        // The first part of the old we are modifiing
                        DistanceAlongEntry newTSEndUpdate = new DistanceAlongEntry(newTdStart, 4);
                        DistanceDefinition newTsDistanceDefinistion = new DistanceDefinition(templateDrop.StartDistanceDefinitionMethod, templateDrop.StartDistanceEntry, DistanceDefinitionMethod.GivenDistance, newTSEndUpdate);
                        templateDrop.SetDistanceDefinition(newTsDistanceDefinistion);

                        // A split transition keeps both of its templates on the tail; a split
                        // drop's template is copied with the flag false rather than true.
                        if (templateDrop is Transition)
                        {
                            Transition tempTransition = (Transition)templateDrop;

                            Template newStartTemplate = new Template(tempTransition.StartTemplate, true);
                            Template newStopTemplate = new Template(tempTransition.StopTemplate, true);

                            // The tail receives the description passed for the new drop.
                            backwardOverlappingTransition = new Transition(CivilModel, TargetCorridor, BaseHorizontal, newTSDD, newTsInterval, newStartTemplate, newStopTemplate, description);
                        }
                        else
                        {
                            Template tempTemplate = new Template(((TemplateDrop)templateDrop).Template, false);
                            backwardOverlappingTransition = new TemplateDrop(CivilModel, TargetCorridor, this, BaseHorizontal, newTSDD, newTsInterval, tempTemplate, objectSpace, description);
                        }
                    }
                }
            }

            // Indices were stored highest first, so each RemoveAt leaves the remaining ones valid.
            foreach (int i in removeIndices)
                TemplateDropList.RemoveAt(i);

            // The tail goes in at the insertion point first, and the new drop is then inserted at
            // the same index, pushing the tail after it: old head, new drop, tail.
            if (backwardOverlappingTransition != null && index > -1)
                TemplateDropList.Insert(index, backwardOverlappingTransition);

            if (index > -1)
                TemplateDropList.Insert(index, newTd);
            else
                TemplateDropList.Insert(0, newTd);

            // The sentinels act as minus and plus infinity while looking for the nearest
            // neighbours.
            CorridorDrop priorTD = null;
            CorridorDrop afterTD = null;
            double tempMinStart = -9.9e+100;
            double tempMinEnd = 9.9e+100;
            if (interval.Value > 0)
            {
                if (newTd.MinimumStartTransition > 0 || newTd.MinimumStopTransition > 0)
                {
                    // priorTD ends up as the drop with the latest stop at or before the new drop's
                    // start, afterTD as the drop with the earliest start at or after its stop.
                    // Example: drops 0 to 80 and 240 to 400 with a new drop 100 to 200 give
                    // transitions 80 to 100 and 200 to 240.
                    foreach (CorridorDrop cd in TemplateDropList)
                    {
                        if (cd.StopStation > tempMinStart && cd.StopStation <= newTd.StartStation)
                        {
                            priorTD = cd;
                            tempMinStart = priorTD.StopStation;
                        }
                        if (cd.StartStation < tempMinEnd && cd.StartStation >= newTd.StopStation)
                        {
                            afterTD = cd;
                            tempMinEnd = afterTD.StartStation;
                        }
                    }
                    if (newTd.MinimumStartTransition > 0 && priorTD != null)
                    {
                        // The pair overload removes drops inside the gap and inserts before the
                        // new drop; the interval is then set from the new drop rather than from
                        // priorTD.
                        Transition nt1 = AddTransition(priorTD, newTd, description);
                        nt1.Interval = newTd.Interval;
                        nt1.Initialize();
                    }
                    if (newTd.MinimumStopTransition > 0 && afterTD != null)
                    {
                        Transition nt2 = AddTransition(newTd, afterTD, description);
                        nt2.Interval = newTd.Interval;
                        nt2.Initialize();
                    }
                }
            }
            // The list changed, so the generated base line's range is recomputed.
            UpdateReference3dLimits(objectSpace);
            return newTd;
        }
        
        //-------------------------------------------------------------------------
        protected internal void GetXml(IObjectTracker objectSpace, XmlDocument irdDocument,
                                       XmlNode parentNode, XmlElement corridorEle)
        {
            // Writes this rule's corridor attributes and children into corridorEle; nothing is
            // written when there is no base horizontal.
            if (BaseHorizontal != null)
            {
                // Pushes global corridor settings to RDManager and attaches symbology templates
                // before anything is written.
                SetSettings(objectSpace);
                ObjectKey corridorObjectKey = objectSpace.GetObjectKey(TargetCorridor);
                if (corridorObjectKey != null)
                {
                    // The key is only written when the corridor is tracked.
                    corridorEle.SetAttribute("key", objectSpace.GetDynamicInstanceId(corridorObjectKey));
                }
                corridorEle.SetAttribute("name", TargetCorridor.Name);
                // These two attributes are written as fixed literals for every rule.
                corridorEle.SetAttribute("surfaceStyle", "Default");
                corridorEle.SetAttribute("sourceType", "0");
                // The base horizontal is parent1 and oid1, the vertical, when present, parent2 and
                // oid2.
                corridorEle.SetAttribute("parent1Name", BaseHorizontal.Name);
                ObjectKey baseHorizontalObjectKey = objectSpace.GetObjectKey(BaseHorizontal);
                if (baseHorizontalObjectKey != null)
                {
                    corridorEle.SetAttribute("oid1", objectSpace.GetDynamicInstanceId(baseHorizontalObjectKey));
                }
                if (Vertical != null)
                {
                    corridorEle.SetAttribute("parent2Name", Vertical.Name);
                    ObjectKey verticalObjectKey = objectSpace.GetObjectKey(Vertical);
                    if (verticalObjectKey != null)
                    {
                        corridorEle.SetAttribute("oid2", objectSpace.GetDynamicInstanceId(verticalObjectKey));
                    }
                }
                corridorEle.SetAttribute("useStationLimits", "true");
                corridorEle.SetAttribute("perpendicular", Perpendicular.ToString());

                // A corridor rule writes the default strokings; other rules use the strokings of
                // the plan entity's current active 3d rule when one exists.
                if (this is CorridorRule)
                {
                    corridorEle.SetAttribute("curveStroking", Helpers.DefaultCurveStroking.ToString(CultureInfo.InvariantCulture));
                    corridorEle.SetAttribute("profileStroking", Helpers.DefaultProfileStroking.ToString(CultureInfo.InvariantCulture));
                }
                else // is a linear template
                {
                    double curveStroking = Helpers.DefaultCurveStroking;
                    double profileStroking = Helpers.DefaultProfileStroking;

                    var lf = BaseHorizontal as LinearEntity2dInPlan;
                    if (lf != null && lf.CurrentActive3dRule != null)
                    {
                        curveStroking = lf.CurrentActive3dRule.CurveStroking;
                        profileStroking = lf.CurrentActive3dRule.ProfileStroking;
                    }

                    corridorEle.SetAttribute("curveStroking", curveStroking.ToString(CultureInfo.InvariantCulture));
                    corridorEle.SetAttribute("profileStroking", profileStroking.ToString(CultureInfo.InvariantCulture));
                }

                // Start and stop go through SetStationEle, which converts them to extended
                // stationing and adds plan coordinates.
                XmlElement stationEle = irdDocument.CreateElement("StartStation");
                corridorEle.AppendChild(stationEle);
                SetStationEle(stationEle, BaseHorizontal, StartStation);

                XmlElement endStationEle = irdDocument.CreateElement("StopStation");
                corridorEle.AppendChild(endStationEle);
                SetStationEle(endStationEle, BaseHorizontal, StopStation);

                corridorEle.SetAttribute("maxRoundingTangent", "0.0");

                // Each drop writes its own element, in list order.
                foreach (CorridorDrop drop in TemplateDrops)
                {
                    drop.GetXml(irdDocument, corridorEle);
                }

                // The alias XML is parsed into a separate document and its root's attributes and
                // content copied into a node owned by irdDocument, since a node from one
                // XmlDocument cannot be appended to another directly. GetTargetAliasesXML returns
                // at least the empty root, so this node is written even with no aliases.
                string targetAliasesXML = GetTargetAliasesXML(objectSpace);
                if (!string.IsNullOrEmpty(targetAliasesXML))
                {
                    XmlElement targetAliasesNode = irdDocument.CreateElement("TargetAliases");
                    XmlDocument doc = new XmlDocument();
                    doc.LoadXml(targetAliasesXML);
                    // The alias string has no declaration, so its first child is the root element.
                    XmlElement self = doc.FirstChild as XmlElement;
                    if (self != null)
                    {
                        foreach (XmlAttribute att in self.Attributes)
                        {
                            targetAliasesNode.SetAttribute(att.Name, att.Value);
                        }
                        targetAliasesNode.InnerXml = self.InnerXml;
                    }
                    corridorEle.AppendChild(targetAliasesNode);
                }

                foreach (PointControl pc in PointControls)
                {
                    // Point controls and then parametric constraints each write their own
                    // elements.
                    pc.GetXml(objectSpace, irdDocument, corridorEle);
                }

                foreach (ParametricConstraint pc in ParametricConstraints)
                {
                    pc.GetXml(objectSpace, irdDocument, corridorEle);
                }

                //If the list of external reference elements is non-zero, emit a link tag for it to be consistent with schema
                //although it seems the external references elements are ignored
                foreach (Entity entity in ExternalReferencedEntities)
                {
                    // One ExternalReference element per non-null external reference; elementOID is
                    // only written when the entity is tracked.
                    XmlElement externalReferenceEle = irdDocument.CreateElement("ExternalReference");
                    corridorEle.AppendChild(externalReferenceEle);
                    ObjectKey referenceObjectKey = objectSpace.GetObjectKey(entity);
                    if (referenceObjectKey != null)
                    {
                        externalReferenceEle.SetAttribute("elementOID", objectSpace.GetDynamicInstanceId(referenceObjectKey));
                    }
                }

                //Check if we have a clipping horizontal
                ComplexPolygon clippingPolygon = TargetCorridor.ClippingPolygon;
                MeshSurfaceEntity clippingSurface = TargetCorridor.BooleanSurfaceEntity;
                // A ClippingReferences element is written when the corridor has a clipping polygon
                // or a Boolean surface; polygon members are typed Vertical Clip and surface
                // members 3D Clip.
                if (clippingPolygon != null || clippingSurface != null)
                {
                    XmlElement clippingReferencesEle = irdDocument.CreateElement("ClippingReferences");
                    corridorEle.AppendChild(clippingReferencesEle);
                    if (clippingPolygon != null)
                    {
                        // Check to see that the complexpolygon is the one we think it is
                        ComplexPolygonByPolygonUnionRule unionedComplexPolyGonRule = clippingPolygon.GeometricRule as ComplexPolygonByPolygonUnionRule;

                        // Only a polygon built by a union rule has its members listed; any other
                        // polygon leaves the clipping element without polygon entries.
                        if (unionedComplexPolyGonRule != null)
                        {
                            //Iterate over the referenced entities that make up this unioned complex polygon
                            foreach (LinearEntity linearEntity in unionedComplexPolyGonRule.ReferencedEntities)
                            {
                                if (linearEntity != null)
                                {
                                    XmlElement clippingReferenceEle = irdDocument.CreateElement("ClippingReference");
                                    clippingReferencesEle.AppendChild(clippingReferenceEle);

                                    // Get the name: object name > OR > type name
                                    string name = "";
                                    // Name precedence: the corridor, terrain or cell a perimeter
                                    // was derived from, then the entity's own name, then its short
                                    // type name.
                                    PerimeterBySurfaceEntityRule perimeterRule = linearEntity.GeometricRule as PerimeterBySurfaceEntityRule;

                                    if (perimeterRule?.NamedEntityReference is Corridor)
                                        name = ((Corridor)perimeterRule.NamedEntityReference).Name;
                                    else if (perimeterRule?.NamedEntityReference is DTMEntity)
                                        name = ((DTMEntity)perimeterRule.NamedEntityReference).Name;
                                    else if (perimeterRule?.NamedEntityReference is CivilCell)
                                        name = ((CivilCell)perimeterRule.NamedEntityReference).Name;
                                    else if (linearEntity.IsNamed)
                                        name = linearEntity.Name;
                                    else
                                    {
                                        string typeName = linearEntity.GetType().ToString();
                                        // Keeps the text after the last dot; Ns.Sub.TypeName gives
                                        // TypeName, and a name with no dot is kept whole because
                                        // LastIndexOf returns -1.
                                        name = typeName.Substring(typeName.LastIndexOf(".") + 1);
                                    }

                                    clippingReferenceEle.SetAttribute("name", name);
                                    clippingReferenceEle.SetAttribute("type", "Vertical Clip");
                                }
                            }
                        }
                    }

                    //Now deal with a 3D clip
                    if (clippingSurface != null)
                    {
                        // Only a surface built by this rule type has its members listed.
                        MeshSurfaceByNameEntityRule targetSurfaceRule = clippingSurface.GeometricRule as MeshSurfaceByNameEntityRule;
                        if (targetSurfaceRule != null)
                        {
                            //Iterate over the referenced entities that make up this unioned mesh
                            foreach (MeshSurfaceEntity meshSurfaceEntity in targetSurfaceRule.ReferencedEntities)
                            {
                                if (meshSurfaceEntity != null)
                                {
                                    XmlElement clippingReferenceEle = irdDocument.CreateElement("ClippingReference");
                                    clippingReferencesEle.AppendChild(clippingReferenceEle);

                                    // Get the name: object name > OR > type name
                                    string name = "";
                                    // A surface derived from a solid is named after that solid, or
                                    // its type name when unnamed; otherwise the surface's own
                                    // name, or its type name.
                                    MeshSurfaceBySolidEntityRule parentSurfaceRule = meshSurfaceEntity.GeometricRule as MeshSurfaceBySolidEntityRule;
                                    SolidEntity parentEntity = null;

                                    if (parentSurfaceRule != null && parentEntity == null)
                                        parentEntity = parentSurfaceRule.NamedEntityReference as SolidEntity;

                                    if (parentEntity != null)
                                    {
                                        if (parentEntity.IsNamed)
                                            name = parentEntity.Name;
                                        else
                                        {
                                            string typeName = parentEntity.GetType().ToString();
                                            name = typeName.Substring(typeName.LastIndexOf(".") + 1);
                                        }
                                    }
                                    else if (meshSurfaceEntity.IsNamed)
                                    {
                                        // The name of a surface feature can be misleading if it is a child
                                        // of a complex component, so we need to get the fully qualified name.
                                        name = meshSurfaceEntity.Name;
                                        if (meshSurfaceEntity.ParentComponent != null)
                                            name = meshSurfaceEntity.ParentComponent.QualifiedName + " - " + name;
                                    }
                                    else
                                    {
                                        string typeName = meshSurfaceEntity.GetType().ToString();
                                        name = typeName.Substring(typeName.LastIndexOf(".") + 1);
                                    }

                                    clippingReferenceEle.SetAttribute("name", name);
                                    clippingReferenceEle.SetAttribute("type", "3D Clip");
                                }
                            }
                        }
                    }
                }
            }
        }

        //Determines if this roadway designer rule recursively references [parent]
        public bool ReferencesCorridor(Corridor parent, IEnumerable<Corridor> corridorList)
        {
            // True when this rule targets parent directly, through any point control, or through
            // any corridor used as a target alias, following those corridors' own rules in turn.
            if (TargetCorridor == parent)
                return true;

            foreach (PointControl pc in PointControls)
            {
                if (pc.ReferencesCorridor(parent, corridorList))
                    return true;
            }

            if (ReferencesCorridorTargetAliases(parent, corridorList))
                return true;
            
            return false;
        }

        /// <summary>
        /// Walks every alias entity; a null entry counts as a reference to parent, and a corridor
        /// alias is followed through corridorList.
        /// </summary>
        private bool ReferencesCorridorTargetAliases(Corridor parent, IEnumerable<Corridor>corridorList)
        {
            // Check the target alias surfaces
            if (TargetAliases != null && TargetAliases.Count > 0)
            {
                foreach (TargetAlias targetAlias in TargetAliases)
                {
                    foreach (var alias in targetAlias.Aliases)
                    {
                        if (alias == null)
                            return true;

                        if (alias is Corridor)
                        {
                            Corridor aliasCorridor = (Corridor)alias;

                            if (aliasCorridor == parent)
                                return true;

                            // Descends into the alias corridor's own base rule via corridorList.
                            if (ReferencesCorridorRecusively(parent, corridorList, aliasCorridor))
                                return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Finds objToCheck in corridorList by reference and asks its base rule whether it reaches
        /// parent; a corridor not in the list, or one without a base rule, is not followed.
        /// </summary>
        internal static bool ReferencesCorridorRecusively(Corridor parent, IEnumerable<Corridor> corridorList, Corridor objToCheck)
        {
            foreach (var corridor in corridorList)
            {
                if (objToCheck == corridor && corridor != null && corridor.BaseRule != null)
                    if (corridor.BaseRule.ReferencesCorridor(parent, corridorList))
                        return true;
            }

            return false;
        }

        //-------------------------------------------------------------------------
        public void AddExternalReference(Entity entity)
        {
            //Don't add this entity as an external reference if the target corridor depends on it
            if (!entity.DependsOn(TargetCorridor))
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ExternalReferences, entity, false);
        }
        
        //-------------------------------------------------------------------------
        public void RemoveExternalReference(Entity entity)
        {
            // Removes the entity from the external references group only.
            RemoveReferenceEntity((uint)ReferenceTag.ExternalReferences, entity);
        }
        
        //-------------------------------------------------------------------------
        public IEnumerable<Entity> ExternalReferencedEntities
        {
            get
            {
                // Null entries in the stored references are filtered out; the sequence is built
                // lazily on each enumeration.
                IEnumerable<Entity> results = GetReferencedEntities((uint)ReferenceTag.ExternalReferences, InterestSelection.SelectAll, true);
                foreach (Entity entity in results)
                {
                    if (entity != null)
                        yield return entity;
                }
            }
        }

        //-------------------------------------------------------------------------
        public bool GetCrossSectionStation(IObjectSpace objectSpace, int index, ref double station)
        {
            // Asks RDManager for the active station at index, keyed by the corridor's object key
            // string; the return value says whether one was found. The corridor must have an
            // object key, since ToString is called on it.
            ObjectKey corridorObjKey = objectSpace.GetObjectKey(TargetCorridor);
            return RDManager.Instance.GetActiveStation(index, corridorObjKey.ToString(), ref station);
        }

        //-------------------------------------------------------------------------
        public void SetCrossSectionStation(IObjectSpace objectSpace, int index, double station)
        {
            // The station is only pushed to RDManager when a current one exists and differs from
            // it by exact comparison.
            double activeStationOriginal = 0;
            if (GetCrossSectionStation(objectSpace, index, ref activeStationOriginal))
            {
                if (station != activeStationOriginal)
                {
                    RDManager.Instance.SetActiveStation(index, station);
                }
            }
        }

        //-------------------------------------------------------------------------
        public void SetIsEvaluating(bool isEvaluating)
        {
            // Lets other code switch the flag that makes BaseHorizontal look through
            // construction-class references.
            this.m_isEvaluating = isEvaluating;
        }

        //--------------------------------------------------------------------------
        private void UpdateReference3dLimits(IObjectTracker objectSpace)
        {
            // Keeps the generated base line matched to the drops. With no base line and some
            // drops, it creates a range rule from the first drop's start to the last drop's end.
            // With a base line and drops, it updates the range, ending at the last drop that has a
            // non-zero interval. With a base line and no drops, it removes the base line.
            if (ReferenceLinearEntity3d == null && TemplateDropList.Count > 0)
            {
            	// Relies on the list being sorted: the first drop gives the start entry, the last
            	// drop the end entry.
            	DistanceAlongEntry begining = ((CorridorDrop)(TemplateDropList[0])).StartDistanceEntry;
            	DistanceAlongEntry ending = ((CorridorDrop)(TemplateDropList[TemplateDropList.Count - 1])).EndDistanceEntry;
            	DistanceDefinition distanceDefinition = new DistanceDefinition(DistanceDefinitionMethod.EntireElement, begining, DistanceDefinitionMethod.EntireElement, ending);

                // The algorithm to find and create the BaseLinEnt3dRule is different when the BaseHorizontal is a LinearEntity3d in the 3d space
                // or if it is a LinearEntity2dInPlan
	            if (BaseHorizontal is LinearEntity2dInPlan)
	            {
                    ProfileEntity referenceVert = null;
                    // A null reference profile makes the new rule follow the active design
                    // profile.
                    if (!UseActiveDesignProfile)
                        referenceVert = Vertical;
	                // A plan base horizontal combines plan and profile over the drops' range.
	                LinEnt3dByPlanProfileRangeRule ruleReferenceResult = new LinEnt3dByPlanProfileRangeRule(CivilModel, ((LinearEntity2dInPlan)BaseHorizontal), referenceVert, distanceDefinition, this, true);
	                ruleReferenceResult.SetTag(CorridorRule.TAG_CorridorBaseLineRule);
	                // The generated base line is marked internal construction and embedded in this
	                // rule.
	                ruleReferenceResult.TargetLinearEntity3d.GeometryClass = GeometryClass.InternalConstruction;
	                ruleReferenceResult.TargetLinearEntity3d.SetAsEmbedded();
                    // Storing it under tag 1 makes it ReferenceLinearEntity3d, and holding the
                    // rule feeds BaseRuleAsPartialLinEnt2dRule and BaseRuleAsPartialLinEnt3dRule.
                    // A base horizontal of neither kind gets no base line.
                    AddMandatoryOwnedReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, ruleReferenceResult.TargetLinearEntity3d);
                    BaseLinEnt3dRule = ruleReferenceResult;
	            }
	            else if (BaseHorizontal is LinearEntity3d)
	            {
	                // A 3d base horizontal is cut to the drops' range directly.
	                LinEnt3dByLinEnt3dRangeRule ruleReferenceResult = new LinEnt3dByLinEnt3dRangeRule(CivilModel, BaseHorizontal, distanceDefinition, this, true);
	                ruleReferenceResult.SetTag(CorridorRule.TAG_CorridorBaseLineRule);
	                ruleReferenceResult.TargetLinearEntity3d.SetAsEmbedded();
	                ruleReferenceResult.TargetLinearEntity3d.GeometryClass = GeometryClass.InternalConstruction;
                    AddMandatoryOwnedReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, ruleReferenceResult.TargetLinearEntity3d);
                    BaseLinEnt3dRule = ruleReferenceResult;
            	}
        	}
            else if (TemplateDropList.Count > 0)
            {
		        DistanceAlongEntry begining = null;
            	DistanceAlongEntry ending = null;
                DistanceDefinitionMethod method = DistanceDefinitionMethod.EntireElement;
                DistanceDefinitionMethod method2 = DistanceDefinitionMethod.EntireElement;
                begining = ((CorridorDrop) (TemplateDropList[0])).StartDistanceEntry;
                int index = TemplateDropList.Count- 1;
                bool nonZeroIntervalFound = false;
                
                // Walks back past zero-interval drops to the last one that spans a distance.
                // Example: drops 0 to 100 and 150 to 300 with interval 10, then a single station
                // at 320 with interval 0, end at 300. If every drop has a zero interval, index
                // reaches -1 and the range is left unchanged.
                do
                {
                    if (((CorridorDrop) (TemplateDropList[index])).Interval == 0)
                        index--;
                    else
                        nonZeroIntervalFound = true;
                } while (!nonZeroIntervalFound && index >= 0);
                if (index >= 0)
                {
                    ending = ((CorridorDrop) (TemplateDropList[index])).EndDistanceEntry;
                    DistanceDefinition dd = new DistanceDefinition(method, begining, method2, ending);
                    // The 2d range rule is preferred and switched to the reference stroking;
                    // otherwise the 3d range rule gets the new range.
                    if (BaseRuleAsPartialLinEnt2dRule != null)
                    {
                        BaseRuleAsPartialLinEnt2dRule.SetDistanceDefinition(dd);
                        BaseRuleAsPartialLinEnt2dRule.UseReferenceStroking = true;
                    }
                    else if (BaseRuleAsPartialLinEnt3dRule != null)
		                BaseRuleAsPartialLinEnt3dRule.SetDistanceDefinition(dd);
                }
            }
            else if (ReferenceLinearEntity3d != null && TemplateDropList.Count == 0)
            {
                // With no drops left, the base line and its rule are dropped, so the station
                // properties fall back to the whole element.
                RemoveReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, ReferenceLinearEntity3d);
                this.BaseLinEnt3dRule = null;
            }
        }

        //--------------------------------------------------------------------------
        #region ReferenceEntity
        //--------------------------------------------------------------------------
        // Intent is to separate the generic notion of corridor refrences (corridor eg: for point control) from that
        // of base corridor rule (such as templatedrops and transitions)
        private IEnumerable<Entity> GetBaseInternalReferencedEntities()
        {
            // Expose the references that are defined by our base
            return base.InternalReferencedEntities;
        }

        /// <summary>
        /// After the base rule swaps its own references, the same swap is forwarded to the base
        /// horizontal, to each element rule and element partial horizontal rule, to both range
        /// rules and to every target alias.
        /// </summary>
        protected override void ReplaceReferenceEntityInternal(Entity referencedEntity, Entity newReferenceEntity)
        {
            base.ReplaceReferenceEntityInternal(referencedEntity, newReferenceEntity);

            // Compared with TrueBaseHorizontal, so when the element behind a proxy is replaced,
            // the stored proxy is swapped for the new entity.
            if (TrueBaseHorizontal == referencedEntity)
                BaseHorizontal = newReferenceEntity as LinearEntity;

            foreach (var baseRule in GetBaseCorridorElementRules())
            {
                baseRule.ReplaceReferenceEntity(referencedEntity, newReferenceEntity);
            }
                        
            foreach (var element in GetBaseCorridorElements())
            {
                if (element.PartialHorizontalRule != null)
                    element.PartialHorizontalRule.ReplaceReferenceEntity(referencedEntity, newReferenceEntity);
            }

			if (BaseRuleAsPartialLinEnt3dRule != null)
                BaseRuleAsPartialLinEnt3dRule.ReplaceReferenceEntity(referencedEntity, newReferenceEntity);

			if (BaseRuleAsPartialLinEnt2dRule != null)
                BaseRuleAsPartialLinEnt2dRule.ReplaceReferenceEntity(referencedEntity, newReferenceEntity);

            if (TargetAliases != null)
                foreach (TargetAlias targetAlias in TargetAliases)
                {
                    targetAlias.Replace(referencedEntity, newReferenceEntity);
                }
        }

        //--------------------------------------------------------------------------
        internal IEnumerable<Object> GetObjectsToCopy()
        {
            // The rule, its base line rule when there is one, then each element's own copy
            // objects, in GetBaseCorridorElements order.
            yield return this;

			if (BaseLinEnt3dRule != null)
                yield return BaseLinEnt3dRule;

            foreach (BaseCorridorElement baseCorridorEle in GetBaseCorridorElements())
                foreach (object objectToCopy in baseCorridorEle.GetObjectsToCopy())
                    yield return objectToCopy;
        }

        //------------------------------------------------------------------------
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            // The union of the base rule's references, the base horizontal, every element rule's
            // references, an explicit vertical and the 3d range rule's references; an entity
            // reached by more than one path is yielded more than once.
            get
            {
                // Expose the references that are defined by our base
                foreach (Entity baseRef in GetBaseInternalReferencedEntities())
                {
                    yield return baseRef;
                }

                // Not sure BaseHorizontal needs to be an internal reference thse days
                // It is for referencing corridor base lines (created from the GUI) 
                // created by various automated tools, eg. Chase rule (extension
                if (BaseHorizontal != null)
                    yield return BaseHorizontal;

                // Element rules come from GetBaseCorridorElements, so subclasses that add elements
                // there add their references here too.
                foreach (BaseCorridorElementRule baseRule in GetBaseCorridorElementRules())
                {
                    foreach (Entity entity in baseRule.ReferencedEntities)
                        yield return entity;
                }

                // this also includes vertical alignment referencing
                if(!UseActiveDesignProfile && Vertical != null)
                    yield return Vertical;

                if (BaseRuleAsPartialLinEnt3dRule != null)
                {
                    foreach (var referenceEntity in BaseRuleAsPartialLinEnt3dRule.ReferencedEntities)
                    {
                        yield return referenceEntity;
                    }                    
                }
            }
        }

        //--------------------------------------------------------------------------
        public override void SwitchReferences(SwitchReferenceDelegate switchReferencesDelegate)
        {
            // The base rule is handled first, then the base horizontal through a replacer, then
            // the base line rule and each element.
            base.SwitchReferences(switchReferencesDelegate);
            
            if (this.BaseHorizontal != null)
                switchReferencesDelegate(new BaseHorizontalReferenceReplacer(this));

            if (this.BaseLinEnt3dRule != null)
                this.BaseLinEnt3dRule.SwitchReferences(switchReferencesDelegate);

            foreach (BaseCorridorElement baseCorridorEle in GetBaseCorridorElements())
            {
                baseCorridorEle.SwitchReferences(switchReferencesDelegate);
            }
        }

        /// <summary>
        /// Adapts the base horizontal to the replacer protocol: EntityToReplace reports the current
        /// value and Replace goes through the private setter, so the 3d representation redirect
        /// still applies and a non-LinearEntity becomes null.
        /// </summary>
        private class BaseHorizontalReferenceReplacer : ReferenceReplacer
        {
            private BaseCorridorRule m_thisRule;
            public BaseHorizontalReferenceReplacer(BaseCorridorRule thisRule)
            {
                m_thisRule = thisRule;
            }

            public override void Replace(Entity newEntity)
            {
                m_thisRule.BaseHorizontal = newEntity as LinearEntity;
            }

            public override Entity EntityToReplace
            {
                get { return m_thisRule.BaseHorizontal; }
            }
        }

        /// <summary>
        /// Skips null elements and elements without a rule.
        /// </summary>
        protected IEnumerable<BaseCorridorElementRule> GetBaseCorridorElementRules()
        {
            foreach (BaseCorridorElement baseCorridorElement in GetBaseCorridorElements())
            {
                if (baseCorridorElement != null && baseCorridorElement.BaseCorridorElementRule != null)
                    yield return baseCorridorElement.BaseCorridorElementRule;
            }
        }

        /// <summary>
        /// Yields parametric constraints, then point controls, then corridor drops; derived rules
        /// can override this to add their own elements.
        /// </summary>
        protected virtual IEnumerable<BaseCorridorElement> GetBaseCorridorElements()
        {
            foreach (ParametricConstraint parametricConstraint in m_parametricConstraintList)
            {
                yield return parametricConstraint;
            }

            foreach (PointControl pointControl in m_pointControlList)
            {
                yield return pointControl;
            }

            foreach (CorridorDrop corridorDrop in m_corridorDropList)
            {
                yield return corridorDrop;
            }
        }
        #endregion ReferenceEntity
        //--------------------------------------------------------------------------
        // Synchronization
        #region Synchronization
        //--------------------------------------------------------------------------
        protected override IEnumerable<Entity> SynchronizableInterest
        {
            // Adds the base line rule's time-stamped interests to the base set; each is cast to
            // Entity.
            get
            {
                foreach (Entity entity in base.SynchronizableInterest)
                {
                    yield return entity;
                }

                if (this.BaseLinEnt3dRule != null)
                {
                    foreach(ITimeStampedEntity stamped in BaseLinEnt3dRule.GetTimeStampedInterests())
                    {
                        Entity entity = (Entity) stamped;
                        yield return entity;
                    }
                }
            }
        }
        #endregion Synchronization
        //--------------------------------------------------------------------------

        internal static void SetStationEle(XmlElement stationEle, LinearEntity linearEntity, double station)
        {
            // Writes internalStation, converted to extended stationing when the entity is 2d, and,
            // when plan geometry exists, the X and Y of the point at that distance with zero
            // offset. A null element writes nothing.
            if (stationEle != null)
            {
                double adjustedStation = station;
                LinearEntity2d casedEntity = linearEntity as LinearEntity2d;
                if (casedEntity != null)
                    adjustedStation = casedEntity.AdjustDistanceAlongBaseToDistanceAlongExtended(station);
                
                stationEle.SetAttribute("internalStation", adjustedStation.ToString(CultureInfo.InvariantCulture));
                if (linearEntity != null && linearEntity.PlanGeometry != null)
                {
                    LinearPoint lp = linearEntity.PlanGeometry.GetPointAtDistanceOffset(adjustedStation, 0.0);
                    stationEle.SetAttribute("xLocation", lp.Coordinates.X.ToString(CultureInfo.InvariantCulture));
                    stationEle.SetAttribute("yLocation", lp.Coordinates.Y.ToString(CultureInfo.InvariantCulture));
                }
            }
        }

        //--------------------------------------------------------------------------
        #region PrivateGetters

        //--------------------------------------------------------------------------
        private LinEnt3dByLinEnt3dRangeRule BaseRuleAsPartialLinEnt3dRule
        {
            // Prefers the held base line rule, but returns null when that rule is the other kind
            // rather than checking the base line's own rule.
            get
            {
                if (BaseLinEnt3dRule != null)
                    return BaseLinEnt3dRule as LinEnt3dByLinEnt3dRangeRule;

                if (ReferenceLinearEntity3d != null)
                    return ReferenceLinearEntity3d.GeometricRule as LinEnt3dByLinEnt3dRangeRule;

                return null;
            }
        }

        //--------------------------------------------------------------------------
        private LinEnt3dByPlanProfileRangeRule BaseRuleAsPartialLinEnt2dRule
        {
            // Same lookup as BaseRuleAsPartialLinEnt3dRule, for the plan and profile range rule.
            get
            {
                if (BaseLinEnt3dRule != null)
                    return BaseLinEnt3dRule as LinEnt3dByPlanProfileRangeRule;

                if (ReferenceLinearEntity3d != null)
                    return ReferenceLinearEntity3d.GeometricRule as LinEnt3dByPlanProfileRangeRule;

                return null;
            }
        }
        #endregion PrivateGetters

        //--------------------------------------------------------------------------
        private static List<Helpers.StartEnd> GetStartEndDistancesAlongLinearEntity(LinearEntity linearEntity, double definedStart, double definedStop)
        {
            // Splits the range from definedStart to definedStop into intervals where the entity
            // has geometry, clamped to the range. Evaluate runs the active corridor once per
            // interval.
            List<Helpers.StartEnd> intervalList = new List<Helpers.StartEnd>();

            LinearEntity2dInPlan le2d = linearEntity as LinearEntity2dInPlan;
            double start = definedStart;
            double stop = definedStop;

            if (le2d != null)
            {
                // A plan entity without an interval definition is evaluated as one interval.
                if (le2d.IntervalDefinition == null)
                {
                    intervalList.Add(new Helpers.StartEnd() { Start = definedStart, End = definedStop });
                }
                else
                {
                    // Each interval piece is projected onto the extended base geometry; pieces
                    // wholly outside the range are skipped. Example: range 100 to 300, a piece at
                    // 50 to 90 is skipped and a piece at 250 to 400 is kept and later clamped to
                    // 250 to 300.
                    foreach (LinearElement linearElement in le2d.GetIntervalGeometry())
                    {
                        LinearPoint startProjectedPoint = le2d.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(linearElement.StartPoint.Coordinates);
                        LinearPoint endProjectedPoint = le2d.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(linearElement.EndPoint.Coordinates);

                        if (endProjectedPoint.DistanceAlong < start || startProjectedPoint.DistanceAlong > stop)
                            continue;
                        else
                        {
                            Helpers.StartEnd startEnd = new Helpers.StartEnd();
                            startEnd.Start = startProjectedPoint.DistanceAlong;
                            startEnd.End = endProjectedPoint.DistanceAlong;
                            intervalList.Add(startEnd);
                        }
                    }
                }
            }

            // An entity that is neither a plan entity nor a 3d entity gives an empty list, so
            // Evaluate performs no evaluation calls.
            LinearEntity3d le3d = linearEntity as LinearEntity3d;

            if (le3d != null)
            {
                var complexLinEle = le3d.PlanGeometry as LinearComplex;
                // A 3d entity whose plan geometry is not a complex returns the whole range at
                // once.
                if (complexLinEle == null)
                {
                    intervalList.Add(new Helpers.StartEnd() { Start = definedStart, End = definedStop });
                    return intervalList;
                }

                LinearElement[] linearElementList = complexLinEle.GetSubLinearElements();
                // Each pass projects sub-element index-1 and then sub-element index onto the plan
                // geometry, adding each one that reaches into the range.
                for (int index = 1; index < linearElementList.Length; index++)
                {
                    LinearPoint startProjectedPoint = le3d.PlanGeometry.ProjectPointOnPerpendicular(linearElementList[index - 1].StartPoint.Coordinates);
                    LinearPoint endProjectedPoint = le3d.PlanGeometry.ProjectPointOnPerpendicular(linearElementList[index - 1].EndPoint.Coordinates);

                    if (endProjectedPoint.DistanceAlong < start || startProjectedPoint.DistanceAlong > stop)
                        continue;
                    else
                    {
                        intervalList.Add(new Helpers.StartEnd() { Start = startProjectedPoint.DistanceAlong, End = endProjectedPoint.DistanceAlong });
                    }

                    startProjectedPoint = le3d.PlanGeometry.ProjectPointOnPerpendicular(linearElementList[index].StartPoint.Coordinates);
                    endProjectedPoint = le3d.PlanGeometry.ProjectPointOnPerpendicular(linearElementList[index].EndPoint.Coordinates);
                    if (endProjectedPoint.DistanceAlong < start || startProjectedPoint.DistanceAlong > stop)
                        continue;
                    else
                    {
                        intervalList.Add(new Helpers.StartEnd() {Start = startProjectedPoint.DistanceAlong, End = endProjectedPoint.DistanceAlong });
                    }
                }

                List<Helpers.StartEnd> collapsedIntervalList = new List<Helpers.StartEnd>();
                // Intervals are merged when one starts exactly where the previous one ended: 0 to
                // 50 followed by 50 to 100 becomes 0 to 100. The comparison is exact, so a tiny
                // gap keeps them apart.
                for (int i = 0; i < intervalList.Count; i++)
                {
                    if (i== 0)
                    {
                        collapsedIntervalList.Add(new Helpers.StartEnd() { Start = intervalList[0].Start, End = intervalList[0].End });
                    }
                    else
                    {
                        if (intervalList[i].Start != collapsedIntervalList[collapsedIntervalList.Count - 1].End)
                            collapsedIntervalList.Add(new Helpers.StartEnd() { Start = intervalList[i].Start, End = intervalList[i].End });
                        else
                            collapsedIntervalList[collapsedIntervalList.Count - 1].End = intervalList[i].End;
                    }
                }
                
                intervalList = collapsedIntervalList;
            }

            // Clamps every interval to the requested range; the entries are modified in place.
            foreach(Helpers.StartEnd startEnd in intervalList)
            {
                if(startEnd.Start < start)
                    startEnd.Start = start;
                if (startEnd.End > stop)
                    startEnd.End = stop;
            }

            return intervalList;
        }

        //--------------------------------------------------------------------------
        #region Member_Variables_And_Accessors

        //--------------------------------------------------------------------------
        internal IObjectHolder TargetCorridorHolder { get { return m_targetCorridorHolder; } set { m_targetCorridorHolder = value; } }
        /// <summary>
        /// The corridor this rule writes its results into.
        /// </summary>
        private IObjectHolder m_targetCorridorHolder = new ObjectHolder();

        //--------------------------------------------------------------------------
        internal IObjectHolder ReferenceLinearEntityHolder { get { return m_referenceLinearEntityHolder; } set { m_referenceLinearEntityHolder = value; } }
        /// <summary>
        /// The base horizontal as stored: a 3d representation is replaced by its underlying entity
        /// and a 2d entry may be a proxy.
        /// </summary>
        private IObjectHolder m_referenceLinearEntityHolder = new ObjectHolder();
 
        //--------------------------------------------------------------------------
        internal IList TemplateDropList { get { return m_corridorDropList; } set { m_corridorDropList = value; } }
        /// <summary>
        /// Template drops and transitions, kept sorted by start station by the editing methods;
        /// UpdateReference3dLimits reads the first and last entries.
        /// </summary>
        private IList m_corridorDropList = new ArrayList();

        //--------------------------------------------------------------------------
        internal IObjectHolder TargetAliasNameSetHolder { get { return m_targetAliasNameSetHolder; } set { m_targetAliasNameSetHolder = value; } }
        /// <summary>
        /// Current target alias storage, created empty by the constructor and replaced by
        /// SetTargetAliasesXML.
        /// </summary>
        private IObjectHolder m_targetAliasNameSetHolder = new ObjectHolder();

        //--------------------------------------------------------------------------
        internal IObjectHolder BaseLinEnt3dRuleHolder { get { return m_baseLinEnt3dRuleHolder; } set { m_baseLinEnt3dRuleHolder = value; } }
        /// <summary>
        /// The rule that generates the base line; its type decides which of the two BaseRuleAs
        /// getters returns it.
        /// </summary>
        private IObjectHolder m_baseLinEnt3dRuleHolder = new ObjectHolder();

        //--------------------------------------------------------------------------
        private BaseLinEnt3dRule BaseLinEnt3dRule
        {
            get
            {
                return m_baseLinEnt3dRuleHolder.ObjectReference as BaseLinEnt3dRule;
            }
            set
            {
                m_baseLinEnt3dRuleHolder.ObjectReference = value;
            }
        }

        //--------------------------------------------------------------------------
        internal IObjectHolder VerticalHolder { get { return m_verticalHolder; } set { m_verticalHolder = value; } }
        /// <summary>
        /// The explicitly chosen vertical; the Vertical setter stores null here while the active
        /// design profile is used.
        /// </summary>
        private IObjectHolder m_verticalHolder = new ObjectHolder();

        //--------------------------------------------------------------------------
        internal IObjectHolder DepricatedTargetAliasesHolder { get { return m_targetAliasesHolder; } set { m_targetAliasesHolder = value; } }
        /// <summary>
        /// Older alias storage holding an XML fragment; GetTargetAliasesXML reads it only when the
        /// alias set is empty, and SetTargetAliasesXML clears it.
        /// </summary>
        private IObjectHolder m_targetAliasesHolder = new ObjectHolder();

        //--------------------------------------------------------------------------
        internal IList PointControlList { get { return m_pointControlList; } set { m_pointControlList = value; } }
        private IList m_pointControlList = new ArrayList();

        //--------------------------------------------------------------------------
        internal IList ParametricConstraintList { get { return m_parametricConstraintList; } set { m_parametricConstraintList = value; } }
        private IList m_parametricConstraintList = new ArrayList();

        //--------------------------------------------------------------------------
        // Boolean determines if we are currently designing against the vertical specified in the horiztonal 
        // Or if we are evaluating the base corridor rule against the vertical specified by design profile
        // when designing against the horizontal via the AS- interface
        private bool m_useActiveDesignProfile = true;

        //--------------------------------------------------------------------------
        // This boolean represents whether the method of evaluation is offset from PI
        // or the closest point on the alignment
        private bool m_isPerpendicular;

        //--------------------------------------------------------------------------
        // True while the rule is being evaluated
        private bool m_isEvaluating;

        //--------------------------------------------------------------------------
        // Settings
        private bool m_topMeshDisplayed;
        /// <summary>
        /// Empty strings mean the mesh style from the feature is kept.
        /// </summary>
        private string m_topMeshStyle = "";
        private bool m_bottomMeshDisplayed;
        private string m_bottomMeshStyle = "";
        private bool m_componentsDisplayed = true;
        private bool m_linearFeaturesDisplayed = true;
        private bool m_nullFeaturesDisplayed = true;

        #endregion Member_Variables_And_Accessors
//--------------------------------------------------------------------------
        #region IEvaluatable_Implementation
        public override EvaluationMode EvaluationMode
        {
            get { return EvaluationMode.TargetSurgical; }
        }

        // Overriden for corridor import
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            // Reports nothing without a corridor; otherwise the corridor and each of its raw
            // linear and surface entities, all as added or updated.
            if (TargetCorridor == null)
                yield break;

            yield return new RuleImpactOnTarget(ChangeSetElementState.Added | ChangeSetElementState.Updated, TargetCorridor, false, false);

            //This is done specifically for corridors that are created using the old (twoB) API. Because
            //they are created directly in the core geometry model, their rulesets are considered not completely defined
            //and the framework does not know how to determine the generative unit and the dirty generative unit. As
            //a workaround we define them touching the embedded objects (i.e the corridor components)
            foreach (GeometricEntity corridorElement in TargetCorridor.GetRawLinearEntities())
                yield return new RuleImpactOnTarget(ChangeSetElementState.Added | ChangeSetElementState.Updated, corridorElement, false, false);

            foreach (GeometricEntity corridorSurface in TargetCorridor.GetRawSurfaceEntities())
                yield return new RuleImpactOnTarget(ChangeSetElementState.Added | ChangeSetElementState.Updated, corridorSurface, false, false);
        }

        //-------------------------------------------------------------------------
        private bool IsPointControlChangeIgnored(ObjectChangeInfo changeInfo)
        {
            // A data change on a point control that is disabled is ignored, unless it is the
            // change that disabled it; Evaluate clears ChangedToDisabled after seeing that change.
            var pointControl = changeInfo.EmbeddedObjectChange.CLRObject as PointControl;
            if (pointControl != null)
            {
                if (changeInfo.EmbeddedObjectChange.IsOnApplicationData && !pointControl.Enabled && !pointControl.ChangedToDisabled)
                    return true;
            }

            return false;
        }

        //-------------------------------------------------------------------------
        private bool IsCurveWideningChangeIgnored(ObjectChangeInfo changeInfo)
        {
            // Same filter as for point controls, applied to curve widenings.
            var curveWidening = changeInfo.EmbeddedObjectChange.CLRObject as CurveWidening;
            if (curveWidening != null)
            {
                if (changeInfo.EmbeddedObjectChange.IsOnApplicationData && !curveWidening.Enabled && !curveWidening.ChangedToDisabled)
                    return true;
            }

            return false;
        }
        
        private bool IsTemplateDropChangeIgnored(ObjectChangeInfo changeInfo)
        {
            // Relationship changes inside an embedded template drop are ignored.
            if (changeInfo.EmbeddedObjectChange.CLRObject is TemplateDrop)
            {
                //this case happens when changes are made to a template drop such as what they follow, etc..
                //template drops are written to IRDs so based on changes in templatedrops we cannot have to
                //reevaluate; we will do the evaluating on the objects based on isdirty(touched){getdirtyobjects then evaluate objects in isdirtyarray}. However
                //adding/ deleting/ updating associations to templatedrops we need to reevaluate

                if (changeInfo.EmbeddedObjectChange.IsOnEmbedded)
                {
                    if (changeInfo.EmbeddedObjectChange.EmbeddedObjectChange.IsOnRelationship)
                        return true;
                }
            }

            return false;
        }

        private bool IsLinearEntity2dInPlanChangeIgnored(ObjectChangeInfo changeInfo)
        {
            // Changes to a plan entity's own active 3d entity are ignored.
            LinearEntity2dInPlan le2d = changeInfo.CLRObject as LinearEntity2dInPlan;
            if (le2d != null)
            {
                if (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == le2d.ActiveLinearEntity3d)
                    return true;
            }

            return false;
        }

        //-------------------------------------------------------------------------
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            //If the changeinfo pertains to the target corridor, only some changes have impact
            if (changeInfo.CLRObject == TargetCorridor)
            {
                // For the corridor, only an added settings rule or a change on its settings
                // relationship counts, along with clipping polygon changes and an added
                // relationship to a complex polygon.
                if (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == TargetCorridor.ObjectSettingsRuleDirect)
                {
                    if (changeInfo.EmbeddedObjectChange.IsOnApplicationData && changeInfo.EmbeddedObjectChange.Action == ChangeSetElementState.Added)
                        return true;
                    // The relationship class is matched by name.
                    if (changeInfo.EmbeddedObjectChange.IsOnRelationship && ((IECNamed)changeInfo.EmbeddedObjectChange.RelationshipChangeInfo.RelationClass).Name == "ObjectSettingsRule__ObjectSettings")
                        return true;
                }

                if (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == TargetCorridor.ClippingPolygon)
                    return true;

                // With no relationship info the null-conditional result is null, which is not
                // Added.
                if (changeInfo.RelationshipChangeInfo?.Action == ChangeSetElementState.Added)
                    if (changeInfo.RelationshipChangeInfo?.TargetCLRObject is ComplexPolygon)
                        return true;

                return false;
            }

            if (changeInfo.CLRObject == this)
            {
                // For this rule itself, a change on the base horizontal relationship has no
                // impact, nor do the filtered template drop, point control and curve widening
                // changes; anything else does.
                if (changeInfo.IsOnRelationship && ((IECNamed)changeInfo.RelationshipChangeInfo.RelationClass).Name == "BaseCorridorRule__LinearEntity_Reference")
                    return false;

                if (changeInfo.IsOnEmbedded && (IsTemplateDropChangeIgnored(changeInfo) || IsPointControlChangeIgnored(changeInfo) || IsCurveWideningChangeIgnored(changeInfo)))
                    return false;
            }
            else
            {
                // Data changes on a 3d linear entity other than this rule's base line have no
                // impact.
                if (changeInfo.IsOnApplicationData && changeInfo.CLRObject is LinearEntity3d && ReferenceLinearEntity3d != changeInfo.CLRObject)
                    return false;

                if (IsLinearEntity2dInPlanChangeIgnored(changeInfo))
                    return false;
            }

            // Every change not filtered above triggers evaluation.
            return true;
        }

        //-------------------------------------------------------------------------
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // Without a target corridor the rule, and a proxy horizontal, are no longer needed
            if (TargetCorridor == null)
            {
                // With no corridor, the rule marks itself for deletion, along with a proxy
                // horizontal that exists only to serve it.
                objectSpace.MarkForDeletion(this);
                objectSpace.PersistChanges(this);
                if (IsHorizontalAccessedByProxy)
                {
                    objectSpace.MarkForDeletion(BaseHorizontal);
                    objectSpace.PersistChanges(BaseHorizontal);
                }
                return new RuleEvaluationReport(default(RuleProcessingStatus));
            }

            // Make sure a clipping polygon has its clipping rule
            if (TargetCorridor?.ClippingPolygon != null && TargetCorridor.ClippingPolygon.NumberOfLinearEntities > 0
                && new List<ClipCorridorByComplexPolygonRule>(TargetCorridor.GetRuleReferences<ClipCorridorByComplexPolygonRule>()).Count == 0)
            {
                // A clipping polygon with members but no clip rule gets one created and persisted,
                // provided the model can be reached.
                CivilModel civilModel = TargetCorridor.GeometricSpace?.GeometricModel?.CivilModel;
                if (civilModel != null)
                {
                    ClipCorridorByComplexPolygonRule clipRule = new ClipCorridorByComplexPolygonRule(civilModel, TargetCorridor, TargetCorridor.ClippingPolygon, null, objectSpace);
                    objectSpace.PersistChanges(clipRule);
                }
            }

            // The main evaluation then runs with the change events, which may narrow the rebuilt
            // station range.
            Evaluate(objectSpace, changeEvents);
            return new RuleEvaluationReport(default(RuleProcessingStatus));
        }

        //-------------------------------------------------------------------------
        private void ShowEvaluationErrorMessage()
        {
            // Picks the message keys by rule kind; the help message is the message followed by a
            // colon and the detail text. It is both stored as status 0 on the corridor and sent to
            // the notification output.
            string helpMessage = null;
            string message = null;
            if (this is LinearTemplateRule)
            {
                message = StringLocalizer.Instance.GetLocalizedString("BaseCorridorRule_Error_LinearTemplate");
                helpMessage = string.Format("{0}: {1}", StringLocalizer.Instance.GetLocalizedString("BaseCorridorRule_Error_LinearTemplate"), StringLocalizer.Instance.GetLocalizedString("BaseCorridorRule_Error_NoActiveProfileFor"));
            }
            else
            {
                message = StringLocalizer.Instance.GetLocalizedString("BaseCorridorRule_Error_CorridorTemplate");
                helpMessage = string.Format("{0}: {1}", StringLocalizer.Instance.GetLocalizedString("BaseCorridorRule_Error_CorridorTemplate"), StringLocalizer.Instance.GetLocalizedString("BaseCorridorRule_Error_NoProfileForCorridor"));
            }

            AddObjectStatus("CORRIDOR", ObjectStatusCategory.ObjectStatusCategoryType.Error, 0, TargetCorridor.Name, message, helpMessage);
            NotificationManager.OutputMessage(helpMessage);
        }
            
        // Due to perpendicular corridor development we found a chicken and egg senerio where the corridor needed to be rebuilt inorder to find the active station
        // If the active station is not found then the corridor is not rebuilt because it is forced to reference 
        // the objectmodel which is what triggers a rebuild.
        // This function is added to make sure that the corridor is rebuilt ... The performance impact is 
        // the same as if we did not use special change checking

        public void ForceEvaluate(IObjectTracker objectSpace)
        {
            // Does nothing unless the corridor's flag is set; otherwise touches every drop and
            // point control, and for a corridor rule its key stations, end condition exceptions
            // and secondary alignments, then persists the rule. The private Evaluate clears the
            // flag.
            if (TargetCorridor.ForceEvaluate)
            {
                foreach (CorridorDrop t in TemplateDrops)
                {
                    t.Touch();
                }
                foreach (PointControl t in PointControls)
                {
                    t.Touch();
                }
                if (this is CorridorRule)
                {
                    CorridorRule cr = (CorridorRule)this;

                    foreach(KeyStation keyStation in cr.KeyStations)
                    {
                        keyStation.Touch();
                    }

                    foreach (EndConditionExceptions exception in cr.EndConditionExceptions)
                    {
                        exception.Touch();
                    }

                    foreach (SecondaryAlignment secondaryAlignment in cr.SecondaryAlignments)
                    {
                        secondaryAlignment.Touch();
                    }
                }
                objectSpace.PersistChanges(this);
            }
        }
        
        //-------------------------------------------------------------------------
        protected void Evaluate(IObjectTracker objectSpace)
        {
            // Without change events, the change filtering is skipped and the whole adjusted range
            // is rebuilt.
            Evaluate(objectSpace, null);
        }

        //-------------------------------------------------------------------------
        private void Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            //Clear the FORCE flag so we don't go into an infinite loop
            TargetCorridor.ForceEvaluate = false;

            // Status 0 is the id used for this rule's errors, so the previous run's error is
            // cleared first.
            RemoveObjectStatus(0);
            // Each return below resets the flag, so BaseHorizontal only looks through construction
            // references during an evaluation.
            m_isEvaluating = true;
            
            // Handle imported corridors that cannot be evaluated
            if (BaseHorizontal == null)
            {
                m_isEvaluating = false;
                return;
            }
            // A proxy horizontal whose true base alignment is missing is reported but does not
            // stop evaluation. BaseHorizontal then serves as the fallback.
            if (IsHorizontalAccessedByProxy && TrueBaseHorizontal == BaseHorizontal2d)
            {
                // A proxy horizontal whose source element is gone gets an error chosen by rule
                // kind.
                string message = null;
                string helpMessage = null;
                if (this is LinearTemplateRule)
                {
                    message = StringLocalizer.Instance.GetLocalizedString("LinearTemplate_Error_ControllingMisavanMissing");
                    helpMessage = StringLocalizer.Instance.GetLocalizedString("LinearTemplate_Error_RestoreContollingMisavan");
                }
                else
                {
                    message = StringLocalizer.Instance.GetLocalizedString("Corridor_Error_ControllingMisavanMissing");
                    helpMessage = StringLocalizer.Instance.GetLocalizedString("Corridor_Error_RestoreContollingMisavan");
                }


                AddObjectStatus("CORRIDOR", ObjectStatusCategory.ObjectStatusCategoryType.Error, 0, TargetCorridor.Name, message, helpMessage);
                NotificationManager.OutputMessage(helpMessage);
            }


            // A 2d horizontal cannot be evaluated without a vertical: the error is reported and
            // the rule persisted so the status is stored.
            if (Has2dHorizontal && Vertical == null)
            {
                ShowEvaluationErrorMessage();
                objectSpace.PersistChanges(this);
                m_isEvaluating = false;
                return;
            }

            // Example: for a corridor from 0 to 1000 the scan starts with start 1000 and end 0; a
            // changed drop from 200 to 300 then narrows it to 200 and 300.
            double startStationToUse = AdjustedStopStation; // switch because we are tracking upper and lower while we enumerate for changes
            double ednStationToUse = AdjustedStartStation;

            if (changeEvents != null)
            {
                // ignoreChanges records that some event concerns the corridor; ignoreTheseItems
                // stays true only when every event concerns the corridor and none adds a settings
                // rule or settings relationship.
                bool ignoreChanges = false;
                bool ignoreTheseItems = true;
                
                foreach (ObjectChangeInfo changeInfo in changeEvents)
                {
                    if (changeInfo.CLRObject == TargetCorridor)
                    {
                        ignoreChanges = true;

                        if (changeInfo.IsOnEmbedded 
                            && changeInfo.EmbeddedObjectChange.ObjectType == typeof(ObjectSettingsRule))
                        {
                            // Adding settings data or a settings relationship needs a full
                            // evaluation.
                            if (changeInfo.EmbeddedObjectChange.IsOnApplicationData && changeInfo.EmbeddedObjectChange.Action == ChangeSetElementState.Added)
                                ignoreTheseItems = false;
                            else if (changeInfo.EmbeddedObjectChange.IsOnRelationship 
                                && changeInfo.EmbeddedObjectChange.RelationshipChangeInfo.TargetType == typeof(ObjectSettings)
                                && changeInfo.EmbeddedObjectChange.RelationshipChangeInfo.Action == ChangeSetElementState.Added)
                                ignoreTheseItems = false;
                        }
                    }
                    else
                    {
                        // Any event that is not about the corridor requires evaluation.
                        ignoreTheseItems = false;
                        
                        // Update the boundaries of the corridor rule to agree with the base elements
                        if (changeInfo.IsOnRelationship && changeInfo.ObjectType == typeof(CorridorRule))
                        {
                            // An added or updated relationship reported exactly as a CorridorRule
                            // widens the window to the element's adjusted stations; a key station
                            // sets both ends to its single station, overwriting earlier values.
                            if (changeInfo.RelationshipChangeInfo.Action == ChangeSetElementState.Added ||
                                changeInfo.RelationshipChangeInfo.Action == ChangeSetElementState.Updated)
                            {
                                object templateDrop = changeInfo.RelationshipChangeInfo.TargetCLRObject;
                                BaseCorridorElement element = templateDrop as BaseCorridorElement;
                                if (element != null)
                                {
                                    if (element.AdjustedStartStation < startStationToUse)
                                        startStationToUse = element.AdjustedStartStation;
                                    if (element.AdjustedStopStation > ednStationToUse)
                                        ednStationToUse = element.AdjustedStopStation;
                                }
                                else
                                {
                                    KeyStation ks = templateDrop as KeyStation;
                                    if (ks != null)
                                    {
                                        startStationToUse = ks.AdjustedStation;
                                        ednStationToUse = ks.AdjustedStation;
                                    }
                                }
                            }
                        }
                        else if (changeInfo.IsOnEmbedded)
                        {
                            // A data change on a point control or curve widening clears
                            // ChangedToDisabled, so later changes on a disabled item are filtered
                            // by HasImpact.
                            if ((changeInfo.ObjectType == typeof(CorridorRule) || changeInfo.ObjectType == typeof(LinearTemplateRule) )
                                && changeInfo.EmbeddedObjectChange.IsOnApplicationData)
                            {
                                //We fact check that a changeEvent for disabled pointcontrol exists and if
                                //its supposed to be disabled
                                if (changeInfo.EmbeddedObjectChange.ObjectType == typeof(PointControl))
                                {
                                    PointControl pc = (PointControl)changeInfo.EmbeddedObjectChange.CLRObject;
                                    
                                    pc.ChangedToDisabled = false;
                                }
                                else if (changeInfo.EmbeddedObjectChange.ObjectType == typeof(CurveWidening))
                                {
                                    CurveWidening cw = (CurveWidening)changeInfo.EmbeddedObjectChange.CLRObject;
                                    
                                    cw.ChangedToDisabled = false;
                                }
                            }
                        }
                    }
                }
                // When only corridor-level changes arrived, the corridor is touched and persisted
                // without a rebuild.
                if (ignoreChanges && ignoreTheseItems)
                {
                    TargetCorridor.Touch();
                    objectSpace.PersistChanges(TargetCorridor);
                    m_isEvaluating = false;
                    return;
                }
            }

            // SendFeature sets BoundarySet when a boundary arrives; it is checked after the
            // evaluation to clear stale boundaries.
            TargetCorridor.BoundarySet = false;

            TargetCorridor.Touch();

            // The plan space key is passed to RDManager only when some template drop asks for the
            // current plan space.
            bool useCurrentPlanSpace = false;
            foreach (CorridorDrop corridorDrop in TemplateDropList)
            {
                if (corridorDrop is TemplateDrop)
                {
                    if (((TemplateDrop)corridorDrop).UseCurrentPlanSpace)
                    {
                        useCurrentPlanSpace = true;
                        break;
                    }
                }
            }

            ObjectKey planSpaceKey = null;
            if (useCurrentPlanSpace)
            {
                PlanSpace ps = TargetCorridor.GeometricSpace.GeometricModel.PlanSpace;
                if (ps != null)
                    planSpaceKey = objectSpace.GetObjectKey(ps);
            }
            
            // The subclass's XML is stored on the corridor and given to RDManager to build the
            // active corridor.
            TargetCorridor.XmlFragment = GetXml(objectSpace);
            ActiveCorridor ac = RDManager.Instance.GetActiveCorridor(objectSpace.ObjectSpace_TempDoNotUse, planSpaceKey, TargetCorridor.XmlFragment);

            // A window the scan did not narrow, or an active corridor with no earlier results,
            // falls back to the full adjusted range. Example: with no element changes the start
            // stays at AdjustedStopStation and is reset.
            if (startStationToUse >= AdjustedStopStation || !ac.HasResults)
            {
                startStationToUse = AdjustedStartStation;
            }
            if (ednStationToUse <= AdjustedStartStation || !ac.HasResults)
            {
                ednStationToUse = AdjustedStopStation;
            }
            // Drops that overlap the window are touched.
            foreach (CorridorDrop cd in TemplateDropList)
            {
                if (startStationToUse <= cd.AdjustedStopStation && ednStationToUse >= cd.AdjustedStartStation)
                    cd.Touch();
            }

            // The window is split into the intervals where the base horizontal has geometry.
            List<Helpers.StartEnd> infix = GetStartEndDistancesAlongLinearEntity(this.BaseHorizontal, startStationToUse, ednStationToUse);

            bool firstReference = true;
            bool fullRange = true;
            // A partial window clears both flags, so every interval is evaluated as part of a
            // partial rebuild.
            if (startStationToUse != AdjustedStartStation || ednStationToUse != AdjustedStopStation)
            {
                firstReference = false;
                fullRange = false;
            }
            bool lastReference = false;

            int indexForEval = 0;
            
            // StartEvaluation here and EndEvaluation below bracket every feature callback.
            TargetCorridor.StartEvaluation();

            // Display settings are copied before evaluation because SendFeature and
            // SendSurfaceFeature read them while the active corridor runs.
            if (this.TargetCorridor.CorridorRule != null)
            {
                CorridorObjectSettings tcSettings = TargetCorridor.CorridorRule.Settings;
                if (tcSettings != null)
                {
                    TopMeshDisplayed = tcSettings.TopMeshDisplay;
                    if (tcSettings.TopMeshObjectSettings != null)
                        TopMeshStyle = tcSettings.TopMeshObjectSettings.Name;
                    BottomMeshDisplayed = tcSettings.BottomMeshDisplay;
                    if (tcSettings.BottomMeshObjectSettings != null)
                        BottomMeshStyle = tcSettings.BottomMeshObjectSettings.Name;
                    ComponentsDisplayed = tcSettings.ComponentsDisplay;
                    LinearFeaturesDisplayed = tcSettings.LinearFeaturesDisplay;
                    NullFeaturesDisplayed = tcSettings.IncludeNullPointLinearFeaturesDisplay;
                }
            }
            else if (this is LinearTemplateRule)
            {
                LinearTemplateObjectSettings tlSettings = ((LinearTemplateRule)this).Settings;
                if (tlSettings != null)
                {
                    TopMeshDisplayed = tlSettings.TopMeshDisplay;
                    if (tlSettings.TopMeshObjectSettings != null)
                        TopMeshStyle = tlSettings.TopMeshObjectSettings.Name;
                    BottomMeshDisplayed = tlSettings.BottomMeshDisplay;
                    if (tlSettings.BottomMeshObjectSettings != null)
                        BottomMeshStyle = tlSettings.BottomMeshObjectSettings.Name;
                    ComponentsDisplayed = tlSettings.ComponentsDisplay;
                    LinearFeaturesDisplayed = tlSettings.LinearFeaturesDisplay;
                    NullFeaturesDisplayed = tlSettings.IncludeNullPointLinearFeaturesDisplay;
                }

                // A linear template on a plan entity also passes that entity's active point
                // collection.
                LinearEntity2dInPlan le2d = BaseHorizontal as LinearEntity2dInPlan;

                if(le2d != null)
                    ac.SetActiveLinearPointCollection(le2d.ActiveLinearPointCollection);
            }

            // These maxima are carried by reference through every interval.
            double leftOffset = 0;
            double rightOffset = 0;
            double height = 0;
            double lowestProfile = 0;

            foreach (Helpers.StartEnd startEnd in infix)
            {
                // Example: with three intervals over the full range, the first call has
                // firstReference true and only the third has lastReference true.
                indexForEval++;
                if (indexForEval == infix.Count)
                    lastReference = true;

                // Features computed by the active corridor come back through SendFeature and
                // SendSurfaceFeature.
                RoadwayDesignerDelegateWrapper catcher = new RoadwayDesignerDelegateWrapper(SendFeature, SendSurfaceFeature);

                ac.Evaluate(startEnd.Start, startEnd.End, catcher, firstReference, fullRange, lastReference, ref leftOffset, ref rightOffset, ref height, ref lowestProfile);
                firstReference = false;
            }

            TargetCorridor.MaximumLeftOffset = leftOffset;
            TargetCorridor.MaximumRightOffset = rightOffset;
            TargetCorridor.MaximumTemplateHeight = height;
            TargetCorridor.TemplateLowestProfile = lowestProfile;

            // No boundary arrived during this run, so any earlier boundaries are cleared.
            if (!TargetCorridor.BoundarySet)
            {
                TargetCorridor.ExteriorBoundary3d = null;
                TargetCorridor.ExpandedExteriorBoundary3d = null;
            }


            TargetCorridor.EndEvaluation(objectSpace);

            // Releases the active corridor, then persists the rule and the corridor and ends the
            // evaluating state.
            ac.Release();
            objectSpace.PersistChanges(this);
            objectSpace.PersistChanges(TargetCorridor);
            m_isEvaluating = false;
        }

        //-------------------------------------------------------------------------
        #region SAVE_OPEN
        internal virtual void CreateCopyContextReferencesInternal(IObjectSpace objectSpace, CivilModel targetCivilModel, ContextMapping copiedMapping)
        {
            // Forwards the copy mapping to every corridor element in GetBaseCorridorElements
            // order.
            foreach (BaseCorridorElement corridorEle in GetBaseCorridorElements())
            {
                corridorEle.CreateCopyContextReferencesInternal(objectSpace, targetCivilModel, copiedMapping);
            }
        }
        #endregion SAVE_OPEN

    //-------------------------------------------------------------------------
    private void SetSettings(IObjectTracker objectSpace)
        {
            // Chooses global corridor settings from the corridor rule's settings, the linear
            // template's settings, or fixed values, and pushes them to RDManager. When settings
            // exist, symbology templates from those settings are attached to the corridor and its
            // elements.
            IECInstance lengthFormatSettings = FormatSettingsManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"].GetSettings();
            double lengthOfDegreeOfCurveUnitConversionInForm = lengthFormatSettings["DegreeOfCurveLength"].DoubleValue;

            if (this.TargetCorridor.CorridorRule != null && TargetCorridor.CorridorRule.Settings != null)
            {
                CorridorObjectSettings settings = TargetCorridor.CorridorRule.Settings;
                // The interval multiplier is truncated to an int.
                RDManager.Instance.SetGlobalCorridorSettings((int)settings.TemplateDropIntervalMultiplier,
                                                             settings.HorizontalCardinalPointsDisplay,
                                                             settings.VerticalCardinalPointsDisplay,
                                                             settings.ExternalControlPoints,
                                                             settings.DensifyHorizontal,
                                                             settings.DensifyVertical,
                                                             Helpers.DefaultCurveStroking,
                                                             Helpers.DefaultProfileStroking,
                                                             Helpers.DefaultStationLock,
                                                             true,
                                                             true,
                                                             lengthOfDegreeOfCurveUnitConversionInForm,
                                                             settings.EnablePerpendicularTemplateDrops);

                SymbologyProxy sp = SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, this.TargetCorridor);
                sp.AttachTemplate(settings.CorridorElementTemplatePath);

                foreach (CorridorDrop corridorDrop in TemplateDrops)
                {
                    sp = SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, corridorDrop);
                    // A drop whose start and stop are exactly equal gets the single-station
                    // template; transitions get the transition template.
                    if (corridorDrop is TemplateDrop)
                    {
                        double start = ((TemplateDrop)corridorDrop).StartStation;
                        if (!start.Equals(((TemplateDrop)corridorDrop).StopStation))
                        {
                            sp.AttachTemplate(settings.TemplateDropElementTemplatePath);
                        }
                        else
                        {
                            sp.AttachTemplate(settings.SingleStationDropElementTemplatePath);
                        }
                    }
                    else
                    {
                        sp.AttachTemplate(settings.TransitionElementTemplatePath);
                    }
                }

                foreach (PointControl pointControl in PointControls)
                {
                    sp = SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, pointControl);
                    sp.AttachTemplate(settings.PointControlElementTemplatePath);
                }

                // Only a corridor rule has end condition exceptions, key stations and secondary
                // alignments to style.
                CorridorRule cr = this as CorridorRule;
                if (cr != null)
                {
                    foreach (EndConditionExceptions exception in cr.EndConditionExceptions)
                    {
                        sp = SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, exception);
                        sp.AttachTemplate(settings.EndConditionExceptionElementTemplatePath);
                    }

                    foreach (KeyStation keyStation in cr.KeyStations)
                    {
                        sp = SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, keyStation);
                        sp.AttachTemplate(settings.KeyStationElementTemplatePath);
                    }

                    foreach (SecondaryAlignment secondaryAlignment in cr.SecondaryAlignments)
                    {
                        sp = SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, secondaryAlignment);
                        sp.AttachTemplate(settings.SecondaryAlignmentElementTemplatePath);
                    }
                }
            }
            else if (this.TargetCorridor.ApplyTemplateRule != null && TargetCorridor.ApplyTemplateRule.Settings != null)
            {
                LinearTemplateObjectSettings settings = TargetCorridor.ApplyTemplateRule.Settings;
                // Linear template settings supply only the external control points and
                // perpendicular options; the rest are fixed.
                RDManager.Instance.SetGlobalCorridorSettings(
                    1,
                    true,
                    true,
                    settings.ExternalControlPoints,
                    false,
                    false,
                    Helpers.DefaultCurveStroking,
                    Helpers.DefaultProfileStroking,
                    Helpers.DefaultStationLock,
                    true,
                    true,
                    lengthOfDegreeOfCurveUnitConversionInForm, settings.EnablePerpendicularTemplateDrops);

                // Every drop gets the same template here; single-station drops are not told apart.
                SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, this.TargetCorridor).AttachTemplate(settings.CorridorElementTemplatePath);

                foreach (CorridorDrop corridorDrop in TemplateDrops)
                {
                    SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, corridorDrop).AttachTemplate(settings.TemplateDropElementTemplatePath);
                }

                foreach (PointControl pointControl in PointControls)
                {
                    SymbologyProxyProvider.GetOrAttachObjectsSymbologyProxy(objectSpace, pointControl).AttachTemplate(settings.PointControlElementTemplatePath);
                }
            }
            else if (this.TargetCorridor.CorridorRule != null)
            {
                // Without settings objects, fixed values are used according to which rule the
                // corridor has.
                RDManager.Instance.SetGlobalCorridorSettings(1,
                                                             true,
                                                             false,
                                                             true,
                                                             true,
                                                             false,
                                                             Helpers.DefaultCurveStroking,
                                                             Helpers.DefaultProfileStroking,
                                                             true,
                                                             true,
                                                             true,
                                                             lengthOfDegreeOfCurveUnitConversionInForm,
                                                             false);
            }
            else if (this.TargetCorridor.ApplyTemplateRule != null)
            {
                RDManager.Instance.SetGlobalCorridorSettings(1,
                                                             false,
                                                             false,
                                                             false,
                                                             true,
                                                             false,
                                                             Helpers.DefaultCurveStroking,
                                                             Helpers.DefaultProfileStroking,
                                                             true,
                                                             true,
                                                             true,
                                                             lengthOfDegreeOfCurveUnitConversionInForm,
                                                             false);
            }
            else
            {
                // With neither rule on the corridor, both stroking values are zero.
                RDManager.Instance.SetGlobalCorridorSettings(1,
                                                             true,
                                                             true,
                                                             false,
                                                             false,
                                                             false,
                                                             0,
                                                             0,
                                                             true,
                                                             true,
                                                             true,
                                                             lengthOfDegreeOfCurveUnitConversionInForm,
                                                             false);

            }
        }

        //-------------------------------------------------------------------------
        private void MergeBoundaries(ref List<LinearEntity3d> boundaries, LinearEntity3d newBoundary3d)
        {
            // Replaces the boundary list with the union of the new boundary with each existing
            // one. An empty list just takes the new boundary. Each pair is unioned on its own, so
            // results from different existing boundaries are not merged with one another, and a
            // pair whose union is empty contributes nothing.
            if (boundaries.Count == 0)
            {
                //Trivial case, the LinearEntity3d becomes the new boundary
                boundaries.Add(newBoundary3d);
                return;
            }

            List<LinearEntity3d> newBoundaries = new List<LinearEntity3d>();
            foreach (LinearEntity3d leBoundary3d in boundaries)
            {
                // Both outlines are stroked into vertices before the polygon union.
                LinearPointCollection lpNew = newBoundary3d.BaseGeometry.StrokeByChord(0.0);
                LinearPointCollection lpOld = leBoundary3d.BaseGeometry.StrokeByChord(0.0);

                DPoint3d[] newPoints = lpNew.GetVertices();
                DPoint3d[] oldPoints = lpOld.GetVertices();

                DPoint3d[][] unionShapePoints = Helper.ShapesUnion(newPoints, oldPoints);
                if (unionShapePoints != null && unionShapePoints.Length != 0)
                {
                    foreach (DPoint3d[] shapePoints in unionShapePoints)
                    {
                        LinearEntity3d shape = LinearEntity3d.Create(new ClosedLineString(shapePoints), true);
                        newBoundaries.Add(shape);
                    }
                }
            }

            // The caller's list reference is replaced.
            boundaries = newBoundaries;
        }

        //--------------------------------------------------------------------------
        private static readonly double LINEAR_EQUALS_TOL = 0.000000001;

        //--------------------------------------------------------------------------
        public void SendFeature(string name, string style, LinearElement linearElement, int type, TemplatePropertiesLinear3D templateProperties)
        {
            // Maps the numeric type code to a feature type; codes not listed keep Top.
            Corridor.CorridorFeatureType corridorFeatureType = Corridor.CorridorFeatureType.Top;

            if (type == 6)
                corridorFeatureType = Corridor.CorridorFeatureType.Contour;
            else if (type == 5)
            {
                corridorFeatureType = Corridor.CorridorFeatureType.Transverse;
                //Transverse lines bearing the station are stored with the station value, we need to convert it to a
                //string
                double stationValue = 0;
                // A station name is converted to station text using the 2d horizontal's
                // stationing; non-numeric names are kept.
                if(double.TryParse(name, out stationValue))
                    name = Helpers.ConvertStationing(BaseHorizontal2d as LinearEntity2dInPlan, stationValue, true);
            }
            else if (type == 8)
                corridorFeatureType = Corridor.CorridorFeatureType.Null;
            else if (type == 7)
                corridorFeatureType = Corridor.CorridorFeatureType.ExpandedBoundary;
            else if (type == 4)
                corridorFeatureType = Corridor.CorridorFeatureType.Boundary;
            else if (type == 3)
                corridorFeatureType = Corridor.CorridorFeatureType.TopAndBottom;
            else if (type == 2)
                corridorFeatureType = Corridor.CorridorFeatureType.Bottom;
            else if (type == 1)
                corridorFeatureType = Corridor.CorridorFeatureType.Top;

            // Code 0 is checked separately after the chain.
            if (type == 0)
                corridorFeatureType = Corridor.CorridorFeatureType.Subsurface;

            // An open line string is closed first. An existing boundary entity is reused and only
            // reassigned when the geometry differs beyond the tolerance; otherwise a new internal
            // construction entity is created through the 3d space factory.
            if (corridorFeatureType == Corridor.CorridorFeatureType.Boundary)
            {
                if (linearElement is LineString3d)
                    linearElement = new ClosedLineString3d(((LineString3d)linearElement).GetVertices());

                if (TargetCorridor.ExteriorBoundary3d != null)
                {
                    if (!linearElement.Equals(TargetCorridor.ExteriorBoundary3d.BaseGeometry, LINEAR_EQUALS_TOL))
                        TargetCorridor.ExteriorBoundary3d.AssignGeometry(linearElement);
                }
                else
                {
                    LinearEntity3d leTarget3d = TargetCorridor.GeometricSpace.GeometricModel.ThreeDSpace.GetFeaturizedLinearEntity3dFactory().CreateLinearEntity3d(linearElement);
                    leTarget3d.GeometryClass = GeometryClass.InternalConstruction;

                    TargetCorridor.ExteriorBoundary3d = leTarget3d;
                }

                // Tells Evaluate that a boundary arrived in this run.
                TargetCorridor.BoundarySet = true;
            }
            else if (corridorFeatureType == Corridor.CorridorFeatureType.ExpandedBoundary)
            {
                // Handled like the boundary, but BoundarySet is left unchanged.
                if (linearElement is LineString3d)
                    linearElement = new ClosedLineString3d(((LineString3d)linearElement).GetVertices());

                if (TargetCorridor.ExpandedExteriorBoundary3d != null)
                {
                    if (!linearElement.Equals(TargetCorridor.ExpandedExteriorBoundary3d.BaseGeometry, LINEAR_EQUALS_TOL))
                        TargetCorridor.ExpandedExteriorBoundary3d.AssignGeometry(linearElement);
                }
                else
                {
                    LinearEntity3d leTarget3d = TargetCorridor.GeometricSpace.GeometricModel.ThreeDSpace.GetFeaturizedLinearEntity3dFactory().CreateLinearEntity3d(linearElement);
                    leTarget3d.GeometryClass = GeometryClass.InternalConstruction;

                    TargetCorridor.ExpandedExteriorBoundary3d = leTarget3d;
                }
            }
            else if (corridorFeatureType == Corridor.CorridorFeatureType.Contour)
            {
                //Done on purpose as the only geometry class specified on settings is the normal one
                GeometryClass contourGC = GeometryClass.Normal;
                // Contours are stored with the Normal class whatever the display settings say.
                TargetCorridor.SetLinearEntity3d(name, style, corridorFeatureType, linearElement, contourGC, templateProperties);             
            }        
            else
            {
                // Null features become Construction when NullFeaturesDisplayed is false, others
                // when LinearFeaturesDisplayed is false; rules that are neither a corridor rule
                // nor a linear template keep Normal.
                GeometryClass le3dgc = GeometryClass.Normal;
                if (corridorFeatureType == Corridor.CorridorFeatureType.Null)
                {
                    if (this is CorridorRule)
                    {
                        if (!NullFeaturesDisplayed)
                            le3dgc = GeometryClass.Construction;
                    }
                    else if (this is LinearTemplateRule)
                    {
                        if (!NullFeaturesDisplayed)
                            le3dgc = GeometryClass.Construction;
                    }
                }
                else
                {
                    if (this is CorridorRule)
                    {
                        if (!LinearFeaturesDisplayed)
                            le3dgc = GeometryClass.Construction;
                    }
                    else if (this is LinearTemplateRule)
                    {
                        if (!LinearFeaturesDisplayed)
                            le3dgc = GeometryClass.Construction;
                    }
                }

                TargetCorridor.SetLinearEntity3d(name, style, corridorFeatureType, linearElement, le3dgc, templateProperties);
            }
        }
        
        //-------------------------------------------------------------------------
        public void SendSurfaceFeature(string name, string style, string description, string startStation, string endStation,
                                       TemplatePropertiesMesh templateProperties,
                                       MeshElement surfaceHolder, int type)
        {
            // A corridor rule turns a hidden top mesh (type 4) into type 6, drops a hidden bottom
            // mesh (type 5), applies style overrides, and drops other meshes when components are
            // hidden except types 7 and 8. A linear template does the same but applies the
            // components flag to every other type. Other rule kinds pass features unchanged.
            if (this is CorridorRule)
            {
                if (type == 4)
                {
                    if (!TopMeshDisplayed)
                        type = 6;

                    if (TopMeshStyle != "")
                        style = TopMeshStyle;
                }
                else if (type == 5)
                {
                    if (!BottomMeshDisplayed)
                        return;

                    if (BottomMeshStyle != "")
                        style = BottomMeshStyle;
                }
                else if (type != 7 && type != 8 && !ComponentsDisplayed)
                    return;
            }
            else if (this is LinearTemplateRule)
            {
                if (type == 4)
                {
                    if (!TopMeshDisplayed)
                        type = 6;

                    if (TopMeshStyle != "")
                        style = TopMeshStyle;
                }
                else if (type == 5)
                {
                    if (!BottomMeshDisplayed)
                        return;

                    if (BottomMeshStyle != "")
                        style = BottomMeshStyle;
                }
                else if (!ComponentsDisplayed)
                    return;
            }

            TargetCorridor.SetSurfaceEntity(name, style, description, startStation, endStation, templateProperties, surfaceHolder, type);
        }

        // SendFeature callbacks get fired on a different thread. The ILinearEntity3dFactory used by the Corridor is causing an issue when creating a LinearEntity3d on the wrong thread via CreateLinearEntity3d().
        // So instead of using TargetCorridor's factory to create the Linear3d, we use the factory from the GeometryModel's 3dSpace since it doesn't suffer from this issue and then it is assigned to TargetCorridor.ExteriorBoundary3d.
        LinearEntity3d ILinearEntity3dFactory.CreateLinearEntity3d(LinearElement element)
        {
            // Creates 3d entities through the plain factory of the geometric model's 3d space.
            return this.TargetCorridor.GeometricSpace.GeometricModel.ThreeDSpace.GetLinearEntity3dFactory().CreateLinearEntity3d(element, true, true);
        }

        #region REPAIR
        //--------------------------------------------------------------------------
        protected override ReparationStatus Repair()
        {
            // Only an Impossible result from the base is passed on; every other result is reported
            // as None.
            ReparationStatus reparationStatus = base.Repair();

            if (reparationStatus == ReparationStatus.Impossible)
                return reparationStatus;
            return ReparationStatus.None;
        }
        #endregion REPAIR
        #endregion IEvaluatable_Implementation
    }
}
