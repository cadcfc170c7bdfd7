namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    using Bentley.RalmeNo.ContentManagementModel;
    using Bentley.RalmeNo.Dgn.CadSystem.Interfaces;
    using Bentley.RalmeNo.GeometryModel.CatenaryLine;
    using Bentley.RalmeNo.GeometryModel.Rail;
    using Bentley.RalmeNo.GeometryModel.SuperElevation;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Xml;

    /// <summary>
    /// Defines the roadway designer element PointControl.
    /// </summary>
    public sealed class PointControl : BaseCorridorElement
    {
        #region member variables

        /// <summary>
        /// The horizontal control string.
        /// </summary>
        private const string STR_HVControlHorizontal = "Horizontal";

        /// <summary>
        /// The vertical control string.
        /// </summary>
        private const string STR_HVControlVertical = "Vertical";

        /// <summary>
        /// The both control string.
        /// </summary>
        private const string STR_HVControlBoth = "Both";

        /// <summary>
        /// The alignment control type string.
        /// </summary>
        private const string STR_HVControlTypeAlignment = "Alignment";

        /// <summary>
        /// The corridor point control type string.
        /// </summary>
        private const string STR_HVControlTypeCorridorPoint = "CorridorPoint";

        /// <summary>
        /// The super control type string.
        /// </summary>
        private const string STR_HVControlTypeSuper = "Super";

        /// <summary>
        /// The vertical difference control type string.
        /// </summary>
        private const string STR_HVControlVerticalDifference = "VerticalDifference";

        /// <summary>
        /// The elevation and grade control type string.
        /// </summary>
        private const string STR_HVControlElevationGrade = "ElevationGrade";

        /// <summary>
        /// The cant control type string.
        /// </summary>
        private const string STR_HVControlTypeCant = "Cant";

        /// <summary>
        /// The style control type string.
        /// </summary>
        private const string STR_HVControlTypeStyle = "Style";

        /// <summary>
        /// The m_horizontal start offset.
        /// </summary>
        private double m_horizontalStartOffset;

        /// <summary>
        /// The m_horizontal stop offset.
        /// </summary>
        private double m_horizontalStopOffset;

        /// <summary>
        /// The m_vertical start offset.
        /// </summary>
        private double m_verticalStartOffset;

        /// <summary>
        /// The m_vertical stop offset.
        /// </summary>
        private double m_verticalStopOffset;

        /// <summary>
        /// The m_feature definition range.
        /// </summary>
        private double m_featureDefinitionRange;

        /// <summary>
        /// The m_elevation.
        /// </summary>
        private double m_elevation;

        /// <summary>
        /// The m_grade.
        /// </summary>
        private double m_grade;

        /// <summary>
        /// The m_enabled.
        /// </summary>
        private bool m_enabled = true;

        /// <summary>
        /// The m_priority.
        /// </summary>
        private int m_priority = 1;

        /// <summary>
        /// The m_use as secondary alignment.
        /// </summary>
        private bool m_useAsSecondaryAlignment;

        /// <summary>
        /// The m_description.
        /// </summary>
        private string m_description = string.Empty;

        /// <summary>
        /// The m_point name.
        /// </summary>
        private string m_pointName = string.Empty;

        /// <summary>
        /// The m_changed to disabled.
        /// </summary>
        private bool m_changedToDisabled;

        /// <summary>
        /// The m_control type.
        /// </summary>
        private PointControlType m_controlType = PointControlType.HVControlAlignment;

        /// <summary>
        /// The m_mode.
        /// </summary>
        private OptionEntry<PointControlMode> m_mode = new OptionEntry<PointControlMode>(PointControlMode.Horizontal);

        /// <summary>
        /// The m_superelevation reference point - optional.
        /// </summary>
        private string m_superelevationReferencePoint = string.Empty;

        /// <summary>
        /// The m_cant name center.
        /// </summary>
        private string m_centerCantName = string.Empty;

        /// <summary>
        /// The m_cant name left.
        /// </summary>
        private string m_leftCantName = string.Empty;

        /// <summary>
        /// The m_cant name right.
        /// </summary>
        private string m_rightCantName = string.Empty;

        #endregion member variables

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="PointControl"/> class.
        /// </summary>
        private PointControl() : base(false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PointControl"/> class.
        /// </summary>
        /// <param name="assignNewSyncId">Indicates if a syncId is assigned.</param>
        internal PointControl(bool assignNewSyncId) : base(assignNewSyncId)
        {
        }

        /// <summary>
        /// Instantiation method.
        /// </summary>
        /// <returns><see cref="PointControl"/></returns>
        internal static PointControl Create()
        {
            // Uses the private constructor, which passes false to the base, so no new sync id is
            // assigned and no rule is created here. Until a rule exists, the reference getters
            // return null.
            PointControl control = new PointControl();

            return control;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PointControl"/> class.
        /// </summary>
        /// <param name="civilModel"><see cref="CivilModel"/></param>
        /// <param name="geometricSpace"><see cref="PlanSpace"/></param>
        /// <param name="horizontalReference"><see cref="LinearEntity"/></param>
        /// <param name="distanceDefintion">Indicates how to interprete the distance fields.</param>
        internal PointControl(
            CivilModel civilModel,
            PlanSpace geometricSpace,
            LinearEntity horizontalReference,
            DistanceDefinition distanceDefintion)
            : base(civilModel, geometricSpace, horizontalReference, distanceDefintion)
        {
            // The local is not kept. The reference properties below read and write through
            // BaseCorridorElementRule, not through this variable.
            PointControlRule rule = new PointControlRule(civilModel, this, PartialHorizontal);
        }
        #endregion constructors

        #region properties

        /// <summary>
        /// Gets or sets a value indicating whether Enabled.
        /// </summary>
        /// <value><see cref="Boolean"/></value>
        public bool Enabled
        {
            get
            {
                return m_enabled;
            }

            set
            {
                // The old value is captured before the write so that only a true-to-false
                // transition raises ChangedToDisabled. Any other assignment, including false to
                // false, clears it.
                bool was = m_enabled;
                ECBinderEnabled = value;

                if (was && !m_enabled)
                {
                    ChangedToDisabled = true;
                }

                else
                {
                    ChangedToDisabled = false;
                }
            }
        }

        /// <summary>
        /// Gets or sets the ECBinder Enabled.
        /// </summary>
        public bool ECBinderEnabled
        {
            set
            {
                m_enabled = value;
            }
        }

        /// <summary>
        /// Gets or sets Priority.
        /// </summary>
        /// <value><see cref="int"/></value>
        public int Priority
        {
            get
            {
                return m_priority;
            }

            set
            {
                m_priority = value;
            }
        }

        /// <summary>
        /// Gets or sets Description.
        /// </summary>
        /// <value><see cref="String"/></value>
        public string Description
        {
            get
            {
                return m_description;
            }

            set
            {
                m_description = value;
            }
        }

        /// <summary>
        /// Gets or sets PointName.
        /// </summary>
        /// <value><see cref="String"/></value>
        public string PointName
        {
            get
            {
                return m_pointName;
            }

            set
            {
                m_pointName = value;
            }
        }

        /// <summary>
        /// Gets or sets Cant name center.
        /// </summary>
        public string CenterCantName
        {
            get
            {
                return m_centerCantName;
            }

            set
            {
                m_centerCantName = value;
            }
        }

        /// <summary>
        /// Gets or sets Cant name left.
        /// </summary>
        public string LeftCantName
        {
            get
            {
                return m_leftCantName;
            }

            set
            {
                m_leftCantName = value;
            }
        }

        /// <summary>
        /// Gets or sets Cant name right.
        /// </summary>
        public string RightCantName
        {
            get
            {
                return m_rightCantName;
            }

            set
            {
                m_rightCantName = value;
            }
        }

        /// <summary>
        /// Gets or sets ControlType.
        /// </summary>
        /// <value><see cref="PointControlType"/></value>
        public PointControlType ControlType
        {
            get
            {
                return m_controlType;
            }

            set
            {
                // Compared before the field is written. Afterwards m_controlType already holds the
                // new value and the test would always be false.
                bool controlTypeChanged = m_controlType != value;

                ECBinderControlType = value;

                // The references are reshuffled only on a real type change and only when a rule
                // exists. The reference setters cast the rule and would fail without one.
                if (controlTypeChanged && (BaseCorridorElementRule != null))
                {
                    // Every reference is snapshotted before any is cleared. The setters cascade:
                    // clearing PlanElement nulls ProfileElement, and clearing ReferenceCorridor
                    // nulls ReferenceFeature. Reading afterwards would lose those values.
                    LinearEntity planElement = PlanElement;
                    ProfileEntity profileElement = ProfileElement;
                    ObjectSettings FeatureDef = FeatureDefinition;
                    Corridor refCorridor = ReferenceCorridor;
                    SuperElevationNamedEntity superNamedEntity = Superelevation;
                    CantEntity cant = Cant;
                    LinearEntity refElement = ReferenceFeature;

                    // All references are cleared so that only those matching the new type survive
                    // the switch below.
                    PlanElement = null;
                    ProfileElement = null;
                    FeatureDefinition = null;
                    ReferenceCorridor = null;
                    Superelevation = null;
                    ReferenceFeature = null;

                    // Restores only the references that belong to the new control type; every
                    // other reference stays null. Switching from Alignment to Style keeps the
                    // feature definition and drops the plan and profile.
                    switch (m_controlType)
                    {
                        case PointControlType.HVControlAlignment:
                            // Plan is restored before profile because the PlanElement setter can
                            // reset or re-resolve the profile. Restoring the profile first could
                            // have it overwritten.
                            PlanElement = planElement;
                            ProfileElement = profileElement;
                            break;
                        case PointControlType.HVControlAlignment3d:
                            PlanElement = planElement;
                            break;
                        case PointControlType.HVControlStyle:
                            FeatureDefinition = FeatureDef;
                            break;
                        case PointControlType.HVControlCorridorPoint:
                            // Corridor is restored before feature because the ReferenceCorridor
                            // setter rewrites or clears ReferenceFeature.
                            ReferenceCorridor = refCorridor;
                            ReferenceFeature = refElement;
                            break;
                        case PointControlType.HVControlSuper:
                            Superelevation = superNamedEntity;
                            break;
                        case PointControlType.HVControlVerticalDifference:
                            PlanElement = planElement;
                            ProfileElement = profileElement;
                            break;
                        case PointControlType.HVControlElevationGrade:
                            
                            // no associated element.
                            break;
                        case PointControlType.HVControlCant:
                            Cant = cant;
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the ECBinder ControlType.
        /// </summary>
        internal PointControlType ECBinderControlType
        {
            set
            {
                m_controlType = value;
            }
        }

        /// <summary>
        /// Gets or sets the Horizontal and/or Vertical Control.
        /// </summary>
        /// <value><see cref="PointControl"/></value>
        public OptionEntry<PointControlMode> Mode
        {
            get { return m_mode; }

            set
            {
                // Captured before ECBinderMode replaces the entry, so the old and new values can
                // still be compared.
                bool changed = m_mode.Value != value.Value;

                ECBinderMode = value;

                if (changed && (BaseCorridorElementRule != null))
                {
                    // Horizontal mode has no vertical reference, so a leftover profile is dropped.
                    if (PointControlMode.Horizontal == m_mode.Value)
                    {
                        ProfileElement = null;
                    }
                }
            }
        }

        /// <summary>
        /// Sets the mode directly.
        /// </summary>
        public PointControlMode ModeValue
        {
            set
            {
                // Same rule as Mode, but it changes the value inside the existing entry instead of
                // replacing the entry.
                bool changed = Mode.Value != value;

                Mode.Value = value;

                if (changed && (BaseCorridorElementRule != null))
                {
                    if (Mode.Value == PointControlMode.Horizontal)
                    {
                        ProfileElement = null;
                    }
                }
            }
        }

        /// <summary>
        /// Sets the optionentryhandle directly.
        /// </summary>
        public OptionEntryHandle ModeOptionEntryHandle
        {
            set
            {
                // A throwaway entry decodes the incoming handle into a mode value without touching
                // Mode, so the old and new values can be compared before the real entry is
                // updated.
                OptionEntry<PointControlMode> oldEntry = new OptionEntry<PointControlMode>(Mode.Value);

                // This is only a temporary entry used to find out if the value will change.
                oldEntry.OptionEntryHandle = value;

                bool changed = Mode.Value != oldEntry.Value;

                // Only now is the real entry changed. The comparison above must stay before this
                // line.
                Mode.OptionEntryHandle = value;

                if (changed && (BaseCorridorElementRule != null))
                {
                    if (Mode.Value == PointControlMode.Horizontal)
                    {
                        ProfileElement = null;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the ECBinder Mode.
        /// </summary>
        internal OptionEntry<PointControlMode> ECBinderMode
        {
            set
            {
                m_mode = value;
            }
        }

        /// <summary>
        /// Gets or sets the PlanElement.
        /// </summary>
        /// <value><see cref="LinearEntity"/></value>
        public LinearEntity PlanElement
        {
            get
            {
                // With no rule attached, every reference reads as null rather than throwing.
                if (BaseCorridorElementRule == null)
                {
                    return null;
                }

                return (BaseCorridorElementRule as PointControlRule).ReferencePlanEntity;
            }

            set
            {
                bool changed = ProfileElement != value;

                (BaseCorridorElementRule as PointControlRule).SetReferencePlanEntity(value);

                if (changed)
                {
                    if (PlanElement != null)
                    {
                        // Only a LinearEntity2d carries profiles. For it, the existing profile is
                        // re-resolved by name on the new plan so that a profile with the same name
                        // follows the plan change.
                        if (value is LinearEntity2d)
                        {
                            // Update the profile name now that the plan has changed.
                            if (ProfileElement != null)
                            {
                                // The lookup is by ProfileElement.Name against the new
                                // PlanElement. The result replaces the old profile entity, which
                                // belonged to the previous plan.
                                ProfileElement = EntityLookupHelpers.GetProfileElementFromName(ProfileElement.Name, PlanElement);
                            }
                        }

                        else
                        {
                            // Non Strings have no profile associated with them...
                            ProfileElement = null;
                        }
                    }

                    // Plan element not set? then we don't have a valid profile
                    else
                    {
                        // Without a plan there is no owner for a profile, so the profile is
                        // cleared.
                        ProfileElement = null;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the ProfileElement.
        /// </summary>
        /// <value><see cref="ProfileEntity"/></value>
        public ProfileEntity ProfileElement
        {
            get
            {
                if (BaseCorridorElementRule == null)
                {
                    return null;
                }

                return (BaseCorridorElementRule as PointControlRule).ReferenceProfileEntity;
            }

            set
            {
                (BaseCorridorElementRule as PointControlRule).SetReferenceProfileEntity(value);
            }
        }

        /// <summary>
        /// Gets or sets the FeatureDefinition.
        /// </summary>
        /// <value><see cref="ObjectSettings"/></value>
        public ObjectSettings FeatureDefinition
        {
            get
            {
                if (BaseCorridorElementRule == null)
                {
                    return null;
                }

                return (BaseCorridorElementRule as PointControlRule).ReferenceFeatureDefinition;
            }

            set
            {
                (BaseCorridorElementRule as PointControlRule).SetReferenceFeatureDefinition(value);
            }
        }

        /// <summary>
        /// Gets or sets the reference corridor.
        /// </summary>
        /// <value><see cref="Corridor"/></value>
        public Corridor ReferenceCorridor
        {
            get
            {
                if (BaseCorridorElementRule == null)
                {
                    return null;
                }

                return (BaseCorridorElementRule as PointControlRule).ReferenceCorridor;
            }

            set
            {
                // Compared before the rule is updated; afterwards the getter would return the new
                // value.
                bool changed = ReferenceCorridor != value;

                (BaseCorridorElementRule as PointControlRule).SetReferenceCorridor(value);

                // The corridor changed but the Feature was NOT changed, update the corridor's reference feature.
                if (changed)
                {
                    // A new corridor keeps the chosen feature by name: the feature is looked up
                    // again under the same name in the new corridor. A null corridor drops the
                    // feature.
                    if (ReferenceCorridor != null)
                    {
                        if (ReferenceFeature != null)
                        {
                            // The old ReferenceFeature belongs to the previous corridor. Its name
                            // is the only thing carried over.
                            ReferenceFeature = EntityLookupHelpers.GetReferenceFeatureFromCorridorAndName(ReferenceFeature.Name, ReferenceCorridor);
                        }
                    }

                    else
                    {
                        ReferenceFeature = null;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the corridor reference feature.
        /// </summary>
        /// <value><see cref="LinearEntity"/></value>
        public LinearEntity ReferenceFeature
        {
            get
            {
                if (BaseCorridorElementRule == null)
                {
                    return null;
                }

                return (BaseCorridorElementRule as PointControlRule).ReferenceFeature;
            }

            set
            {
                (BaseCorridorElementRule as PointControlRule).SetReferenceFeature(value);
            }
        }

        /// <summary>
        /// Gets or sets the reference superelevation.
        /// </summary>
        public SuperElevationNamedEntity Superelevation
        {
            get
            {
                if (BaseCorridorElementRule == null)
                {
                    return null;
                }

                return (BaseCorridorElementRule as PointControlRule).ReferenceSuperElevationNamedEntity;
            }

            set
            {
                (BaseCorridorElementRule as PointControlRule).SetReferenceSuperElevationNamedEntity(value);

                // Let user add super feature in UI later for cross section iterations
                if (BaseCorridorElementRule != null)
                {
                    // Choosing a superelevation clears the reference feature. The superelevation
                    // feature is chosen later, for cross section iterations.
                    ReferenceFeature = null;
                }
            }
        }

        /// <summary>
        /// Gets or sets the superelevation reference point
        /// </summary>
        public string SuperelevationReferencePoint
        {
            get
            {
                return m_superelevationReferencePoint;
            }

            set
            {
                // The string is stored in this object, not in the rule, so it survives without a
                // rule. Only the feature reset needs one.
                ECBinderSuperelevationReferencePoint = value;

                // Let user add super feature in UI later for cross section iterations
                if (BaseCorridorElementRule != null)
                {
                    ReferenceFeature = null;
                }
            }
        }

        /// <summary>
        /// Gets or sets the reference cant.
        /// </summary>
        public CantEntity Cant
        {
            get
            {
                if (BaseCorridorElementRule == null)
                {
                    return null;
                }

                return (BaseCorridorElementRule as PointControlRule).ReferenceCantEntity;
            }

            set
            {
                (BaseCorridorElementRule as PointControlRule).SetReferenceCantEntity(value);
            }
        }

        /// <summary>
        /// Gets or sets the ECBinder SuperelevationReferencePoint.
        /// </summary>
        internal string ECBinderSuperelevationReferencePoint
        {
            set
            {
                m_superelevationReferencePoint = value;
            }
        }

        /// <summary>
        /// Gets or sets the reference curve widening.
        /// </summary>
        public CurveWidening CurveWidening
        {
            get
            {
                // Returns null rather than failing when no rule is attached. HasToBeCopied relies
                // on this.
                if (BaseCorridorElementRule != null)
                {
                    return (BaseCorridorElementRule as PointControlRule).ReferenceCurveWidening;
                }

                return null;
            }

            set
            {
                (BaseCorridorElementRule as PointControlRule).SetReferenceCurveWidening(value);
            }
        }

        /// <summary>
        /// Gets or sets HorizontalStartOffset.
        /// </summary>
        /// <value>Double</value>
        public double HorizontalStartOffset
        {
            get
            {
                return m_horizontalStartOffset;
            }

            set
            {
                m_horizontalStartOffset = value;
            }
        }

        /// <summary>
        /// Gets or sets HorizontalStopOffset.
        /// </summary>
        /// <value><see cref="double"/></value>
        public double HorizontalStopOffset
        {
            get
            {
                return m_horizontalStopOffset;
            }

            set
            {
                m_horizontalStopOffset = value;
            }
        }

        /// <summary>
        /// Gets or sets VerticalStartOffset.
        /// </summary>
        /// <value><see cref="double"/></value>
        public double VerticalStartOffset
        {
            get
            {
                return m_verticalStartOffset;
            }

            set
            {
                m_verticalStartOffset = value;
            }
        }

        /// <summary>
        /// Gets or sets VerticalStopOffset.
        /// </summary>
        /// <value><see cref="double"/></value>
        public double VerticalStopOffset
        {
            get
            {
                return m_verticalStopOffset;
            }

            set
            {
                m_verticalStopOffset = value;
            }
        }

        /// <summary>
        /// Gets or sets FeatureDefinitionRange.
        /// </summary>
        /// <value><see cref="double"/></value>
        public double FeatureDefinitionRange
        {
            get
            {
                return m_featureDefinitionRange;
            }

            set
            {
                m_featureDefinitionRange = value;
            }
        }

        /// <summary>
        /// Gets or sets Elevation.
        /// </summary>
        /// <value><see cref="double"/></value>
        public double Elevation
        {
            get
            {
                return m_elevation;
            }

            set
            {
                m_elevation = value;
            }
        }

        /// <summary>
        /// Gets or sets Grade.
        /// </summary>
        /// <value><see cref="double"/></value>
        public double Grade
        {
            get
            {
                return m_grade;
            }

            set
            {
                m_grade = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether UseAsSecondaryAlignment.
        /// </summary>
        /// <value><see cref="Boolean"/></value>
        public bool UseAsSecondaryAlignment
        {
            get
            {
                return m_useAsSecondaryAlignment;
            }

            set
            {
                // Stored first, then overridden: a LinearEntity3d plan element always ends with
                // this flag false, whatever was requested.
                ECBinderUseAsSecondaryAlignment = value;

                // 3D Alignment plan element MUST have this set to false.
                if (PlanElement != null)
                {
                    if (PlanElement is LinearEntity3d)
                    {
                        m_useAsSecondaryAlignment = false;
                    }
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether the model object has to be copied explicitly.
        /// </summary>
        protected override bool HasToBeCopied
        {
            get
            {
                // With a curve widening reference the element reports that it does not have to be
                // copied explicitly. Without one it always does.
                if (CurveWidening != null)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Gets or sets the ECBinder UseAsSecondaryAlignment.
        /// </summary>
        public bool ECBinderUseAsSecondaryAlignment
        {
            set
            {
                m_useAsSecondaryAlignment = value;
            }
        }

        /// <summary>
        /// Gets or sets a value to set the point control disabled from XOD.
        /// </summary>
        /// <value><see cref="Boolean"/></value>
        public bool ChangedToDisabled
        {
            get
            {
                return m_changedToDisabled;
            }

            set
            {
                m_changedToDisabled = value;
            }
        }

        #endregion properties

        #region internal methods

        /// <summary>
        /// Creates the Xml Node for this physical class HVControl
        /// </summary>
        /// <param name="objectSpace">The object space</param>
        /// <param name="irdDocument">The document into which the objects are to be placed</param>
        /// <param name="parentNode">The document node under which to place this object</param>
        internal void GetXml(IObjectTracker objectSpace, XmlDocument irdDocument, XmlNode parentNode)
        {
            List<string> pointNames = new List<string>();

            // The conditional access yields a null list when TargetCorridor is null. Passing that
            // to the List constructor throws, so the outer check only guards a missing rule.
            if (BaseCorridorRule != null)
            {
                // One feature name can map to several template points. Each one gets its own
                // HVControl node carrying the same settings.
                pointNames = new List<string>(BaseCorridorRule?.TargetCorridor?.PointNamesFromFeatureName(PointName));
            }

            // When no point names resolve, PointName is written as it is, so there is always at
            // least one node.
            if (pointNames.Count > 0)
            {
                foreach (string name in pointNames)
                {
                    GetXml(objectSpace, irdDocument, parentNode, name);
                }
            }

            else
            {
                GetXml(objectSpace, irdDocument, parentNode, this.PointName);
            }
        }

        /// <summary>
        /// Creates the Xml Node for this physical class HVControl
        /// </summary>
        /// <param name="objectSpace">The object space</param>
        /// <param name="irdDocument">The document into which the objects are to be placed</param>
        /// <param name="parentNode">The document node under which to place this object</param>
        /// <param name="pointName">The point name to export</param>
        private void GetXml(IObjectTracker objectSpace, XmlDocument irdDocument, XmlNode parentNode, string pointName)
        {
            // The node is attached before its attributes are written. Attribute order follows the
            // order of the calls below.
            XmlElement xmlEleHVControl = irdDocument.CreateElement("HVControl");
            parentNode.AppendChild(xmlEleHVControl);

            xmlEleHVControl.SetAttribute("enabled", Enabled ? "true" : "false");
            xmlEleHVControl.SetAttribute("priority", Priority.ToString());
            xmlEleHVControl.SetAttribute("controlDescription", Description);
            xmlEleHVControl.SetAttribute("pointName", pointName);

            // Mode values other than the three handled here leave the mode attribute out.
            switch (Mode.Value)
            {
                case PointControlMode.Horizontal:
                    xmlEleHVControl.SetAttribute("mode", STR_HVControlHorizontal);
                    break;
                
                case PointControlMode.Vertical:
                    xmlEleHVControl.SetAttribute("mode", STR_HVControlVertical);
                    break;
                
                case PointControlMode.Both:
                    xmlEleHVControl.SetAttribute("mode", STR_HVControlBoth);
                    break;
            }

            // Reused across cases. Each GetObjectKey call overwrites it, so a null key only skips
            // the oid attribute, never the name.
            ObjectKey objectKey = null;

            switch (m_controlType)
            {
                case PointControlType.HVControlAlignment:
                    {
                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlTypeAlignment);

                        // In horizontal mode the plan element is the control. In Vertical or Both
                        // mode the profile is the control and the plan is written as its parent.
                        if (PointControlMode.Horizontal == m_mode.Value)
                        {
                            if (PlanElement != null)
                            {
                                objectKey = objectSpace.GetObjectKey(PlanElement);
                                if (objectKey != null)
                                {
                                    xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                                }

                                xmlEleHVControl.SetAttribute("controlName", PlanElement.Name);
                            }
                        }

                        else
                        {
                            if (ProfileElement != null)
                            {
                                objectKey = objectSpace.GetObjectKey(ProfileElement);
                                if (objectKey != null)
                                {
                                    xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                                }
                                xmlEleHVControl.SetAttribute("controlName", ProfileElement.Name);
                            }

                            if (PlanElement != null)
                            {
                                objectKey = objectSpace.GetObjectKey(PlanElement);
                                if (objectKey != null)
                                {
                                    xmlEleHVControl.SetAttribute("oidControlParent", objectSpace.GetDynamicInstanceId(objectKey));
                                }

                                xmlEleHVControl.SetAttribute("controlParentName", PlanElement.Name);
                            }
                        }
                    }

                    break;

                // A 3d alignment is written with the same "Alignment" control type. It writes only
                // the plan element, with no profile or parent, whatever the mode.
                case PointControlType.HVControlAlignment3d: // treated as alignment
                    {
                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlTypeAlignment);
                        if (PlanElement != null)
                        {
                            objectKey = objectSpace.GetObjectKey(PlanElement);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlName", PlanElement.Name);
                        }
                    }

                    break;
                
                case PointControlType.HVControlStyle:
                    {
                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlTypeStyle);
                        if (this.FeatureDefinition != null)
                        {
                            objectKey = objectSpace.GetObjectKey(this.FeatureDefinition);
                            
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlName", this.FeatureDefinition.Name);
                        }

                        // Written for the Style type even when no feature definition is set.
                        xmlEleHVControl.SetAttribute("styleRange", FeatureDefinitionRange.ToString(CultureInfo.InvariantCulture));
                        
                        break;
                    }
                
                case PointControlType.HVControlCorridorPoint:
                    {
                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlTypeCorridorPoint);
                        if (ReferenceFeature != null)
                        {
                            objectKey = objectSpace.GetObjectKey(ReferenceFeature);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlName", ReferenceFeature.Name);
                        }

                        if (ReferenceCorridor != null)
                        {
                            objectKey = objectSpace.GetObjectKey(ReferenceCorridor);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControlParent", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlParentName", ReferenceCorridor.Name);
                        }

                        break;
                    }

                // Besides the HVControl node, this case also emits SuperStationEvent nodes. They
                // are appended to parentNode as siblings of the HVControl, not as its children.
                case PointControlType.HVControlSuper:
                    {
                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlTypeSuper);
                        if (Superelevation != null)
                        {
                            objectKey = objectSpace.GetObjectKey(Superelevation);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlName", Superelevation.Name);

                            // set the parent
                            if (Superelevation.ParentSuperElevationSection != null)
                            {
                                objectKey = objectSpace.GetObjectKey(Superelevation.ParentSuperElevationSection);
                                if (objectKey != null)
                                {
                                    xmlEleHVControl.SetAttribute("oidControlParent", objectSpace.GetDynamicInstanceId(objectKey));
                                }

                                xmlEleHVControl.SetAttribute("controlParentName", Superelevation.ParentSuperElevationSection.Name);
                            }

                            // only iterate on superelevations that are enabled
                            if (Enabled)
                            {
                                // we need to add station events as PointControl may lock the superelevation
                                // at some stations
                                if (null != Superelevation.ParentSuperElevationSection)
                                {
                                    // BeginCompute and EndCompute bracket the walk over the
                                    // transitions. Both calls are guarded by the same null check,
                                    // so they stay paired.
                                    Superelevation.ParentSuperElevationSection.BeginCompute(true);
                                }

                                foreach (SuperElevationTransitionEntity eachSuperTransition in Superelevation.SuperTransitionsSortedList)
                                {
                                    // by default the station for a station event is defined in the base corridor
                                    double distance = double.NaN;
                                    // With the same base horizontal, the transition's adjusted
                                    // distance is already in this corridor's stationing and is
                                    // used directly.
                                    if (BaseHorizontal == eachSuperTransition.BaseHorizontal)
                                    {
                                        distance = eachSuperTransition.AdjustedDistance;
                                    }

                                    // if the station definitions are different the super stations need to be
                                    // transformed ( and checked if they are still on the superelevation feature)
                                    else
                                    {
                                        // Otherwise the super station is projected onto this base
                                        // horizontal's geometry. A null result or a point on the
                                        // extension leaves distance as NaN.
                                        LinearPoint linearPoint =
                                            eachSuperTransition.ProjectSuperStationToLinearElement(
                                                eachSuperTransition.Distance, BaseHorizontal.PlanGeometry);

                                        // if the station could not be transformed or is located on
                                        // the extension it is not used as station event
                                        if ((null != linearPoint) && !linearPoint.IsOnExtension)
                                        {
                                            // Converts distance along the 2d geometry into
                                            // distance along the base, so it compares with
                                            // StartStation and StopStation.
                                            distance = BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(linearPoint.DistanceAlong);
                                        }
                                    }

                                    // in the start/stop range in the end?
                                    if (!double.IsNaN(distance) && (StartStation <= distance) && (distance <= StopStation))
                                    {
                                        // get a new node added to the xml document
                                        XmlElement xmlEleSuperStationEvent = irdDocument.CreateElement("SuperStationEvent");
                                        parentNode.AppendChild(xmlEleSuperStationEvent);

                                        // update the station
                                        BaseCorridorRule.SetStationEle(xmlEleSuperStationEvent, BaseHorizontal, distance);
                                    }
                                }

                                if (null != Superelevation.ParentSuperElevationSection)
                                {
                                    Superelevation.ParentSuperElevationSection.EndCompute();
                                }
                            }
                        }

                        // The field starts as an empty string, so this normally writes the
                        // attribute, possibly empty. It is skipped only if null was assigned
                        // explicitly.
                        if (SuperelevationReferencePoint != null)
                        {
                            xmlEleHVControl.SetAttribute("superReferencePointName", SuperelevationReferencePoint);
                        }

                        break;
                    }

                case PointControlType.HVControlVerticalDifference:
                    {
                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlVerticalDifference);
                        if (ProfileElement != null)
                        {
                            objectKey = objectSpace.GetObjectKey(ProfileElement);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlName", ProfileElement.Name);
                        }

                        if (PlanElement != null)
                        {
                            objectKey = objectSpace.GetObjectKey(PlanElement);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControlParent", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlParentName", PlanElement.Name);
                        }
                    }

                    break;
                
                case PointControlType.HVControlElevationGrade:
                    {
                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlElevationGrade);
                        // The invariant culture keeps the decimal point fixed. For example, 12.5
                        // is written as "12.5" in every locale, never "12,5".
                        xmlEleHVControl.SetAttribute("elevation", Elevation.ToString(CultureInfo.InvariantCulture));
                        xmlEleHVControl.SetAttribute("grade", Grade.ToString(CultureInfo.InvariantCulture));
                    }

                    break;

                case PointControlType.HVControlCant:
                    {
                        // Unlike the other cases, controlType is written after the references
                        // here. The attribute values are the same; only their order in the element
                        // differs.
                        if (Cant != null)
                        {
                            objectKey = objectSpace.GetObjectKey(Cant);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControl", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlName", Cant.Name);
                        }

                        // The cant's alignment is written as the parent, in the oidControlParent
                        // and controlParentName pair, when present.
                        if (Cant != null && Cant.Alignment != null)
                        {
                            objectKey = objectSpace.GetObjectKey(Cant.Alignment);
                            if (objectKey != null)
                            {
                                xmlEleHVControl.SetAttribute("oidControlParent", objectSpace.GetDynamicInstanceId(objectKey));
                            }

                            xmlEleHVControl.SetAttribute("controlParentName", Cant.Alignment.Name);
                        }

                        xmlEleHVControl.SetAttribute("controlType", STR_HVControlTypeCant);
                        // The three cant point names are always written, empty when unset.
                        xmlEleHVControl.SetAttribute("cantCenterPointName", CenterCantName);
                        xmlEleHVControl.SetAttribute("cantLeftPointName", LeftCantName);
                        xmlEleHVControl.SetAttribute("cantRightPointName", RightCantName);
                    }

                    break;
            }

            // All offsets use the invariant culture so the designer reads the same number in every
            // locale.
            xmlEleHVControl.SetAttribute("offsetStart", HorizontalStartOffset.ToString(CultureInfo.InvariantCulture));
            xmlEleHVControl.SetAttribute("offsetStop", HorizontalStopOffset.ToString(CultureInfo.InvariantCulture));

            xmlEleHVControl.SetAttribute("verticalOffsetStart", VerticalStartOffset.ToString(CultureInfo.InvariantCulture));
            xmlEleHVControl.SetAttribute("verticalOffsetStop", VerticalStopOffset.ToString(CultureInfo.InvariantCulture));

            // The 2d ccorridor options vertical (OptionEntryForceToFalse == true)
            if ((m_mode.Value == PointControlMode.Vertical) || (m_controlType == PointControlType.HVControlCorridorPoint))
            {
                xmlEleHVControl.SetAttribute("useAsSecondary", "false");
            }

            else
            {
                xmlEleHVControl.SetAttribute("useAsSecondary", UseAsSecondaryAlignment ? "true" : "false");
            }

            // The start and stop stations are child elements of HVControl, written after all
            // attributes and in start-then-stop order.
            XmlElement xmlEleStartStation = irdDocument.CreateElement("StartStation");
            xmlEleHVControl.AppendChild(xmlEleStartStation);

            // basic handling of the station
            BaseCorridorRule.SetStationEle(xmlEleStartStation, this.BaseHorizontal, this.StartStation);

            XmlElement xmlEleStopStation = irdDocument.CreateElement("StopStation");
            xmlEleHVControl.AppendChild(xmlEleStopStation);

            // basic handling of the station
            BaseCorridorRule.SetStationEle(xmlEleStopStation, this.BaseHorizontal, this.StopStation);
        }

        /// <summary>
        /// Indicate if the work item is currently referencing this
        /// corridor or any corridor downstream from this corridor,
        /// a circular reference.
        /// </summary>
        /// <param name="parent">The corridor being tested.</param>
        /// <param name="corridorList">The list of corridors to apply
        /// when searching recusively down towards branches.</param>
        /// <returns>True if a circular reference.  False if not.</returns>
        internal bool ReferencesCorridor(Corridor parent, IEnumerable<Corridor> corridorList)
        {
            // We are only concerned with corridor points mode.
            if ((m_controlType == PointControlType.HVControlCorridorPoint) &&
                (ReferenceCorridor != null))
            {
                // Found the parent
                if (ReferenceCorridor == parent)
                {
                    // A direct reference to the tested corridor is already circular. For example,
                    // A controls a point from B, and B is the parent.
                    return true;
                }

                // If the child corridor references the parent(this corridor),
                // that is a circular reference or a corridor that the child
                // corridor references points to this corridor, that is also
                // circular.
                if (BaseCorridorRule.ReferencesCorridorRecusively(parent, corridorList, ReferenceCorridor))
                {
                    return true;
                }
            }

            return false;
        }
        #endregion internal methods

        #region protected methods

        /// <summary>
        /// Additional, Element specific , creation of a copy of a corridor element
        /// </summary>
        /// <param name="objectSpace">The object space containing the objects.</param>
        /// <param name="targetCivilModel">the target Civil model</param>
        /// <param name="copiedMapping">The Context mapping instance to be passed to copied elements.</param>
        internal override void CreateCopyContextReferencesInternal(IObjectSpace objectSpace, CivilModel targetCivilModel, ContextMapping copiedMapping)
        {
            // The base copies its references first. The feature definition is handled after it.
            base.CreateCopyContextReferencesInternal(objectSpace, targetCivilModel, copiedMapping);

            // PointControl: Should the FeatureDefinition be copied, too
            if (FeatureDefinition != null)
            {
                // A definition already present in the mapping is not copied again, so several
                // controls that share it end up with one copy.
                if (copiedMapping.GetEquivalent(FeatureDefinition) == null)
                {
                    // The content management model is fetched or created in the target model, so
                    // the copied definition has a place to live.
                    ContentManagementModel cmodel = targetCivilModel.GetOrCreateDataSetModel<ContentManagementModel>(
                                                                                    objectSpace,
                                                                                    ContentManagementModel.GetFactory(), true);

                    // if not already copied => Add the FeatureDefinition referenced as a custom feature definition to the new cmodel
                    ObjectSettings newFeatureDefinition = ContentManagementModel.AddObjectSettingsFromLibrary(objectSpace, cmodel, objectSpace, FeatureDefinition);

                    // if not already copied and a reference was copied => count the referenced FeatureDefinition as Copied
                    copiedMapping.Add(FeatureDefinition,  newFeatureDefinition);
                }
            }
        }
        #endregion protected methods

        #region private methods

        /// <summary>
        /// Restricts derivation from the base corridor element to this assembly.
        /// </summary>
        internal override void DoNotInheritFromBaseCorridorElementInAnOutsideAssembly()
        {
        }
        #endregion private methods
    }
}
