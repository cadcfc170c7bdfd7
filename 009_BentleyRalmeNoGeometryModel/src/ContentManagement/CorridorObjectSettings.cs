/*
 * Holds corridor display and editing settings. These are scalar flags and factors, four links to
 * other object settings, and eight links to element templates. Initialize fills every scalar field
 * with a default, choosing contour intervals and handle spacing by unit system. Each link lives in
 * an IObjectHolder and is read back with an as-cast, so an empty or mismatched holder reads as
 * null. Element templates are stored only through setters that pass the value through the given
 * model's root file. OnCopyFrom reuses those setters, together with the content model's library
 * import, to bring a library source's links into a target model.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class CorridorObjectSettings : ApplicationObjectSettings
    {
        #region Constants
        #endregion

        #region Private Fields

        /// <summary>
        /// These are display and behaviour flags. They read false, the C# default, until Initialize
        /// runs, and Initialize gives all fifteen an explicit value.
        /// </summary>
        private bool m_horizontalCardinalPointsDisplay;
        private bool m_verticalCardinalPointsDisplay;
        private bool m_externalControlPoints;
        private bool m_enableClipping;
        private bool m_topMeshDisplay;
        private bool m_bottomMeshDisplay;
        private bool m_componentsDisplay;
        private bool m_linearFeaturesDisplay;
        private bool m_includeNullPointLinearFeaturesDisplay;
        private bool m_majorContourDisplay;
        private bool m_minorContourDisplay;
        private bool m_transverseDisplay;
        private bool m_densifyHorizontal;
        private bool m_densifyVertical;
        private bool m_enablePerpendicularTemplateDrops;

        /// <summary>
        /// These are the numeric settings. Initialize sets all eight: five to fixed values and
        /// three by unit system. No setter below checks ranges, so zero or negative values are
        /// stored as given.
        /// </summary>
        private double m_templateDropIntervalMultiplier;
        private double m_majorContourInterval;
        private double m_minorContourInterval;
        private double m_corridorHandleLengthFactor;
        private double m_corridorHandleSpacing;
        private double m_singleStationDropHandleLengthFactor;
        private double m_templateDropHandleLengthFactor;
        private double m_transitionHandleLengthFactor;

        /// <summary>
        /// The holders are created at construction, so every accessor can dereference them without
        /// a null check. They start empty, so the matching ObjectSettings properties read null
        /// until something is assigned.
        /// </summary>
        private IObjectHolder m_topMeshObjectSettingsHolder = new ObjectHolder();
        private IObjectHolder m_bottomMeshObjectSettingsHolder = new ObjectHolder();
        private IObjectHolder m_majorContourObjectSettingsHolder = new ObjectHolder();
        private IObjectHolder m_minorContourObjectSettingsHolder = new ObjectHolder();
        #endregion

        #region Properties
        /// <summary>
        /// Returns a new instance directly. Its scalar fields hold C# defaults (false and 0.0)
        /// until Initialize is run on it.
        /// </summary>
        public static CorridorObjectSettings Create()
        {
            return new CorridorObjectSettings();
        }

        /// <summary>
        /// Writes only scalar fields; holders and the templates they reference are left as they
        /// are. Tracing both branches: isMetric true gives major 1.0, minor 0.2 and spacing 35.0,
        /// while false gives 5.0, 1.0 and 117.0. In both cases the minor interval is one fifth of
        /// the major (1.0 / 0.2 = 5, 5.0 / 1.0 = 5).
        /// </summary>
        protected override void Initialize(bool isMetric)
        {
            m_horizontalCardinalPointsDisplay = true;
            m_verticalCardinalPointsDisplay = false;
            m_externalControlPoints = true;
            m_enableClipping = true;
            m_topMeshDisplay = false;
            m_bottomMeshDisplay = false;
            m_componentsDisplay = true;
            m_linearFeaturesDisplay = true;
            m_includeNullPointLinearFeaturesDisplay = false;
            m_majorContourDisplay = false;
            m_minorContourDisplay = false;
            m_transverseDisplay = false;
            m_densifyHorizontal = true;
            m_densifyVertical = false;
            m_enablePerpendicularTemplateDrops = false;

            // The three handle-length factors for single station drops, template drops and
            // transitions share 0.9, while the corridor handle factor is lower at 0.3.
            m_templateDropIntervalMultiplier = 1.0;
            m_corridorHandleLengthFactor = 0.3;
            m_singleStationDropHandleLengthFactor = 0.9;
            m_templateDropHandleLengthFactor = 0.9;
            m_transitionHandleLengthFactor = 0.9;

            if (isMetric)
            {
                m_majorContourInterval = 1.0;
                m_minorContourInterval = 0.2;
                m_corridorHandleSpacing = 35.0;
            }
            else
            {
                m_majorContourInterval = 5.0;
                m_minorContourInterval = 1.0;
                m_corridorHandleSpacing = 117.0;
            }
        }

        /// <summary>
        /// Copies only references from a library source, never scalar flags or factors; those are
        /// not touched by this override. Each reference is copied only when the source has one, so
        /// a null on the source side keeps whatever the target already held instead of clearing it.
        /// </summary>
        protected override void OnCopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel.ContentManagementModel targetModel, IObjectTracker libraryObjectSpace, ApplicationObjectSettings sourceObjectSetting)
        {
            // If the source is some other settings type, the cast yields null and the method
            // returns with nothing changed.
            var sourceCorridorObject = sourceObjectSetting as CorridorObjectSettings;
            if (sourceCorridorObject == null)
                return;

            // Linked object settings are not assigned directly. They pass through
            // AddObjectSettingsFromLibrary with the target and library object spaces, and the
            // target stores whatever that call returns.
            if (sourceCorridorObject.TopMeshObjectSettings != null)
                TopMeshObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceCorridorObject.TopMeshObjectSettings);
            if (sourceCorridorObject.BottomMeshObjectSettings != null)
                BottomMeshObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceCorridorObject.BottomMeshObjectSettings);
            if (sourceCorridorObject.MajorContourObjectSettings != null)
                MajorContourObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceCorridorObject.MajorContourObjectSettings);
            if (sourceCorridorObject.MinorContourObjectSettings != null)
                MinorContourObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceCorridorObject.MinorContourObjectSettings);

            // Templates are read through the private getters on the source instance, which this
            // class can reach. They are stored through the public setters with the target's
            // CivilModel, so each is resolved by the target model's root file. If that model or
            // its root file is null, every setter silently does nothing.
            if (sourceCorridorObject.CorridorElementTemplate != null)
                SetCorridorElementTemplate(targetModel.CivilModel, sourceCorridorObject.CorridorElementTemplate);
            if (sourceCorridorObject.TemplateDropElementTemplate != null)
                SetTemplateDropElementTemplate(targetModel.CivilModel, sourceCorridorObject.TemplateDropElementTemplate);
            if (sourceCorridorObject.PointControlElementTemplate != null)
                SetPointControlElementTemplate(targetModel.CivilModel, sourceCorridorObject.PointControlElementTemplate);
            if (sourceCorridorObject.KeyStationElementTemplate != null)
                SetKeyStationElementTemplate(targetModel.CivilModel, sourceCorridorObject.KeyStationElementTemplate);
            if (sourceCorridorObject.EndConditionExceptionElementTemplate != null)
                SetEndConditionExceptionElementTemplate(targetModel.CivilModel, sourceCorridorObject.EndConditionExceptionElementTemplate);
            if (sourceCorridorObject.SecondaryAlignmentElementTemplate != null)
                SetSecondaryAlignmentElementTemplate(targetModel.CivilModel, sourceCorridorObject.SecondaryAlignmentElementTemplate);
            if (sourceCorridorObject.SingleStationDropElementTemplate != null)
                SetSingleStationDropElementTemplate(targetModel.CivilModel, sourceCorridorObject.SingleStationDropElementTemplate);
            if (sourceCorridorObject.TransitionElementTemplate != null)
                SetTransitionElementTemplate(targetModel.CivilModel, sourceCorridorObject.TransitionElementTemplate);
        }
        /// <summary>
        /// Plain pass-through with no validation. Initialize sets it to 1.0.
        /// </summary>
        public double TemplateDropIntervalMultiplier
        {
            get { return m_templateDropIntervalMultiplier; }
            set { m_templateDropIntervalMultiplier = value; }
        }
        public bool HorizontalCardinalPointsDisplay
        {
            get { return m_horizontalCardinalPointsDisplay; }
            set { m_horizontalCardinalPointsDisplay = value; }
        }
        public bool VerticalCardinalPointsDisplay
        {
            get { return m_verticalCardinalPointsDisplay; }
            set { m_verticalCardinalPointsDisplay = value; }
        }
        public bool ExternalControlPoints
        {
            get { return m_externalControlPoints; }
            set { m_externalControlPoints = value; }
        }
        public bool DensifyHorizontal
        {
            get { return m_densifyHorizontal; }
            set { m_densifyHorizontal = value; }
        }
        /// <summary>
        /// Computed on every read, so it follows the current unit settings. It converts the default
        /// curve stroking from metres to master units by dividing by the metres-per-master-unit
        /// factor. For example, a factor of 0.3048 gives 1 / 0.3048 ≈ 3.2808, so a 1.0 m stroke
        /// reads as about 3.28 units. It does not depend on the DensifyHorizontal flag.
        /// </summary>
        public double DensifyHorizontalValue
        {
            get
            {
                // This is double division. If the factor were 0 the result would be positive
                // infinity rather than an exception, and that infinity would carry into the
                // returned value.
                double metersToMU = 1.0 / FormatSettingsConstants.GetMasterUnitsToMeters();
                return Helpers.DefaultCurveStroking * metersToMU;
            }
        }

        public bool DensifyVertical
        {
            get { return m_densifyVertical; }
            set { m_densifyVertical = value; }
        }
        /// <summary>
        /// Same metres-to-master-units conversion as DensifyHorizontalValue, but applied to the
        /// default profile stroking. Like the horizontal value, it is recalculated on each read and
        /// never stored.
        /// </summary>
        public double DensifyVerticalValue
        {
            get
            {
                double metersToMU = 1.0 / FormatSettingsConstants.GetMasterUnitsToMeters();
                return Helpers.DefaultProfileStroking * metersToMU;
            }
        }
        public bool EnableClipping
        {
            get { return m_enableClipping; }
            set { m_enableClipping = value; }
        }
        public bool EnablePerpendicularTemplateDrops
        {
            get { return m_enablePerpendicularTemplateDrops; }
            set { m_enablePerpendicularTemplateDrops = value; }
        }
        public bool TopMeshDisplay
        {
            get { return m_topMeshDisplay; }
            set { m_topMeshDisplay = value; }
        }
        public bool BottomMeshDisplay
        {
            get { return m_bottomMeshDisplay; }
            set { m_bottomMeshDisplay = value; }
        }
        public bool ComponentsDisplay
        {
            get { return m_componentsDisplay; }
            set { m_componentsDisplay = value; }
        }
        public bool LinearFeaturesDisplay
        {
            get { return m_linearFeaturesDisplay; }
            set { m_linearFeaturesDisplay = value; }
        }
        public bool IncludeNullPointLinearFeaturesDisplay
        {
            get { return m_includeNullPointLinearFeaturesDisplay; }
            set { m_includeNullPointLinearFeaturesDisplay = value; }
        }
        public bool MajorContourDisplay
        {
            get { return m_majorContourDisplay; }
            set { m_majorContourDisplay = value; }
        }
        public bool MinorContourDisplay
        {
            get { return m_minorContourDisplay; }
            set { m_minorContourDisplay = value; }
        }
        public bool TransverseDisplay
        {
            get { return m_transverseDisplay; }
            set { m_transverseDisplay = value; }
        }
        public double MajorContourInterval
        {
            get { return m_majorContourInterval; }
            set { m_majorContourInterval = value; }
        }
        public double MinorContourInterval
        {
            get { return m_minorContourInterval; }
            set { m_minorContourInterval = value; }
        }
        /// <summary>
        /// The as-cast returns null both when the holder is empty and when it holds something that
        /// is not ObjectSettings. The setter stores any value, including null, which clears the
        /// link.
        /// </summary>
        public ObjectSettings TopMeshObjectSettings
        {
            get
            {
                return m_topMeshObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                m_topMeshObjectSettingsHolder.ObjectReference = value;
            }
        }
        public ObjectSettings BottomMeshObjectSettings
        {
            get
            {
                return m_bottomMeshObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                m_bottomMeshObjectSettingsHolder.ObjectReference = value;
            }
        }
        public ObjectSettings MajorContourObjectSettings
        {
            get
            {
                return m_majorContourObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                m_majorContourObjectSettingsHolder.ObjectReference = value;
            }
        }
        public ObjectSettings MinorContourObjectSettings
        {
            get
            {
                return m_minorContourObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                m_minorContourObjectSettingsHolder.ObjectReference = value;
            }
        }

        /// <summary>
        /// The holder is created with the instance, so the template getter and setters below can
        /// use it straight away. It stays empty until one of the setters succeeds.
        /// </summary>
        private IObjectHolder m_corridorElementTemplateHolder = new ObjectHolder();
        /// <summary>
        /// Private. It is read by CorridorElementTemplatePath and, on a source instance, by
        /// OnCopyFrom. It returns null when the holder is empty or holds a non-template object.
        /// </summary>
        private ElementTemplate CorridorElementTemplate
        {
            get
            {
                return m_corridorElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        /// <summary>
        /// Stores whatever the model's root file returns for the path. When the model or its root
        /// file is null, the call returns without touching the holder, so the previous template
        /// stays. The path string is passed on as given; null or empty is not checked here.
        /// </summary>
        public void SetCorridorElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_corridorElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        /// <summary>
        /// Like the path overload, but starts from an existing template. The holder keeps the root
        /// file's result rather than the passed object, which lets OnCopyFrom hand over a library
        /// template and get one from the target model instead.
        /// </summary>
        public void SetCorridorElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_corridorElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        /// <summary>
        /// Returns the held template's Path, or an empty string when no template is held, so an
        /// unset template never shows up as null here.
        /// </summary>
        public string CorridorElementTemplatePath
        {
            get
            {
                if (CorridorElementTemplate != null)
                    return CorridorElementTemplate.Path;
                return string.Empty;
            }
        }
        /// <summary>
        /// No range check. Initialize sets it to 0.3.
        /// </summary>
        public double CorridorHandleLengthFactor
        {
            get { return m_corridorHandleLengthFactor; }
            set { m_corridorHandleLengthFactor = value; }
        }
        /// <summary>
        /// Initialize sets this to 35.0 for metric and 117.0 otherwise. The setter accepts any
        /// value.
        /// </summary>
        public double CorridorHandleSpacing
        {
            get { return m_corridorHandleSpacing; }
            set { m_corridorHandleSpacing = value; }
        }

        private IObjectHolder m_singleStationDropElementTemplateHolder = new ObjectHolder();
        private ElementTemplate SingleStationDropElementTemplate
        {
            get
            {
                return m_singleStationDropElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        /// <summary>
        /// Follows the same rule as the corridor setters: a null model or null root file leaves the
        /// current single station drop template in place.
        /// </summary>
        public void SetSingleStationDropElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_singleStationDropElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public void SetSingleStationDropElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_singleStationDropElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        /// <summary>
        /// Reports an empty string until a single station drop template has been stored through one
        /// of the two setters or OnCopyFrom.
        /// </summary>
        public string SingleStationDropElementTemplatePath
        {
            get
            {
                if (SingleStationDropElementTemplate != null)
                    return SingleStationDropElementTemplate.Path;
                return string.Empty;
            }
        }
        /// <summary>
        /// Initialize sets 0.9, the same default as the template drop and transition factors.
        /// </summary>
        public double SingleStationDropHandleLengthFactor
        {
            get { return m_singleStationDropHandleLengthFactor; }
            set { m_singleStationDropHandleLengthFactor = value; }
        }

        private IObjectHolder m_templateDropElementTemplateHolder = new ObjectHolder();
        private ElementTemplate TemplateDropElementTemplate
        {
            get
            {
                return m_templateDropElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        /// <summary>
        /// Template drop templates are resolved through the given model's root file. A missing
        /// model or root file is ignored without error.
        /// </summary>
        public void SetTemplateDropElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_templateDropElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public void SetTemplateDropElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_templateDropElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public string TemplateDropElementTemplatePath
        {
            get
            {
                if (TemplateDropElementTemplate != null)
                    return TemplateDropElementTemplate.Path;
                return string.Empty;
            }
        }
        /// <summary>
        /// Initialize sets 0.9. Its value is stored separately from TemplateDropIntervalMultiplier,
        /// and the two do not affect each other in this class.
        /// </summary>
        public double TemplateDropHandleLengthFactor
        {
            get { return m_templateDropHandleLengthFactor; }
            set { m_templateDropHandleLengthFactor = value; }
        }

        private IObjectHolder m_transitionElementTemplateHolder = new ObjectHolder();
        private ElementTemplate TransitionElementTemplate
        {
            get
            {
                return m_transitionElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        /// <summary>
        /// Transition templates follow the same null-model rule: nothing is stored when the model
        /// or its root file is absent.
        /// </summary>
        public void SetTransitionElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_transitionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public void SetTransitionElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_transitionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public string TransitionElementTemplatePath
        {
            get
            {
                if (TransitionElementTemplate != null)
                    return TransitionElementTemplate.Path;
                return string.Empty;
            }
        }
        /// <summary>
        /// Initialize sets 0.9, with no range check on assignment.
        /// </summary>
        public double TransitionHandleLengthFactor
        {
            get { return m_transitionHandleLengthFactor; }
            set { m_transitionHandleLengthFactor = value; }
        }
        /// <summary>
        /// The point control, key station, end condition exception and secondary alignment
        /// templates have no handle-length factor of their own. Each has only its holder, a private
        /// getter, two setters and a path property.
        /// </summary>
        private IObjectHolder m_pointControlElementTemplateHolder = new ObjectHolder();
        private ElementTemplate PointControlElementTemplate
        {
            get
            {
                return m_pointControlElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        public void SetPointControlElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_pointControlElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public void SetPointControlElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_pointControlElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        /// <summary>
        /// Empty string when no point control template is held, otherwise the template's Path.
        /// </summary>
        public string PointControlElementTemplatePath
        {
            get
            {
                if (PointControlElementTemplate != null)
                    return PointControlElementTemplate.Path;
                return string.Empty;
            }
        }
        private IObjectHolder m_keyStationElementTemplateHolder = new ObjectHolder();
        private ElementTemplate KeyStationElementTemplate
        {
            get
            {
                return m_keyStationElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        /// <summary>
        /// Resolves a key station template from a path through the model's root file. It does
        /// nothing when the model or root file is null.
        /// </summary>
        public void SetKeyStationElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_keyStationElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public void SetKeyStationElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_keyStationElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public string KeyStationElementTemplatePath
        {
            get
            {
                if (KeyStationElementTemplate != null)
                    return KeyStationElementTemplate.Path;
                return string.Empty;
            }
        }
        private IObjectHolder m_endConditionExceptionElementTemplateHolder = new ObjectHolder();
        private ElementTemplate EndConditionExceptionElementTemplate
        {
            get
            {
                return m_endConditionExceptionElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        /// <summary>
        /// Same storage rule for end condition exception templates: the holder keeps the root
        /// file's result, and a null model leaves it unchanged.
        /// </summary>
        public void SetEndConditionExceptionElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_endConditionExceptionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public void SetEndConditionExceptionElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_endConditionExceptionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public string EndConditionExceptionElementTemplatePath
        {
            get
            {
                if (EndConditionExceptionElementTemplate != null)
                    return EndConditionExceptionElementTemplate.Path;
                return string.Empty;
            }
        }
        private IObjectHolder m_secondaryAlignmentElementTemplateHolder = new ObjectHolder();
        private ElementTemplate SecondaryAlignmentElementTemplate
        {
            get
            {
                return m_secondaryAlignmentElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }
        /// <summary>
        /// Secondary alignment templates are resolved the same way. OnCopyFrom calls the template
        /// overload, not this path overload.
        /// </summary>
        public void SetSecondaryAlignmentElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_secondaryAlignmentElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public void SetSecondaryAlignmentElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null) ? model.RootFile : null;
            if (rootFile != null)
            {
                m_secondaryAlignmentElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
            }
        }
        public string SecondaryAlignmentElementTemplatePath
        {
            get
            {
                if (SecondaryAlignmentElementTemplate != null)
                    return SecondaryAlignmentElementTemplate.Path;
                return string.Empty;
            }
        }
        #region internal properties
        /// <summary>
        /// Replaces the holder object itself rather than its content. Every public accessor reads
        /// through the field, so the new holder's content becomes visible at once. Assigning null
        /// would make the ObjectSettings getter and setter throw NullReferenceException. If one
        /// holder were given to two settings instances, assigning through either would change both.
        /// </summary>
        internal IObjectHolder TopMeshObjectSettingsHolder
        {
            get { return m_topMeshObjectSettingsHolder; }
            set { m_topMeshObjectSettingsHolder = value; }
        }
        internal IObjectHolder BottomMeshObjectSettingsHolder
        {
            get { return m_bottomMeshObjectSettingsHolder; }
            set { m_bottomMeshObjectSettingsHolder = value; }
        }
        internal IObjectHolder MajorContourObjectSettingsHolder
        {
            get { return m_majorContourObjectSettingsHolder; }
            set { m_majorContourObjectSettingsHolder = value; }
        }
        internal IObjectHolder MinorContourObjectSettingsHolder
        {
            get { return m_minorContourObjectSettingsHolder; }
            set { m_minorContourObjectSettingsHolder = value; }
        }
        /// <summary>
        /// Element template holders follow the same rule. The private template getters, the Path
        /// properties and both setter overloads all dereference whichever holder is set here, so it
        /// must not be null.
        /// </summary>
        internal IObjectHolder CorridorElementTemplateHolder
        {
            get { return m_corridorElementTemplateHolder; }
            set { m_corridorElementTemplateHolder = value; }
        }
        internal IObjectHolder SingleStationDropElementTemplateHolder
        {
            get { return m_singleStationDropElementTemplateHolder; }
            set { m_singleStationDropElementTemplateHolder = value; }
        }
        internal IObjectHolder TemplateDropElementTemplateHolder
        {
            get { return m_templateDropElementTemplateHolder; }
            set { m_templateDropElementTemplateHolder = value; }
        }
        internal IObjectHolder TransitionElementTemplateHolder
        {
            get { return m_transitionElementTemplateHolder; }
            set { m_transitionElementTemplateHolder = value; }
        }
        internal IObjectHolder PointControlElementTemplateHolder
        {
            get { return m_pointControlElementTemplateHolder; }
            set { m_pointControlElementTemplateHolder = value; }
        }
        internal IObjectHolder KeyStationElementTemplateHolder
        {
            get { return m_keyStationElementTemplateHolder; }
            set { m_keyStationElementTemplateHolder = value; }
        }
        internal IObjectHolder EndConditionExceptionElementTemplateHolder
        {
            get { return m_endConditionExceptionElementTemplateHolder; }
            set { m_endConditionExceptionElementTemplateHolder = value; }
        }
        internal IObjectHolder SecondaryAlignmentElementTemplateHolder
        {
            get { return m_secondaryAlignmentElementTemplateHolder; }
            set { m_secondaryAlignmentElementTemplateHolder = value; }
        }
        #endregion
        #endregion Properties

    }
}
