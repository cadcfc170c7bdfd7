/*
 * Represents a corridor drop that applies a template along a horizontal reference between a start
 * station and a stop station, keeping the template in an object holder. Setting new template XML
 * through SetTemplateValue also pushes it into a Transition drop directly before or after this one
 * in the corridor rule's drop list, when their stations meet exactly. GetXml writes the drop, its
 * stations, its identity and its template as a TemplateDrop element. ConstructTemplateDropGeometry
 * walks the template's points outward from each origin point, one pass of children at a time, and
 * builds an offset rule for each point that qualifies.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using System.Xml;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public sealed class TemplateDrop : CorridorDrop
    {
        /// <summary>
        /// The main constructor applies this tag to the drop's partial horizontal rule.
        /// </summary>
        public static readonly Guid TAG_TemplateDropBaseLineRule = new Guid("{80778E66-0EFD-4f45-A6F4-B85C3630AD70}");

        #region Constructor
        private TemplateDrop()
            : base(false)
        {
        }
        #endregion

        #region Factory
        /// <summary>
        /// Builds a drop through the private constructor, without a civil model, corridor or
        /// template.
        /// </summary>
        internal static TemplateDrop Create()
        {
            return new TemplateDrop();
        }

        #region Constructor

        /// <summary>
        /// Passes the corridor's geometric space to the base and stores the template in the holder.
        /// It then tags the partial horizontal rule and looks up object settings for the template's
        /// feature names. A null template skips the lookups.
        /// </summary>
        internal TemplateDrop(CivilModel civilModel, Corridor corridor, BaseCorridorRule corridorRule, LinearEntity horizontalReference,
            DistanceDefinition distanceDefintion, DistanceEntry interval, Template template, IObjectTracker objectSpace, string description) :
            base(civilModel, corridor.GeometricSpace, horizontalReference, distanceDefintion, interval, description)
        {
            // Template reads this back with an as-cast, so a null or non-Template reference makes
            // Template return null.
            m_templateHolder.ObjectReference = template;
            this.PartialHorizontalRule.SetTag(TAG_TemplateDropBaseLineRule);

            // Object settings for all the features.
            if (template != null)
            {
                // Looks up object settings by name for every linear feature, then every surface
                // feature, that the template defines. Each lookup uses the given object tracker
                // and the civil model reached through the corridor's geometric space.
                foreach (string name in template.LinearFeatureDefinitions)
                {
                    ContentManagementModel.ObjectSettings settings;
                    ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName(objectSpace, corridor.GeometricSpace.GeometricModel.CivilModel, name, out settings);
                }

                foreach (string name in template.SurfaceFeatureDefinitions)
                {
                    ContentManagementModel.ObjectSettings settings;
                    ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName(objectSpace, corridor.GeometricSpace.GeometricModel.CivilModel, name, out settings);
                }
            }
        }
        #endregion
        #endregion

        #region Private
        private double m_minimumStartTransition;
        private double m_minimumStopTransition;
        private bool m_templateEdited;
        private bool m_useCurrentPlanSpace;
        private IObjectHolder m_templateHolder = new ObjectHolder();
        private IObjectHolder m_civilObjectHolder = new ObjectHolder();
        private System.Collections.IList m_offsetRulesList = new System.Collections.ArrayList();
        #endregion

        #region Public Properties
        public double MinimumStartTransition
        {
            get { return m_minimumStartTransition; }
            set { m_minimumStartTransition = value; }
        }
        public double MinimumStopTransition
        {
            get { return m_minimumStopTransition; }
            set { m_minimumStopTransition = value; }
        }

        public bool TemplateEdited
        {
            get { return m_templateEdited; }
            set { m_templateEdited = value; }
        }

        public bool UseCurrentPlanSpace
        {
            get { return m_useCurrentPlanSpace; }
            set { m_useCurrentPlanSpace = value; }
        }

        public Template Template
        {
            get { return m_templateHolder.ObjectReference as Template; }
        }

        /// <summary>
        /// Does nothing when the new XML equals the current value. Otherwise it updates the
        /// template, then copies the same XML into neighbouring transitions only where they abut
        /// this drop. A previous transition whose StopStation equals this StartStation gets it as
        /// its StopTemplate, and a next transition whose StartStation equals this StopStation gets
        /// it as its StartTemplate; each updated transition is rebuilt. For example, a transition
        /// from 100 to 200 followed by this drop starting at 200 is updated, but one ending at 190
        /// is not, because stations are compared for exact equality.
        /// </summary>
        public void SetTemplateValue(string xmlFragment)
        {
            if (this.Template.Value != xmlFragment)
            {
                this.Template.SetValue(xmlFragment);

                Transition prevTransition = this.GetPrevTransition();
                if (prevTransition != null)
                {
                    if (prevTransition.StopStation == this.StartStation)
                    {
                        prevTransition.StopTemplate.SetValue(xmlFragment);
                        prevTransition.Rebuild();
                    }
                }

                Transition nextTransition = this.GetNextTransition();
                if (nextTransition != null)
                {
                    if (nextTransition.StartStation == this.StopStation)
                    {
                        nextTransition.StartTemplate.SetValue(xmlFragment);
                        nextTransition.Rebuild();
                    }
                }
            }
        }

        /// <summary>
        /// Walks the corridor rule's drops in order, remembering the previous one, and returns it
        /// only when it is a Transition and the current item is this drop. With drops [A, T, this]
        /// it returns T. With [T, A, this], with this drop first, or with no corridor rule, it
        /// returns null.
        /// </summary>
        private Transition GetPrevTransition()
        {
            CorridorDrop prevTemplateDrop = null;
            if (this.CorridorRule != null)
            {
                foreach (CorridorDrop templateDrop in this.CorridorRule.TemplateDrops)
                {
                    if (templateDrop == this && prevTemplateDrop is Transition)
                    {
                        return prevTemplateDrop as Transition;
                    }

                    prevTemplateDrop = templateDrop;
                }
            }

            return null;
        }

        /// <summary>
        /// Same walk, but it returns the drop immediately after this one when that drop is a
        /// Transition. [this, T, A] gives T, while [this, A, T] or this drop being last gives null.
        /// </summary>
        private Transition GetNextTransition()
        {
            CorridorDrop prevTemplateDrop = null;
            if (this.CorridorRule != null)
            {
                foreach (CorridorDrop templateDrop in this.CorridorRule.TemplateDrops)
                {
                    if (prevTemplateDrop != null && prevTemplateDrop == this && templateDrop is Transition)
                    {
                        return templateDrop as Transition;
                    }

                    prevTemplateDrop = templateDrop;
                }
            }

            return null;
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Appends nothing when there is no template or its value is empty. Otherwise it adds a
        /// TemplateDrop element to parentNode, carrying interval and description attributes,
        /// optional StartStation and StopStation children, optional oid and templateLibrary
        /// attributes, and a Template child.
        /// </summary>
        internal override void GetXml(XmlDocument irdDocument, XmlNode parentNode)
        {
            if (this.Template != null && !string.IsNullOrEmpty(this.Template.Value))
            {
                XmlElement templateDropEle = irdDocument.CreateElement("TemplateDrop");
                parentNode.AppendChild(templateDropEle);

                // Set the interval - only corridors have intervals
                if (this.BaseCorridorRule is CorridorRule)
                {
                    // Numbers are written with the invariant culture, so the decimal separator is
                    // a point whatever the machine's locale.
                    templateDropEle.SetAttribute("interval", this.Interval.ToString(System.Globalization.CultureInfo.InvariantCulture));
                }
                else
                {
                    // This set as 0 in XIN files today. I am just getting the value out of the element as a double.
                    double interval = Helpers.DefaultLinearStroking;
                    // For rules other than CorridorRule, the interval starts at
                    // Helpers.DefaultLinearStroking. It is replaced by the linear stroking of the
                    // base horizontal's active 3D rule when the base horizontal is a
                    // LinearEntity2dInPlan that has one.
                    LinearEntity2dInPlan entity2d = this.BaseHorizontal as LinearEntity2dInPlan;
                    if (entity2d != null && entity2d.CurrentActive3dRule != null)
                    {
                        interval = entity2d.CurrentActive3dRule.LinearStroking;
                    }
                    templateDropEle.SetAttribute("interval", interval.ToString(System.Globalization.CultureInfo.InvariantCulture));
                }

                templateDropEle.SetAttribute("description", this.Description);

                // Both station elements are written only when there is a base horizontal, which
                // SetStationEle receives along with each station.
                if (this.BaseHorizontal != null)
                {
                    XmlElement startStationEle = irdDocument.CreateElement("StartStation");
                    templateDropEle.AppendChild(startStationEle);
                    BaseCorridorRule.SetStationEle(startStationEle, this.BaseHorizontal, this.StartStation);

                    XmlElement endStationEle = irdDocument.CreateElement("StopStation");
                    templateDropEle.AppendChild(endStationEle);
                    BaseCorridorRule.SetStationEle(endStationEle, this.BaseHorizontal, this.StopStation);
                }

                // The oid attribute is written only when the sync id's text is non-empty and the
                // id does not equal SyncId.Empty.
                if (SyncId.ToString().Length > 0 && !SyncId.Equals(SyncId.Empty))
                {
                    templateDropEle.SetAttribute("oid", SyncId.ToString());
                }

                if (this.Template != null && !string.IsNullOrEmpty(this.Template.LibraryPath))
                {
                    templateDropEle.SetAttribute("templateLibrary", this.Template.LibraryPath);
                }

                if (this.Template != null && !string.IsNullOrEmpty(this.Template.Value))
                {
                    XmlElement eleTemplate = irdDocument.CreateElement("Template");
                    // The template fills its own element, which is then attached under the drop
                    // element.
                    this.Template.SetXmlElement(eleTemplate);
                    templateDropEle.AppendChild(eleTemplate);
                }
            }
        }

        #endregion

        #region internal properties

        /// <summary>
        /// Replacing this holder changes what Template returns, because Template always reads
        /// through m_templateHolder.
        /// </summary>
        internal IObjectHolder TemplateHolder
        {
            get { return m_templateHolder; }
            set { m_templateHolder = value; }
        }
        internal IObjectHolder CivilObjectHolder
        {
            get { return m_civilObjectHolder; }
            set { m_civilObjectHolder = value; }
        }
        internal System.Collections.IList OffsetRulesList
        {
            get { return m_offsetRulesList; }
            set { m_offsetRulesList = value; }
        }
        #endregion

        /// <summary>
        /// Builds LinElemToLinElemVariableOffsetRule objects for a template, tags each with
        /// Corridor.TAG_CorridorOffset and appends it to collectedRules. It returns without adding
        /// anything when the template is null or has no origin points. The baseline point is bound
        /// straight to intervalBaseline and gets no rule. Every other origin point gets one rule
        /// offset from its own geometry, and each qualifying child gets a rule offset from its
        /// parent point's geometry.
        /// </summary>
        private void ConstructTemplateDropGeometry(Bentley.RalmeNo.Model.CivilModel civilModel, Corridor corridor, TemplateDrop templateDrop,
            LinearEntity2dInPlan intervalBaseline,
            TemplateDefinition template, bool isMirror, bool isReflect, System.Collections.Generic.List<LinElemToLinElemVariableOffsetRule> collectedRules)
        {
            if (template == null)
            {
                return;
            }

            if (template.GetOriginPoints.Count == 0)
            {
                return;
            }

            TemplatePoint tp = template.GetBaseLinePoint;
            OffsetDefinition offsetDefinition = new OffsetDefinition(new OffsetEntry(0));
            DistanceDefinition intervals = new DistanceDefinition();
            LinElemToLinElemVariableOffsetRule rule = null;
            // The baseline point is set as the next feature and bound to the interval baseline
            // before any origin point is processed.
            template.SetNextFeature(tp.Name, tp.FeatureName);
            tp.SetLinearEntity2d(intervalBaseline);
            template.SetCorridor(corridor);
            template.SetTemplateDrop(templateDrop);

            bool isComplete = false;

            foreach (TemplatePoint originPoint in template.GetOriginPoints)
            {
                // level counts rules made for this origin point: one for the origin step, then one
                // per qualifying child. It is not tree depth. level and both point lists restart
                // for every origin point.
                int level = 0;

                System.Collections.Generic.List<TemplatePoint> prevTemplatePointList = new System.Collections.Generic.List<TemplatePoint>();
                System.Collections.Generic.List<TemplatePoint> currentTemplatePointList = new System.Collections.Generic.List<TemplatePoint>();

                originPoint.SetLinearEntity2d(intervalBaseline);
                while (!isComplete)
                {
                    if (level == 0)
                    {
                        currentTemplatePointList.Add(originPoint);

                        if (originPoint != tp)
                        {
                            // With isReflect the origin offset is negated, so 2.0 becomes -2.0.
                            double offset = originPoint.GetHorizontalOffset;
                            if (isReflect)
                            {
                                offset = -1 * offset;
                            }

                            offsetDefinition = new OffsetDefinition(new OffsetEntry(offset));
                            // An origin point without geometry breaks out of the while loop. None
                            // of its children are visited, and processing moves on to the next
                            // origin point.
                            if (originPoint.Geometry == null)
                            {
                                break;
                            }
                            template.SetNextFeature(originPoint.Name, originPoint.FeatureName);
                            rule = new LinElemToLinElemVariableOffsetRule(civilModel, originPoint.Geometry,
                                offsetDefinition, intervals, template);
                            rule.SetTag(Corridor.TAG_CorridorOffset);
                            // The origin point is rebound from the interval baseline to the new
                            // rule's target entity.
                            originPoint.SetLinearEntity2d(rule.TargetLinearEntity);

                            if (originPoint.IsHorizontalStyleConstraint)
                            {
                                template.AddStyleReference(rule.TargetLinearEntity);
                            }
                            collectedRules.Add(rule);
                        }
                        ++level;
                    }

                    // Visits the children, by name, of each point found in the previous pass. A
                    // child gets a rule only when its offset is nonzero, IsOneConstraintHorizontal
                    // is true, its feature is one that creates geometry, and its parent already
                    // has geometry. Any other child is not added to the next pass, so its own
                    // descendants are never reached.
                    foreach (TemplatePoint prevTemplatePoint in currentTemplatePointList)
                    {
                        foreach (TemplatePoint childTemplatePoint in template.GetChildren(prevTemplatePoint.Name))
                        {
                            double offset = childTemplatePoint.GetHorizontalOffset;

                            if (offset != 0.0 && childTemplatePoint.IsOneConstraintHorizontal &&
                                template.IsTemplatePointFeatureToCreateGeometry(childTemplatePoint) && prevTemplatePoint.Geometry != null)
                            {
                                if (isReflect)
                                {
                                    offset = -1 * offset;
                                }

                                offsetDefinition = new OffsetDefinition(new OffsetEntry(offset));
                                // The rule covers the parent's whole plan length. A parent 250.0
                                // long gives distances from 0.0 to 250.0, and a child offset of
                                // 3.5 with isReflect becomes -3.5.
                                intervals = new DistanceDefinition(DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(0.0),
                                    DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(prevTemplatePoint.Geometry.PlanGeometry.Length));

                                template.GetHorizontalParentPoint(childTemplatePoint.Name);

                                template.SetNextFeature(childTemplatePoint.Name, childTemplatePoint.FeatureName);
                                rule = new LinElemToLinElemVariableOffsetRule(civilModel, prevTemplatePoint.Geometry,
                                    offsetDefinition, intervals, template);
                                rule.SetTag(Corridor.TAG_CorridorOffset);

                                childTemplatePoint.SetLinearEntity2d(rule.TargetLinearEntity);
                                rule.TargetLinearEntity.ObjectSettings = template.GetTemplatePointObjectSettings(childTemplatePoint.StyleName);

                                if (childTemplatePoint.IsHorizontalStyleConstraint)
                                {
                                    template.AddStyleReference(rule.TargetLinearEntity);
                                }
                                collectedRules.Add(rule);

                                prevTemplatePointList.Add(childTemplatePoint);

                                // With isMirror, a second rule offsets the same parent by the
                                // opposite sign, with both start and end offsets set, so the -3.5
                                // above gives a +3.5 copy. The child is rebound to this mirrored
                                // entity, replacing the binding from the first rule, and both
                                // rules go to collectedRules.
                                if (isMirror)
                                {
                                    offset = -1 * offset;
                                    offsetDefinition = new OffsetDefinition(new OffsetEntry(offset), new OffsetEntry(offset));
                                    intervals = new DistanceDefinition(DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(0.0),
                                        DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(prevTemplatePoint.Geometry.PlanGeometry.Length));

                                    template.GetHorizontalParentPoint(childTemplatePoint.Name);

                                    template.SetNextFeature(childTemplatePoint.Name, childTemplatePoint.FeatureName);
                                    rule = new LinElemToLinElemVariableOffsetRule(civilModel, prevTemplatePoint.Geometry,
                                        offsetDefinition, intervals, template);
                                    rule.SetTag(Corridor.TAG_CorridorOffset);

                                    childTemplatePoint.SetLinearEntity2d(rule.TargetLinearEntity);
                                    rule.TargetLinearEntity.ObjectSettings = template.GetTemplatePointObjectSettings(childTemplatePoint.StyleName);

                                    if (childTemplatePoint.IsHorizontalStyleConstraint)
                                    {
                                        template.AddStyleReference(rule.TargetLinearEntity);
                                    }
                                    collectedRules.Add(rule);
                                }
                                // level rises once per qualifying child, so a mirrored pair counts
                                // once.
                                level++;
                            }
                        }
                    }

                    // The children found in this pass become the parents for the next pass. The
                    // walk stops once level reaches the template's point count or a pass finds no
                    // child, which bounds the number of passes by the point count.
                    currentTemplatePointList = prevTemplatePointList;
                    prevTemplatePointList = new System.Collections.Generic.List<TemplatePoint>();

                    if (level >= template.TemplatePoints.Count || currentTemplatePointList.Count == 0)
                    {
                        break;
                    }
                }
            }
        }
    }
}
