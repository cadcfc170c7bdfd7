using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    /// Named Entity Rule for SightVisibilitySection
    /// </summary>
    public class SightVisibilitySectionNamedEntityRule : EnhancedRule
    {
        /// <summary>
        /// The numeric values are the keys under which entries and references are stored.
        /// Renumbering them or inserting a value in the middle changes which stored entry each tag
        /// reads back. EyeReferenceHorizontal, ObjectReferenceHorizontal,
        /// ReferenceSightDistanceTypeEntry and ReferenceSettingsFile have no registration in this
        /// class.
        /// </summary>
        private enum ReferenceTag
        {
            ReferenceHorizontal = 1,
            EyeReferenceHorizontal,
            ObjectReferenceHorizontal,
            ReferenceStartDistanceEntry,
            ReferenceEndDistanceEntry,
            ReferenceEyeIntervalDistanceEntry,
            ReferenceEyeOffsetDistanceEntry,
            ReferenceEyeHeightDistanceEntry,
            ReferenceObjectIntervalDistanceEntry,
            ReferenceObjectOffsetDistanceEntry,
            ReferenceObjectHeightDistanceEntry,
            ReferenceSightDistanceRequiredDistanceEntry,
            ReferenceSightDistanceRelaxedDistanceEntry,
            ReferenceSightDistanceTypeEntry,
            ReferenceSettingsFile,
        };
        /// <summary>
        /// The target key is stored as a uint, like the reference tags.
        /// </summary>
        private enum TargetTag
        {
            SightVisibilitySection = 1,
        }
        /// <summary>
        /// This parameterless constructor is used by Create, which leaves every field at its
        /// default value and attaches no target.
        /// </summary>
        protected SightVisibilitySectionNamedEntityRule() { }

        internal static SightVisibilitySectionNamedEntityRule Create()
        {
            return new SightVisibilitySectionNamedEntityRule();
        }

        private SightDistanceType m_sightDistanceType;
        private bool m_moveTargetBackToAchieveVis;

        private double m_Ro;
        private double m_Cx;
        private double m_S;
        private double m_M;
        private double m_Res;
        private double m_t;
        private double m_V_Interval;
        private double m_GravityConstant;
        private double m_CoefficientOfDeceleration;
        private double m_MaxCoefficientOfDeceleration;
        private double m_ReactionTime;
        private double m_GradeThreshold;
        private int m_RoundingMultiple;

        private string m_settingsFile = string.Empty;
        private string m_equationSettingsName = string.Empty;

        /// <summary>
        /// The default None stays in place until the main constructor overwrites it from the
        /// standard variable options.
        /// </summary>
        private OptionEntry<RoadCategory> m_RoadCategory = new OptionEntry<RoadCategory>(RoadCategory.None);
        /// <summary>
        /// Table is the default method. The main constructor replaces this instance with the
        /// caller's entry object rather than copying its value.
        /// </summary>
        private OptionEntry<SightDistanceMethod> m_calculationMethod = new OptionEntry<SightDistanceMethod>(SightDistanceMethod.Table);

        internal SightVisibilitySectionNamedEntityRule(CivilModel civilModel, GeometricModel geometryModel, double masterPerMeter, OptionEntry<SightDistanceMethod> sightDistanceMethodEntry, EyeAndObjectPositionSettings eyeAndObjectSettings, DistanceAlongEntry startDistance, DistanceAlongEntry stopDistance, SurfaceEntity surfaceRef, SurfaceEntity designSurfaceRef, LinearEntity2dInPlan refAlignment, LinearEntity2dInPlan eyeRefAlignment, LinearEntity2dInPlan objectRefAlignment, double designSpeed, DistanceEntry sightDistanceRequired, DistanceEntry sightDistanceRelaxed, SightDistanceType sightDistanceType
         , string settingsFile, string equationSettingsName
            , IFeatureFactory factory)
            : base(civilModel)
        {

            m_sightDistanceType = sightDistanceType;

            m_settingsFile = settingsFile;
            m_equationSettingsName = equationSettingsName;

            m_calculationMethod = sightDistanceMethodEntry;

            DistanceEntry eyeInterval = eyeAndObjectSettings.EyePositionSettings.Interval;
            SignedDistanceEntry eyeOffset = eyeAndObjectSettings.EyePositionSettings.Offset;
            DistanceEntry eyeHeight = eyeAndObjectSettings.EyePositionSettings.Height;

            DistanceEntry objectInterval = eyeAndObjectSettings.ObjectPositionSettings.Interval;
            SignedDistanceEntry objectOffset = eyeAndObjectSettings.ObjectPositionSettings.Offset;
            DistanceEntry objectHeight = eyeAndObjectSettings.ObjectPositionSettings.Height;
            
            // Only the object settings carry the move-target flag; the eye settings have none.
            m_moveTargetBackToAchieveVis = eyeAndObjectSettings.ObjectPositionSettings.MoveTarget;

            // The standard variables are copied into plain fields. Later edits to the settings
            // object therefore do not reach this rule, and changes made through the setters below
            // do not reach the settings object.
            m_Ro = eyeAndObjectSettings.StandardVariableOptions.Ro;
            m_Cx = eyeAndObjectSettings.StandardVariableOptions.Cx;
            m_S = eyeAndObjectSettings.StandardVariableOptions.S;
            m_M = eyeAndObjectSettings.StandardVariableOptions.M;
            m_Res = eyeAndObjectSettings.StandardVariableOptions.Res;
            m_t = eyeAndObjectSettings.StandardVariableOptions.t;
            m_V_Interval = eyeAndObjectSettings.StandardVariableOptions.V_interval;
            m_GravityConstant = eyeAndObjectSettings.StandardVariableOptions.GravityConstant;
            m_CoefficientOfDeceleration = eyeAndObjectSettings.StandardVariableOptions.CoefficientOfDeceleration;
            m_MaxCoefficientOfDeceleration = eyeAndObjectSettings.StandardVariableOptions.MaxCoefficientOfDeceleration; ;
            m_ReactionTime = eyeAndObjectSettings.StandardVariableOptions.ReactionTime;
            m_GradeThreshold = eyeAndObjectSettings.StandardVariableOptions.GradeThreshold;
            m_RoundingMultiple = eyeAndObjectSettings.StandardVariableOptions.RoundingMultiple;

            m_RoadCategory.Value = eyeAndObjectSettings.StandardVariableOptions.RoadCategory;

            // The rule is activated before the target and references are attached.
            this.RuleState = RuleState.Activate;

            // The section entity is built before any entries are registered. If a factory is
            // given, the factory result replaces the entity. That result is cast with "as", so a
            // factory that returns another type leaves the entity null and fails at the
            // AddDrivenOwnedTargetEntity call.
            SightVisibilitySectionNamedEntity sightVisibilitySection = new SightVisibilitySectionNamedEntity(civilModel, geometryModel.ThreeDSpace, surfaceRef, designSurfaceRef, refAlignment, eyeRefAlignment, objectRefAlignment);
            if (factory != null)
                sightVisibilitySection = factory.CreateFeature(sightVisibilitySection) as SightVisibilitySectionNamedEntity;

            // The rule owns and drives the section entity. Only the reference alignment is
            // mandatory; the eye and object alignments are passed to the entity but are not
            // registered as references here.
            this.AddDrivenOwnedTargetEntity((uint)TargetTag.SightVisibilitySection, sightVisibilitySection);
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceHorizontal, refAlignment);

            // Optional entries are stored under their tag only when they are present, so the
            // matching getters below return null for any entry that was never added.
            if (startDistance != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceStartDistanceEntry, startDistance);
            }

            if (stopDistance != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceEndDistanceEntry, stopDistance);
            }

            if (eyeInterval != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceEyeIntervalDistanceEntry, eyeInterval);
            }

            if (eyeOffset != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceEyeOffsetDistanceEntry, eyeOffset);
            }

            if (eyeHeight != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceEyeHeightDistanceEntry, eyeHeight);
            }

            if (objectInterval != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceObjectIntervalDistanceEntry, objectInterval);
            }

            if (objectOffset != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceObjectOffsetDistanceEntry, objectOffset);
            }

            if (objectHeight != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceObjectHeightDistanceEntry, objectHeight);
            }

            if (sightDistanceRequired != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceSightDistanceRequiredDistanceEntry, sightDistanceRequired);
            }

            if (sightDistanceRelaxed != null)
            {
                this.AddEntry((uint)ReferenceTag.ReferenceSightDistanceRelaxedDistanceEntry, sightDistanceRelaxed);
            }

            // Both ends use the EntireElement method, and the start and stop entries are passed as
            // given, including null.
            DistanceDefinition startDistanceDefinition = new DistanceDefinition(DistanceDefinitionMethod.EntireElement, startDistance, DistanceDefinitionMethod.EntireElement, stopDistance);

            // Both branches make the same call. The only difference is that the Table method
            // passes null for the standard variables, so the equation inputs are used only by the
            // non-Table methods.
            if (sightDistanceMethodEntry.Value == SightDistanceMethod.Table)
            {
                // This dereferences eyeInterval, objectInterval, sightDistanceRequired and
                // sightDistanceRelaxed without a null check, although the entries above are only
                // registered when they are non-null. Callers must therefore supply all four, or
                // this line throws.
                sightVisibilitySection.CreateSightLines(geometryModel, masterPerMeter,
                    sightDistanceMethodEntry, null, startDistanceDefinition,
                    eyeInterval.Value, eyeOffset, eyeHeight, m_moveTargetBackToAchieveVis,
                    designSpeed,
                    sightDistanceType, objectInterval.Value, objectOffset, objectHeight,
                    sightDistanceRequired.Value, sightDistanceRelaxed.Value);
            }
            else
            {
                sightVisibilitySection.CreateSightLines(geometryModel, masterPerMeter,
                    sightDistanceMethodEntry, eyeAndObjectSettings.StandardVariableOptions, startDistanceDefinition,
                    eyeInterval.Value, eyeOffset, eyeHeight, m_moveTargetBackToAchieveVis,
                    designSpeed,
                    sightDistanceType, objectInterval.Value, objectOffset, objectHeight,
                    sightDistanceRequired.Value, sightDistanceRelaxed.Value);
            }
        }

        /// <summary>
        /// The rule is re-evaluated only when one of its inputs changes.
        /// </summary>
        public override EvaluationMode EvaluationMode
        {
            get
            {
                return EvaluationMode.WhenInputChanges;
            }
        }
        /// <summary>
        /// This does nothing, so evaluation never recomputes the sight lines. They are built once,
        /// in the constructor.
        /// </summary>
        private void Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
        }

        /// <summary>
        /// Evaluate and return report
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="changeEvents"></param>
        /// <param name="info"></param>
        /// <returns></returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            this.Evaluate(objectSpace, changeEvents);
            RuleEvaluationReport theReport = new RuleEvaluationReport(RuleProcessingStatus.Accepted);

            return theReport;
        }

        #region Access to Driven
        protected LinearEntity2dInPlan ReferenceHorizontal
        {
            get
            {
                return this.GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceHorizontal);
            }
        }

        public DistanceAlongEntry ReferenceStartDistanceEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceStartDistanceEntry) as DistanceAlongEntry;
            }
        }

        public DistanceAlongEntry ReferenceEndDistanceEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceEndDistanceEntry) as DistanceAlongEntry;
            }
        }

        public SightVisibilitySectionNamedEntity TargetSightVisibilitySection
        {
            get
            {
                return this.GetTargetEntity<SightVisibilitySectionNamedEntity>((uint)TargetTag.SightVisibilitySection);
            }
        }

        /// <summary>
        /// This is another name for ReferenceHorizontal, which StartDistance and EndDistance use
        /// for the conversion.
        /// </summary>
        public LinearEntity2dInPlan BaseHorizontal2d
        {
            get
            {
                return ReferenceHorizontal;
            }
        }

        /// <summary>
        /// The stored value is a distance along the base alignment and is converted to a distance
        /// along its extended form. When there is no start entry, this returns 0.0 without
        /// converting.
        /// </summary>
        public double StartDistance
        {
            get
            {
                if (ReferenceStartDistanceEntry != null)
                {
                    return BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(ReferenceStartDistanceEntry.Value);
                }
                return 0.0;
            }
        }

        /// <summary>
        /// When there is no end entry, this returns 0.0. That also equals StartDistance when no
        /// start entry exists, so callers cannot tell an empty range from an unset one.
        /// </summary>
        public double EndDistance
        {
            get
            {
                if (ReferenceEndDistanceEntry != null)
                {
                    return BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(ReferenceEndDistanceEntry.Value);
                }
                return 0.0;
            }
        }

        public DistanceEntry ReferenceEyeIntervalEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceEyeIntervalDistanceEntry) as DistanceEntry;
            }
        }

        public SignedDistanceEntry ReferenceEyeOffsetEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceEyeOffsetDistanceEntry) as SignedDistanceEntry;
            }
        }

        public DistanceEntry ReferenceEyeHeightEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceEyeHeightDistanceEntry) as DistanceEntry;
            }
        }

        public DistanceEntry ReferenceObjectIntervalEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceObjectIntervalDistanceEntry) as DistanceEntry;
            }
        }

        public SignedDistanceEntry ReferenceObjectOffsetEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceObjectOffsetDistanceEntry) as SignedDistanceEntry;
            }
        }

        public DistanceEntry ReferenceObjectHeightEntry
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceObjectHeightDistanceEntry) as DistanceEntry;
            }
        }

        public DistanceEntry ReferenceSightDistanceRequired
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceSightDistanceRequiredDistanceEntry) as DistanceEntry;
            }
        }

        public DistanceEntry ReferenceSightDistanceRelaxed
        {
            get
            {
                return this.GetEntry((uint)ReferenceTag.ReferenceSightDistanceRelaxedDistanceEntry) as DistanceEntry;
            }
        }

        public SightDistanceType ReferenceSightDistanceType
        {
            get
            {
                return m_sightDistanceType;
            }

            set
            {
                m_sightDistanceType = value;
            }
        }

        public OptionEntry<SightDistanceMethod> CalculationMethod
        {
            get
            {
                return m_calculationMethod;
            }
            set
            {
                m_calculationMethod = value;
            }
        }

        public OptionEntry<RoadCategory> RoadCategorySetting
        {
            get
            {
                return m_RoadCategory;
            }
            set
            {
                m_RoadCategory = value;
            }
        }

        public string SettingsFile
        {
            get
            {
                return m_settingsFile;
            }
            set
            {
                m_settingsFile = value;
            }
        }

        public string EquationSettingsName
        {
            get
            {
                return m_equationSettingsName;
            }
            set
            {
                m_equationSettingsName = value;
            }
        }

        public bool MoveTargetBackToAchieveVisibility
        {
            get
            {
                return m_moveTargetBackToAchieveVis;
            }
            set
            {
                m_moveTargetBackToAchieveVis = value;
            }
        }

        public double AirMass_Ro
        {
            get
            {
                return m_Ro;
            }
            set
            {
                m_Ro = value;
            }
        }

        public double AerodynamicCoefficient_Cx
        {
            get
            {
                return m_Cx;
            }
            set
            {
                m_Cx = value;
            }
        }

        public double SurfaceResistance_S
        {
            get
            {
                return m_S;
            }
            set
            {
                m_S = value;
            }
        }

        public double VehicleMass_M
        {
            get
            {
                return m_M;
            }
            set
            {
                m_M = value;
            }
        }

        public double RollingResistance_Res
        {
            get
            {
                return m_Res;
            }
            set
            {
                m_Res = value;
            }
        }

        public double AdditionalReactionTime_T
        {
            get
            {
                return m_t;
            }
            set
            {
                m_t = value;
            }
        }

        public double VelocityInterval
        {
            get
            {
                return m_V_Interval;
            }
            set
            {
                m_V_Interval = value;
            }
        }

        public double GravityConstant
        {
            get
            {
                return m_GravityConstant;
            }
            set
            {
                m_GravityConstant = value;
            }
        }

        public double CoefficientOfDeceleration
        {
            get
            {
                return m_CoefficientOfDeceleration;
            }
            set
            {
                m_CoefficientOfDeceleration = value;
            }
        }

        public double MaxCoefficientOfDeceleration
        {
            get
            {
                return m_MaxCoefficientOfDeceleration;
            }
            set
            {
                m_MaxCoefficientOfDeceleration = value;
            }
        }

        public double ReactionTime
        {
            get
            {
                return m_ReactionTime;
            }
            set
            {
                m_ReactionTime = value;
            }
        }

        public double GradeThreshold
        {
            get
            {
                return m_GradeThreshold;
            }
            set
            {
                m_GradeThreshold = value;
            }
        }

        public int RoundingMultiple
        {
            get
            {
                return m_RoundingMultiple;
            }
            set
            {
                m_RoundingMultiple = value;
            }
        }
        #endregion
        /// <summary>
        /// No integrity checks are made.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
    }
    /// <summary>
    /// NamedEntitySetReferencing for SightVisibilitySection
    /// </summary>
    public class SightVisibilitySectionNameSet : NamedEntitySetReferencing
    {
        private IObjectHolder m_xmlFragmentHolder = new ObjectHolder();

        public SightVisibilitySectionNameSet()
        {
        }

        internal static SightVisibilitySectionNameSet Create()
        {
            return new SightVisibilitySectionNameSet();
        }

        internal IObjectHolder XmlFragmentHolder
        {
            get { return m_xmlFragmentHolder; }
            set { m_xmlFragmentHolder = value; }
        }

        /// <summary>
        /// Add a SightVisibilitySectionNamedEntity
        /// </summary>
        internal void Add(string name, SightVisibilitySectionNamedEntity sectionEntity)
        {
            base.Add(name, sectionEntity);
            if(sectionEntity.GetSightLines().Count > 0)
                sectionEntity.XmlFragment = sectionEntity.CreateXml();
        }
        /// <summary>
        /// Gets SightVisibility Section
        /// </summary>
        public IEnumerable<SightVisibilitySectionNamedEntity> SightVisibilitySections
        {
            // Each element is cast in the foreach, so any member of the set that is not a
            // SightVisibilitySectionNamedEntity throws an InvalidCastException during enumeration.
            get
            {
                foreach (SightVisibilitySectionNamedEntity sightVisibilitySection in this)
                    yield return sightVisibilitySection;
            }
        }

        /// <summary>
        /// Gets SightVisibility Section By Name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public SightVisibilitySectionNamedEntity GetByName(string name)
        {
            // Returns null both when the name is not found and when the found entity is of another
            // type, assuming Get returns null for unknown names.
            return Get(name) as SightVisibilitySectionNamedEntity;
        }
    }

    /// <summary>
    /// Wrapper class for XmlFragment to speed up subsequent XML parsing.
    /// </summary>
    public class SpeedTablesXML
    {
        private System.Xml.XmlElement m_xmlElement;

        private System.Collections.Generic.List <SpeedTableXML> m_speedTableList = new System.Collections.Generic.List<SpeedTableXML>();

        private System.Collections.Generic.List<EquationXML> m_italianEquationList = new System.Collections.Generic.List<EquationXML>();
        private System.Collections.Generic.List<EquationXML> m_aashtoEquationList = new System.Collections.Generic.List<EquationXML>();
        private System.Collections.Generic.List<EquationXML> m_australianEquationList = new System.Collections.Generic.List<EquationXML>();
        private System.Collections.Generic.List<EquationXML> m_frenchEquationList = new System.Collections.Generic.List<EquationXML>();

        private const string XML_Attribute_TABLE = "Table";
        private const string XML_Attribute_ITALIAN_SSD = "Italian_SSD";
        private const string XML_Attribute_2011AASHTO_SSD = "AASHTO_2011_SSD";
        private const string XML_Attribute_AUSTRALIAN_SSD = "Australian_SSD";
        private const string XML_Attribute_FRENCH_SSD = "French_ARP_SSD";

        /// <summary>
        /// Defines the SightDistanceSettings file XML
        /// For R2020 and newer settings are version 3.0.0 it has changed due to introduction of the types of SightDistanceMethod
        ///  <SpeedTables>
        ///      <SpeedTables>
        ///
        ///      <SpeedTable name = "name">- a list of speed tables for each type of roadway. Each roadway table shall have a name
        /// 
        ///      <EyePosition interval = "distance" offset = "distance" height = "distance" />
        /// 
        ///      <ObjectPosition interval = "distance" offset = "distance" height = "distance" />
        ///      <SpeedTableEntry speed = "speed" sightDistance = "distance" relaxedDistance = "distance"/>
        ///       :
        ///      </SpeedTable>
        ///      </SpeedTables>
        /// 
        ///      <Methods>
        ///      <SightDistanceMethod methodType = "Table" name = "tableName" >- a list of equation types that can be selected instead of speed tables (Italian_SSD, AASHTO_2011_SSD,Australian_SSD and French_ARP_SSD that each have different equations and thereby different settings. Each method in the list shall have a name
        ///      <EyePosition interval = "distance" offset = "distance" height = "distance" />
        /// 
        ///      <ObjectPosition interval = "distance" offset = "distance" height = "distance" moveTargetToAchieveVisibility = "true" />
        /// <SpeedTableEntry speed = "speed" sightDistance = "distance" relaxedDistance = "distance"/>
        ///       :
        ///      </SpeedTable>
        ///      <SightDistanceMethod methodType = "AASHTO_2011_SSD" name = "equationName">
        /// 
        ///      <EyePosition interval = "distance" offset = "distance" height = "distance" />
        /// 
        ///      <ObjectPosition interval = "distance" offset = "distance" height = "distance" moveTargetToAchieveVisibility = "true" />
        /// 
        ///      <StandardVariables roadType = "roadType">- a new Equation Settings has been defined it contains a menu that 
        ///                         shall display the list of equation types (AASHTO_2011_SSD,Australian_SSD and French_ARP_SSD. Each will display a different
        ///                         a different set of standardVariables
        /// 
        ///      <Ro value = "value" />
        /// 
        ///      <Cx value = "value" />
        /// 
        ///      <S value = "value" />
        /// 
        ///      <M value = "value" />
        /// 
        ///      <Res value = "value" />
        /// 
        ///      <t value = "value" />
        /// 
        ///      <V_interval value = "value" />
        /// 
        ///      <GravityConstant value = "value" />
        /// 
        ///      <CoefficientOfDeceleration value = "value" />
        /// 
        ///      <MaxCoefficientOfDeceleration value = "value" />
        /// 
        ///      <ReactionTime value = "value" />
        /// 
        ///      <GradeThreshold value = "value" />
        /// 
        ///      <RoundingMultiple multiple = "value" />
        /// 
        ///      </StandardVariables>
        ///      </SightDistanceMethod>
        ///      :
        ///      </Methods>
        ///  </SpeedTables>
        /// </summary>

        /// <para>
        /// Constructor.
        /// </para>
        /// <param name="xmlElement">node from the SightDistanceSettings.xml or the DropDownXml node of the SightVisibilitySection</param>
        public SpeedTablesXML(System.Xml.XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            if (xmlElement.Name == "SpeedTables")
            {
                // GetElementsByTagName searches every descendant, not only direct children, so
                // nested SpeedTable elements are included too.
                foreach (var el in m_xmlElement.GetElementsByTagName("SpeedTable"))
                {
                    SpeedTableXML table = new SpeedTableXML(el as System.Xml.XmlElement);

                    m_speedTableList.Add(table);
                }
            }
            else if (xmlElement.Name == "Methods")
            {
                foreach (var el in m_xmlElement.GetElementsByTagName("SightDistanceMethod"))
                {
                    var method = el as System.Xml.XmlElement;
                    // If the methodType attribute is absent, GetAttribute returns an empty string,
                    // which matches no branch below, so that method is dropped. The same happens
                    // with unknown types. Matching is case-sensitive.
                    var methodType = method.GetAttribute("methodType");

                    if (methodType == XML_Attribute_TABLE)
                    {
                        // Table methods are parsed as speed tables, so they read SpeedTableEntry
                        // children rather than standard variables.
                        SpeedTableXML table = new SpeedTableXML(method);

                        m_speedTableList.Add(table);
                    }
                    else if (methodType == XML_Attribute_ITALIAN_SSD)
                    {
                        // Each equation standard keeps its own list, so presets of different
                        // standards never mix. The methodType is parsed again inside EquationXML.
                        EquationXML equation = new EquationXML(method);

                        m_italianEquationList.Add(equation);
                    }
                    else if (methodType == XML_Attribute_2011AASHTO_SSD)
                    {
                        EquationXML equation = new EquationXML(method);

                        m_aashtoEquationList.Add(equation);
                    }
                    else if (methodType == XML_Attribute_AUSTRALIAN_SSD)
                    {
                        EquationXML equation = new EquationXML(method);

                        m_australianEquationList.Add(equation);
                    }
                    else if (methodType == XML_Attribute_FRENCH_SSD)
                    {
                        EquationXML equation = new EquationXML(method);

                        m_frenchEquationList.Add(equation);
                    }
                }
            }
        }

        /// <summary>
        /// Gets All speed tables
        /// A list of speed tables chosen in settings has "Tables" will display for each roadway
        /// </summary>
        public System.Collections.Generic.List<SpeedTableXML> SpeedTableList
        {
            // These getters return the live lists, so callers that modify them change this
            // object's state.
            get { return m_speedTableList; }
        }
        /// <summary>
        /// Gets all Italian SSD equation task
        /// </summary>
        public System.Collections.Generic.List<EquationXML> ItalianEquationList
        {
            get { return m_italianEquationList; }
        }
        /// <summary>
        /// Gets all AASHTO 2011 SSD equation tasks
        /// </summary>
        public System.Collections.Generic.List<EquationXML> AASHTOEquationList
        {
            get { return m_aashtoEquationList; }
        }
        /// <summary>
        /// Gets all Australian SSD equation tasks
        /// </summary>
        public System.Collections.Generic.List<EquationXML> AustralianEquationList
        {
            get { return m_australianEquationList; }
        }
        /// <summary>
        /// Gets all French SSD equation tasks
        /// </summary>
        public System.Collections.Generic.List<EquationXML> FrenchEquationList
        {
            get { return m_frenchEquationList; }
        }
    }
    /// <summary>
    /// Wrapper class for Speed Table node of XmlFragment to speed up subsequent XML parsing.
    /// </summary>
    public class SpeedTableXML
    {
        /// <summary>
        /// Defines the Speed Table XML
        ///      <SpeedTable name = "name">- a list of speed tables for each type of roadway. Each roadway table shall have a name
        ///      <EyePosition interval = "distance" offset = "distance" height = "distance" />
        ///      <ObjectPosition interval = "distance" offset = "distance" height = "distance" />
        ///      <SpeedTableEntry speed = "speed" sightDistance = "distance" relaxedDistance = "distance"/>
        ///       :
        ///      </SpeedTable>
        /// </summary>
        private System.Xml.XmlElement m_xmlElement;

        private string m_name;
        private SightDistanceMethod m_sightDistanceMethod;
        private System.Collections.Generic.List<SpeedTableEntryXML> m_speedTableEntries = new System.Collections.Generic.List<SpeedTableEntryXML>();
        private EyePositionXML m_eyePostion;
        private ObjectPositionXML m_objectPosition;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="xmlElement">Speed Table XML</param>
        public SpeedTableXML(System.Xml.XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            var name = m_xmlElement.GetAttribute("name");
            // GetAttribute returns an empty string rather than null for a missing attribute, so a
            // missing name ends up as an empty name either way.
            if (name != null && name.Length > 0)
            {
                m_name = name;
            }
            else
            {
                m_name = "";
            }

            // The method is always Table, whether this element came from a SpeedTable node or from
            // a SightDistanceMethod node with methodType Table.
            m_sightDistanceMethod = SightDistanceMethod.Table;

            var eyeFlag = false;
            var objectFlag = false;

            // Only direct children are scanned. The loop stops as soon as both positions are
            // found, so for duplicates the first EyePosition and the first ObjectPosition are
            // kept. If either is missing, the whole list is scanned and that property stays null.
            foreach (System.Xml.XmlNode child in m_xmlElement.ChildNodes)
            {
                if (child.Name == "EyePosition")
                {
                    m_eyePostion = new EyePositionXML(child as System.Xml.XmlElement);
                    eyeFlag = true;
                }

                if (child.Name == "ObjectPosition")
                {
                    m_objectPosition = new ObjectPositionXML(child as System.Xml.XmlElement);
                    objectFlag = true;
                }

                if (eyeFlag == true && objectFlag == true)
                    break;
            }

            // Unlike the position scan, this searches all descendants, and every entry is kept in
            // document order. Duplicate speeds are not merged.
            foreach (var el in m_xmlElement.GetElementsByTagName("SpeedTableEntry"))
            {
                SpeedTableEntryXML entry = new SpeedTableEntryXML(el as System.Xml.XmlElement);

                m_speedTableEntries.Add(entry);
            }
        }

        /// <summary>
        /// Gets Name attribute of SpeedTable Node
        /// </summary>
        public string Name
        {
            get { return m_name; }
        }

        /// <summary>
        /// Gets SightDistanceMethod of the associated rule
        /// </summary>
        public SightDistanceMethod SightDistanceMethod
        {
            get { return m_sightDistanceMethod; }
        }

        /// <summary>
        /// Gets EyePosition from XmlFragment.
        /// </summary>
        public EyePositionXML EyePosition
        {
            get { return m_eyePostion; }
        }

        /// <summary>
        /// Gets ObjectPosition from XmlFragment.
        /// </summary>
         public ObjectPositionXML ObjectPosition
        {
            get { return m_objectPosition; }
        }

        /// <summary>
        /// Gets the SpeedTableEntries
        /// </summary>
        public System.Collections.Generic.List<SpeedTableEntryXML> SpeedTableEntries
        {
            get { return m_speedTableEntries; }

        }
    }
    /// <summary>
    /// Wrapper class for Equation Method node of XmlFragment to speed up subsequent XML parsing.
    /// </summary>
    public class EquationXML
    {
        /// <summary>
        /// Defines the equation method XML node
        /// <SightDistanceMethod methodType = "AASHTO_2011_SSD" name = "equationName">
        ///      <EyePosition interval = "distance" offset = "distance" height = "distance" />
        ///      <ObjectPosition interval = "distance" offset = "distance" height = "distance" moveTargetToAchieveVisibility = "true" />
        ///      <StandardVariables roadType = "roadType">- a new Equation Settings has been defined it contains a menu that
        ///                         shall display the list of equation types (AASHTO_2011_SSD,Australian_SSD and French_ARP_SSD. Each will display a different a different set of standardVariables
        ///      <Ro value = "value" />
        ///      <Cx value = "value" />
        ///      <S value = "value" />
        ///      <M value = "value" />
        ///      <Res value = "value" />
        ///      <t value = "value" />
        ///      <V_interval value = "value" />
        ///      <GravityConstant value = "value" />
        ///      <CoefficientOfDeceleration value = "value" />
        ///      <MaxCoefficientOfDeceleration value = "value" />
        ///      <ReactionTime value = "value" />
        ///      <GradeThreshold value = "value" />
        ///      <RoundingMultiple multiple = "value" />
        ///      </StandardVariables>
        ///      </SightDistanceMethod>
        ///      :
        ///      </Methods>
        /// </summary>
        private System.Xml.XmlElement m_xmlElement;

        private string m_name;
        /// <summary>
        /// This initial value is always overwritten below, because every path through the
        /// methodType check assigns the field.
        /// </summary>
        private SightDistanceMethod m_sightDistanceMethod = SightDistanceMethod.AASHTO_2011_SSD;
        private EyePositionXML m_eyePostion;
        private ObjectPositionXML m_objectPosition;
        private StandardVariablesXML m_standardVariables;

        private const string XML_Attribute_TABLE = "Table";
        private const string XML_Attribute_ITALIAN_SSD = "Italian_SSD";
        private const string XML_Attribute_2011AASHTO_SSD = "AASHTO_2011_SSD";
        private const string XML_Attribute_AUSTRALIAN_SSD = "Australian_SSD";
        private const string XML_Attribute_FRENCH_SSD = "French_ARP_SSD";

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="xmlElement">Equation method</param>
        public EquationXML(System.Xml.XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            var name = m_xmlElement.GetAttribute("name");

            if (name != null && name.Length > 0)
            {
                m_name = name;
            }
            else
            {
                m_name = "";
            }

            name = m_xmlElement.GetAttribute("methodType");

            // An empty or unknown methodType maps to Table, although SpeedTablesXML only builds
            // this class for the four equation types.
            if (name != null && name.Length > 0)
            {
                switch (name)
                {
                    case XML_Attribute_ITALIAN_SSD:
                        m_sightDistanceMethod = SightDistanceMethod.Italian_SSD;
                        break;
                    case XML_Attribute_2011AASHTO_SSD:
                        m_sightDistanceMethod = SightDistanceMethod.AASHTO_2011_SSD;
                        break;
                    case XML_Attribute_AUSTRALIAN_SSD:
                        m_sightDistanceMethod = SightDistanceMethod.Australian_SSD;
                        break;
                    case XML_Attribute_FRENCH_SSD:
                        m_sightDistanceMethod = SightDistanceMethod.French_ARP_SSD;
                        break;
                    default:
                        m_sightDistanceMethod = SightDistanceMethod.Table;
                        break;
                }
            }
            else
            {
                m_sightDistanceMethod = SightDistanceMethod.Table;
            }

            // Unlike SpeedTableXML, this scan does not stop early, so for duplicate children the
            // last one is kept. Any missing child leaves its property null.
            foreach (System.Xml.XmlNode child in m_xmlElement.ChildNodes)
            {
                if (child.Name == "EyePosition")
                {
                    m_eyePostion = new EyePositionXML(child as System.Xml.XmlElement);
                }

                if (child.Name == "ObjectPosition")
                {
                    m_objectPosition = new ObjectPositionXML(child as System.Xml.XmlElement);
                }

                if (child.Name == "StandardVariables")
                {
                    // The method is resolved before the children are scanned, so
                    // StandardVariablesXML receives the final method whatever the order of the XML
                    // children.
                    m_standardVariables = new StandardVariablesXML(child as System.Xml.XmlElement, m_sightDistanceMethod);
                }
            }
        }

        /// <summary>
        /// Gets Name attribute of SpeedTable Node
        /// </summary>
        public string Name
        {
            get { return m_name; }
        }

        /// <summary>
        /// The Method for which the StandardVariables are available.
        /// </summary>
        public SightDistanceMethod SightDistanceMethod
        {
            get { return m_sightDistanceMethod; }
        }

        /// <summary>
        /// Gets Eye Position from XmlFragment.
        /// </summary>
        public EyePositionXML EyePosition
        {
            get { return m_eyePostion; }
        }

        /// <summary>
        /// Gets ObjectPosition from XmlFragment.
        /// </summary>
        public ObjectPositionXML ObjectPosition
        {
            get { return m_objectPosition; }
        }

        /// <summary>
        /// Gets the StandardVariables
        /// </summary>
        public StandardVariablesXML StandardVariables
        {
            get { return m_standardVariables; }
        }
    }
    /// <summary>
    /// Wrapper class for SpeedTableEntry node of XmlFragment to speed up subsequent XML parsing.
    /// </summary>
    public class SpeedTableEntryXML : SpeedTableEntry
    {
        /// <summary>
        /// Defines the SpeedTableEntryXML:
        /// <SpeedTable name = "name">- a list of speed tables for each type of roadway. Each roadway table shall have a name
        /// <EyePosition interval = "distance" offset = "distance" height = "distance" />
        /// <ObjectPosition interval = "distance" offset = "distance" height = "distance" />
        /// <SpeedTableEntry speed = "speed" sightDistance = "distance" relaxedDistance = "distance"/>
        ///  :
        /// </SpeedTable>
        /// </summary>
        /// 
        private System.Xml.XmlElement m_xmlElement;

        /// <para>
        /// Constructor.
        /// </para>
        /// <param name="xmlElement">SpeedTableEntry node from XML.</param>
        public SpeedTableEntryXML(System.Xml.XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            var data = m_xmlElement.GetAttribute("speed");
            if (data != null && data.Length > 0)
            {
                // Parsing uses the invariant culture, so the decimal separator must be a period
                // whatever the machine locale. Text that is not a number throws a FormatException,
                // and the exception is not caught here.
                Speed = Convert.ToDouble(data, System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                // A missing or empty attribute becomes 0.0, so a zero speed or distance cannot be
                // told apart from an absent one.
                Speed = 0.0;
            }

            data = m_xmlElement.GetAttribute("sightDistance");
            if (data != null && data.Length > 0)
            {
                SightDistance = Convert.ToDouble(data, System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                SightDistance = 0.0;
            }

            data = m_xmlElement.GetAttribute("relaxedDistance");
            if (data != null && data.Length > 0)
            {
                RelaxedDistance = Convert.ToDouble(data, System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                RelaxedDistance = 0.0;
            }
        }
    }
    /// <summary>
    /// Wrapper class for EyePosition node of XmlFragment to speed up subsequent XML parsing.
    /// </summary>
    public class EyePositionXML : PositionXML
    {
        /// <summary>
        /// Defines the EyePosition XML
        ///      <EyePosition interval = "distance" offset = "distance" height = "distance" />
        /// </summary>
        ///
        /// <para>
        /// Constructor.
        /// </para>
        /// <param name="xmlElement">EyePosition node from XML.</param>
        public EyePositionXML(System.Xml.XmlElement xmlElement) : base(xmlElement) { }
    }
    /// <summary>
    /// Wrapper class for ObjectPosition node of XmlFragment to speed up subsequent XML parsing.
    /// </summary>
    public class ObjectPositionXML : PositionXML
    {
        /// <summary>
        /// Defines the ObjectPosition XML
        ///      <ObjectPosition interval = "distance" offset = "distance" height = "distance" moveTargetToAchieveVisibility = "true" />  
        /// </summary>
        private System.Xml.XmlElement m_xmlElement;
        private bool m_moveTarget;

        /// <para>
        /// Constructor.
        /// </para>
        /// <param name="xmlElement">ObjectPosition node from XML.</param>
        public ObjectPositionXML(System.Xml.XmlElement xmlElement) : base(xmlElement) 
        {
            m_xmlElement = xmlElement;
            var data = m_xmlElement.GetAttribute("moveTargetToAchieveVisibility");
            if (data != null && data.Length > 0)
            {
                // Convert.ToBoolean accepts only "True" or "False" in any letter case. Other text,
                // such as "1" or "yes", throws a FormatException.
                m_moveTarget = Convert.ToBoolean(data, System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                // A missing attribute means the target is not moved.
                m_moveTarget = false;
            }
        }
        /// <summary>
        /// Gets MoveTarget attribute of ObjectPosition Node
        /// </summary>
        public bool MoveTarget
        {
            get { return m_moveTarget; }
        }
    }
    /// <summary>
    /// Wrapper class for Position node of XmlFragment to speed up subsequent XML parsing.
    /// </summary>
    public class PositionXML
    {
        /// <summary>
        /// Defines the Position XML
        /// </summary>
        private System.Xml.XmlElement m_xmlElement;

        private double m_interval;
        private double m_offset;
        private double m_height;

        /// <para>
        /// Constructor.
        /// </para>
        /// <param name="xmlElement">EyePosition/ObjectPosition node from XML.</param>
        public PositionXML(System.Xml.XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            // All three values default to 0.0 when their attribute is missing or empty, and they
            // are parsed with the invariant culture. The offset may be negative. The interval and
            // height are not checked for sign here.
            var data = m_xmlElement.GetAttribute("interval");
            if (data != null && data.Length > 0)
            {
                m_interval = Convert.ToDouble(data, System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                m_interval = 0.0;
            }

            data = m_xmlElement.GetAttribute("offset");
            if (data != null && data.Length > 0)
            {
                m_offset = Convert.ToDouble(data, System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                m_offset = 0.0;
            }

            data = m_xmlElement.GetAttribute("height");
            if (data != null && data.Length > 0)
            {
                m_height = Convert.ToDouble(data, System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                m_height = 0.0;
            }
        }

        /// <summary>
        /// Gets Interval attribute of EyePosition/ObjectPosition Node
        /// </summary>
        public double Interval
        {
            get { return m_interval; }
        }
        /// <summary>
        /// Gets Offset attribute of EyePosition/ObjectPosition Node
        /// </summary>
        public double Offset
        {
            get { return m_offset; }
        }
        /// <summary>
        /// Gets Height attribute of EyePosition/ObjectPosition Node
        /// </summary>
        public double Height
        {
            get { return m_height; }
        }
    }
}
