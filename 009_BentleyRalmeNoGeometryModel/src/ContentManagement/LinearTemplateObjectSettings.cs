/*
 * Holds the settings for linear templates. These cover display and clipping flags, contour
 * intervals, handle length factors and spacing, four referenced object settings (top and bottom
 * mesh, major and minor contours) and three element templates (corridor, template drop, point
 * control). Initialize fills every value field, choosing contour intervals and handle spacing by
 * whether the drawing is metric. Each referenced object sits in its own IObjectHolder, and the
 * public properties read and write that holder's ObjectReference. Element templates are set only
 * through methods that resolve them in a CivilModel's root file, and they are read back as paths.
 * Copying from a library brings over only the references, not the flags or numbers.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class LinearTemplateObjectSettings : ApplicationObjectSettings
    {
        public static LinearTemplateObjectSettings Create()
        {
            return new LinearTemplateObjectSettings();
        }

        /// <summary>
        /// Assigns every value field, so calling it again overwrites earlier edits. Of the flags,
        /// only EnableClipping, ComponentsDisplay and LinearFeaturesDisplay start true.
        /// </summary>
        protected override void Initialize(bool isMetric)
        {
            this.m_externalControlPoints = false;
            this.m_enableClipping = true;
            this.m_topMeshDisplay = false;
            this.m_bottomMeshDisplay = false;
            // Both mesh displays and both contour displays start off, so fresh settings show
            // components and linear features only.
            this.m_componentsDisplay = true;
            this.m_linearFeaturesDisplay = true;
            this.m_includeNullPointLinearFeaturesDisplay = false;
            this.m_majorContourDisplay = false;
            this.m_minorContourDisplay = false;
            this.m_transverseDisplay = false;
            this.m_enablePerpendicularTemplateDrops = false;

            // Both length factors are the same for metric and imperial drawings.
            this.m_corridorHandleLengthFactor = 0.3;
            this.m_templateDropHandleLengthFactor = 0.9;
            // Only the intervals and handle spacing differ by unit system. The minor interval is a
            // fifth of the major one in both branches: 0.2 of 1.0, and 1.0 of 5.0.
            if (isMetric)
            {
                this.m_majorContourInterval = 1.0;
                this.m_minorContourInterval = 0.2;
                this.m_corridorHandleSpacing = 35.0;
            }
            else
            {
                this.m_majorContourInterval = 5.0;
                this.m_minorContourInterval = 1.0;
                this.m_corridorHandleSpacing = 117.0;
            }
        }

        /// <summary>
        /// Does not call the base copy. Each reference is replaced only when the source has one, so
        /// a null on the source leaves this instance's current reference in place.
        /// </summary>
        protected override void OnCopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel.ContentManagementModel targetModel, IObjectTracker libraryObjectSpace, ApplicationObjectSettings sourceObjectSetting)
        {
            // A source of another type, or null, makes the copy return with nothing changed.
            var sourceLinearTemplateObjectSettings = sourceObjectSetting as LinearTemplateObjectSettings;

            if (sourceLinearTemplateObjectSettings == null)
            {
                return;
            }

            // Referenced object settings are brought into the target model through
            // AddObjectSettingsFromLibrary, and the holder stores that returned object, not the
            // library one.
            if (sourceLinearTemplateObjectSettings.TopMeshObjectSettings != null)
            {
                TopMeshObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceLinearTemplateObjectSettings.TopMeshObjectSettings);
            }
            // The four references are handled independently, so a source with only contour
            // settings updates only the contour holders.
            if (sourceLinearTemplateObjectSettings.BottomMeshObjectSettings != null)
            {
                BottomMeshObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceLinearTemplateObjectSettings.BottomMeshObjectSettings);
            }
            if (sourceLinearTemplateObjectSettings.MajorContourObjectSettings != null)
            {
                MajorContourObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceLinearTemplateObjectSettings.MajorContourObjectSettings);
            }
            if (sourceLinearTemplateObjectSettings.MinorContourObjectSettings != null)
            {
                MinorContourObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, sourceLinearTemplateObjectSettings.MinorContourObjectSettings);
            }

            // Templates are resolved in the target's CivilModel root file. If that model or its
            // root file is null, the setter does nothing and the old template stays.
            if (sourceLinearTemplateObjectSettings.CorridorElementTemplate != null)
            {
                SetCorridorElementTemplate(targetModel.CivilModel, sourceLinearTemplateObjectSettings.CorridorElementTemplate);
            }

            // Each template is handled separately, so a source with only a corridor template
            // leaves the template drop and point control references untouched.
            if (sourceLinearTemplateObjectSettings.TemplateDropElementTemplate != null)
            {
                SetTemplateDropElementTemplate(targetModel.CivilModel, sourceLinearTemplateObjectSettings.TemplateDropElementTemplate);
            }

            if (sourceLinearTemplateObjectSettings.PointControlElementTemplate != null)
            {
                SetPointControlElementTemplate(targetModel.CivilModel, sourceLinearTemplateObjectSettings.PointControlElementTemplate);
            }

        }

        #region <editor-fold desc="Clipping Properties">
        private bool m_enableClipping;
        /// <summary>
        /// Gets and sets a value indicating whether or not corridors should use this setting to perform clipping button operations.
        /// </summary>
        public bool EnableClipping
        {
            get
            {
                return m_enableClipping;
            }
            set
            {
                m_enableClipping = value;
            }
        }

        /// <summary>
        /// Initialize sets this false, so perpendicular drops are off for new settings until
        /// enabled.
        /// </summary>
        private bool m_enablePerpendicularTemplateDrops;
        /// <summary>
        /// Gets and sets a value indicating whether or not corridors will perform perpendicular template drops.
        /// </summary>
        public bool EnablePerpendicularTemplateDrops
        {
            get
            {
                return m_enablePerpendicularTemplateDrops;
            }
            set
            {
                m_enablePerpendicularTemplateDrops = value;
            }
        }
        #endregion

        #region <editor-fold desc="Display Properties">
        /// <summary>
        /// None of the display flags are copied in OnCopyFrom; their values come from Initialize or
        /// from later property writes.
        /// </summary>
        private bool m_externalControlPoints;
        /// <summary>
        /// True if external control points should be displayed, false otherwise.
        /// </summary>
        public bool ExternalControlPoints
        {
            get { return m_externalControlPoints; }
            set { m_externalControlPoints = value; }
        }

        private bool m_topMeshDisplay;
        /// <summary>
        /// True if top mesh should be displayed, false otherwise.
        /// </summary>
        public bool TopMeshDisplay
        {
            get { return m_topMeshDisplay; }
            set { m_topMeshDisplay = value; }
        }

        private bool m_bottomMeshDisplay;
        /// <summary>
        /// True if bottom mesh should be displayed, false otherwise.
        /// </summary>
        public bool BottomMeshDisplay
        {
            get { return m_bottomMeshDisplay; }
            set { m_bottomMeshDisplay = value; }
        }

        private bool m_componentsDisplay;
        /// <summary>
        /// True if components should be displayed, false otherwise.
        /// </summary>
        public bool ComponentsDisplay
        {
            get { return m_componentsDisplay; }
            set { m_componentsDisplay = value; }
        }

        private bool m_linearFeaturesDisplay;
        /// <summary>
        /// True if linear features should be displayed, false otherwise.
        /// </summary>
        public bool LinearFeaturesDisplay
        {
            get { return m_linearFeaturesDisplay; }
            set { m_linearFeaturesDisplay = value; }
        }

        private bool m_includeNullPointLinearFeaturesDisplay;
        /// <summary>
        /// True if include null point linear features should be displayed, false otherwise.
        /// </summary>
        public bool IncludeNullPointLinearFeaturesDisplay
        {
            get { return m_includeNullPointLinearFeaturesDisplay; }
            set { m_includeNullPointLinearFeaturesDisplay = value; }
        }

        private bool m_majorContourDisplay;
        /// <summary>
        /// True if major contours should be displayed, false otherwise.
        /// </summary>
        public bool MajorContourDisplay
        {
            get { return m_majorContourDisplay; }
            set { m_majorContourDisplay = value; }
        }

        private bool m_minorContourDisplay;
        /// <summary>
        /// True if minor contours should be displayed, false otherwise.
        /// </summary>
        public bool MinorContourDisplay
        {
            get { return m_minorContourDisplay; }
            set { m_minorContourDisplay = value; }
        }

        private bool m_transverseDisplay;
        /// <summary>
        /// True if transverse components should be displayed, false otherwise.
        /// </summary>
        public bool TransverseDisplay
        {
            get { return m_transverseDisplay; }
            set { m_transverseDisplay = value; }
        }

        /// <summary>
        /// Initialize sets this by unit system, and OnCopyFrom leaves it unchanged.
        /// </summary>
        private double m_majorContourInterval;
        /// <summary>
        /// Major contour interval. Depends on whether dgn is Metric or not
        /// </summary>
        public double MajorContourInterval
        {
            get { return m_majorContourInterval; }
            set { m_majorContourInterval = value; }
        }

        private double m_minorContourInterval;
        /// <summary>
        /// Minor contour interval. Depends on whether dgn is Metric or not
        /// </summary>
        public double MinorContourInterval
        {
            get { return m_minorContourInterval; }
            set { m_minorContourInterval = value; }
        }
        #endregion

        #region <editor-fold desc="ObjectSettings properties">
        /// <summary>
        /// Created per instance, so the ObjectSettings properties below have a holder before
        /// anything is assigned. The internal setter replaces the holder itself; the properties
        /// dereference it with no null check, so it must not be set to null.
        /// </summary>
        private IObjectHolder m_topMeshObjectSettingsHolder = new ObjectHolder();
        internal IObjectHolder TopMeshObjectSettingsHolder
        {
            get
            {
                return m_topMeshObjectSettingsHolder;
            }
            set
            {
                m_topMeshObjectSettingsHolder = value;
            }
        }

        private IObjectHolder m_bottomMeshObjectSettingsHolder = new ObjectHolder();
        internal IObjectHolder BottomMeshObjectSettingsHolder
        {
            get
            {
                return m_bottomMeshObjectSettingsHolder;
            }
            set
            {
                m_bottomMeshObjectSettingsHolder = value;
            }
        }

        private IObjectHolder m_majorContourObjectSettingsHolder = new ObjectHolder();
        internal IObjectHolder MajorContourObjectSettingsHolder
        {
            get
            {
                return m_majorContourObjectSettingsHolder;
            }
            set
            {
                m_majorContourObjectSettingsHolder = value;
            }
        }

        private IObjectHolder m_minorContourObjectSettingsHolder = new ObjectHolder();
        internal IObjectHolder MinorContourObjectSettingsHolder
        {
            get
            {
                return m_minorContourObjectSettingsHolder;
            }
            set
            {
                m_minorContourObjectSettingsHolder = value;
            }
        }

        /// <summary>
        /// The element template holders follow the same pattern. Only the Set...Template and
        /// Set...TemplatePath methods write them, and only the private template getters read them.
        /// </summary>
        private IObjectHolder m_corridorElementTemplateHolder = new ObjectHolder();

        internal IObjectHolder CorridorElementTemplateHolder
        {
            get
            {
                return m_corridorElementTemplateHolder;
            }
            set
            {
                m_corridorElementTemplateHolder = value;
            }
        }

        private IObjectHolder m_templateDropElementTemplateHolder = new ObjectHolder();

        internal IObjectHolder TemplateDropElementTemplateHolder
        {
            get
            {
                return m_templateDropElementTemplateHolder;
            }
            set
            {
                m_templateDropElementTemplateHolder = value;
            }
        }

        private IObjectHolder m_pointControlElementTemplateHolder = new ObjectHolder();

        internal IObjectHolder PointControlElementTemplateHolder
        {
            get
            {
                return m_pointControlElementTemplateHolder;
            }
            set
            {
                m_pointControlElementTemplateHolder = value;
            }
        }

        /// <summary>
        /// The getter casts with as, so a holder that references anything other than ObjectSettings
        /// reads as null. The setter stores the value, null included, without checks.
        /// </summary>
        public ObjectSettings TopMeshObjectSettings
        {
            get
            {
                return this.TopMeshObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                this.TopMeshObjectSettingsHolder.ObjectReference = value;
            }
        }

        public ObjectSettings BottomMeshObjectSettings
        {
            get
            {
                return this.BottomMeshObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                this.BottomMeshObjectSettingsHolder.ObjectReference = value;
            }
        }
        public ObjectSettings MajorContourObjectSettings
        {
            get
            {
                return this.MajorContourObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                this.MajorContourObjectSettingsHolder.ObjectReference = value;
            }
        }

        public ObjectSettings MinorContourObjectSettings
        {
            get
            {
                return this.MinorContourObjectSettingsHolder.ObjectReference as ObjectSettings;
            }
            set
            {
                this.MinorContourObjectSettingsHolder.ObjectReference = value;
            }
        }
        #endregion

        #region <editor-fold desc="Template Properties">

        #region <editor-fold desc="Corridor Template Handle">
        /// <summary>
        /// Private and read-only: the template is set only through the two corridor setter methods
        /// and is exposed publicly only as a path.
        /// </summary>
        private ElementTemplate CorridorElementTemplate
        {
            get
            {
                return this.CorridorElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }

        /// <summary>
        /// Sets corridor element template path.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="value">Element Template file path.</param>
        public void SetCorridorElementTemplatePath(CivilModel model, string value)
        {
            // A null model, or a model without a root file, makes the call a silent no-op that
            // leaves the previous template in the holder.
            RootFile file = model?.RootFile;

            if (file != null)
            {
                // The holder stores what GetOrCreateTemplate returns for the path, not the string
                // itself.
                this.CorridorElementTemplateHolder.ObjectReference = file.GetOrCreateTemplate(value);
            }
        }


        /// <summary>
        /// Sets corridor element template.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="value">Element Template.</param>
        public void SetCorridorElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile file = model?.RootFile;

            if (file != null)
            {
                // OnCopyFrom calls this with a source's template, so the stored reference is
                // whatever this root file returns for it, which need not be the source object.
                this.CorridorElementTemplateHolder.ObjectReference = file.GetOrCreateTemplate(value);
            }
        }

        /// <summary>
        /// Gets corridor element template path.
        /// </summary>

        public string CorridorElementTemplatePath
        {
            get
            {
                // Empty string, not null, when no template is set or the holder references
                // something that is not an ElementTemplate.
                if (CorridorElementTemplate != null)
                {
                    return CorridorElementTemplate.Path;
                }
                return string.Empty;
            }
        }

        #endregion

        private double m_corridorHandleLengthFactor; //defaults to 0.3;

        /// <summary>
        /// Gets and sets a value indicating the factor used to compute the corridor handle length.
        /// </summary>
        public double CorridorHandleLengthFactor
        {
            get
            {
                return m_corridorHandleLengthFactor;
            }
            set
            {
                m_corridorHandleLengthFactor = value;
            }
        }

        private double m_corridorHandleSpacing; //defaults to 35.0 (metric) or 117.0

        /// <summary>
        /// Gets and sets a value indicating the corridor handles spacing.
        /// </summary>
        public double CorridorHandleSpacing
        {
            get
            {
                return m_corridorHandleSpacing;
            }
            set
            {
                m_corridorHandleSpacing = value;
            }
        }

        #region <editor-fold desc="Linear Template Drop Template Handle">
        /// <summary>
        /// Template drop templates follow the same pattern as the corridor template: set through
        /// the root file, read back as a path.
        /// </summary>
        private ElementTemplate TemplateDropElementTemplate
        {
            get
            {
                return this.TemplateDropElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }

        /// <summary>
        /// Sets linear template drop template path.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="value">Element Template file path.</param>
        public void SetTemplateDropElementTemplatePath(CivilModel model, string value)
        {
            // Silent no-op when the model or its root file is null.
            RootFile file = model?.RootFile;

            if (file != null)
            {
                this.TemplateDropElementTemplateHolder.ObjectReference = file.GetOrCreateTemplate(value);
            }
        }

        /// <summary>
        /// Sets linear template drop template.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="value">Element Template.</param>
        public void SetTemplateDropElementTemplate(CivilModel model, ElementTemplate value)
        {
            // Used by OnCopyFrom; the stored reference is what the root file returns for the given
            // template.
            RootFile file = model?.RootFile;

            if (file != null)
            {
                this.TemplateDropElementTemplateHolder.ObjectReference = file.GetOrCreateTemplate(value);
            }
        }

        /// <summary>
        /// Gets linear template drop element template path.
        /// </summary>


        public string TemplateDropElementTemplatePath
        {
            get
            {
                // Empty string when no template is set.
                if (TemplateDropElementTemplate != null)
                {
                    return TemplateDropElementTemplate.Path;
                }
                return string.Empty;
            }
        }
        #endregion

        private double m_templateDropHandleLengthFactor; //defaults to 0.9;
        /// <summary>
        /// Gets and sets a value indicating the factor used to compute the template drop handle length.
        /// </summary>
        public double TemplateDropHandleLengthFactor
        {
            get
            {
                return m_templateDropHandleLengthFactor;
            }
            set
            {
                m_templateDropHandleLengthFactor = value;
            }
        }

        #region <editor-fold desc="PointControl Template Handle">
        /// <summary>
        /// The point control template uses the same holder pattern; within this class, only its
        /// path property and OnCopyFrom read it.
        /// </summary>
        private ElementTemplate PointControlElementTemplate
        {
            get
            {
                return this.PointControlElementTemplateHolder.ObjectReference as ElementTemplate;
            }
        }

        /// <summary>
        /// Sets point control element template path.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="value">Element Template file path.</param>
        public void SetPointControlElementTemplatePath(CivilModel model, string value)
        {
            // Silent no-op when the model or its root file is null, so callers cannot tell whether
            // the path was applied.
            RootFile file = model?.RootFile;

            if (file != null)
            {
                this.PointControlElementTemplateHolder.ObjectReference = file.GetOrCreateTemplate(value);
            }
        }

        /// <summary>
        /// Sets point control element template.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="value">Element Template.</param>
        public void SetPointControlElementTemplate(CivilModel model, ElementTemplate value)
        {
            // Same resolution through the root file as the path overload, but starting from an
            // ElementTemplate object.
            RootFile file = model?.RootFile;

            if (file != null)
            {
                this.PointControlElementTemplateHolder.ObjectReference = file.GetOrCreateTemplate(value);
            }
        }

        /// <summary>
        /// Gets point control element template path.
        /// </summary>


        public string PointControlElementTemplatePath
        {
            get
            {
                // Returns the template's Path, or an empty string when none is set.
                if (PointControlElementTemplate != null)
                {
                    return PointControlElementTemplate.Path;
                }
                return string.Empty;
            }
        }
        #endregion
        #endregion
    }
}
