using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    using ContentManagementModel = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;

    /// <summary>
    /// The SurfaceTemplateObjectSettings class.
    /// </summary>
    public class SurfaceTemplateObjectSettings : ApplicationObjectSettings
    {
        #region Constructors

        /// <summary>
        /// Creates a new SurfaceTemplateObjectSettings.
        /// </summary>
        /// <returns>The created settings.</returns>
        public static SurfaceTemplateObjectSettings Create()
        {
            return new SurfaceTemplateObjectSettings();
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Gets/sets the top mesh display.
        /// </summary>
        /// <value>The top mesh display.</value>
        public bool TopMeshDisplay { get { return m_topMeshDisplay; } set { m_topMeshDisplay = value; } }

        /// <summary>
        /// Gets/sets the bottom mesh display.
        /// </summary>
        /// <value>The bottom mesh display.</value>
        public bool BottomMeshDisplay { get { return m_bottomMeshDisplay; } set { m_bottomMeshDisplay = value; } }

        /// <summary>
        /// Gets/sets the components display.
        /// </summary>
        /// <value>The components display.</value>
        public bool ComponentsDisplay { get { return m_componentsDisplay; } set { m_componentsDisplay = value; } }

        /// <summary>
        /// Gets/sets the 3d linear features display.
        /// </summary>
        /// <value>The 3d linear features display.</value>
        public bool ThreeDLinearFeaturesDisplay { get { return m_3dLinearFeaturesDisplay; } set { m_3dLinearFeaturesDisplay = value; } }

        /// <summary>
        /// Gets/sets the major contour display.
        /// </summary>
        /// <value>The major contour display.</value>
        public bool MajorContourDisplay { get { return m_majorContourDisplay; } set { m_majorContourDisplay = value; } }

        /// <summary>
        /// Gets/sets the minor contour display.
        /// </summary>
        /// <value>The minor contour display.</value>
        public bool MinorContourDisplay { get { return m_minorContourDisplay; } set { m_minorContourDisplay = value; } }

        /// <summary>
        /// Gets/sets the major contour interval.
        /// </summary>
        /// <value>The major contour interval.</value>
        public double MajorContourInterval { get { return m_majorContourInterval; } set { m_majorContourInterval = value; } }

        /// <summary>
        /// Gets/sets the minor contour interval.
        /// </summary>
        /// <value>The minor contour interval.</value>
        public double MinorContourInterval { get { return m_minorContourInterval; } set { m_minorContourInterval = value; } }

        /// <summary>
        /// The four holders back the public ObjectSettings properties, so each must stay non-null;
        /// the field initializers give every instance an empty holder.
        /// </summary>
        internal IObjectHolder BottomMeshObjectSettingsHolder { get { return m_bottomMeshObjectSettingsHolder; } set { m_bottomMeshObjectSettingsHolder = value; } }
        internal IObjectHolder TopMeshObjectSettingsHolder { get { return m_topMeshObjectSettingsHolder; } set { m_topMeshObjectSettingsHolder = value; } }
        internal IObjectHolder MajorContourObjectSettingsHolder { get { return m_majorContourObjectSettingsHolder; } set { m_majorContourObjectSettingsHolder = value; } }
        internal IObjectHolder MinorContourObjectSettingsHolder { get { return m_minorContourObjectSettingsHolder; } set { m_minorContourObjectSettingsHolder = value; } }

        /// <summary>
        /// Gets/sets the top mesh object settings.
        /// </summary>
        public ObjectSettings TopMeshObjectSettings { get { return TopMeshObjectSettingsHolder.ObjectReference as ObjectSettings; } set { TopMeshObjectSettingsHolder.ObjectReference = value; } }

        /// <summary>
        /// Gets/sets the bottom mesh object settings.
        /// </summary>
        public ObjectSettings BottomMeshObjectSettings { get { return BottomMeshObjectSettingsHolder.ObjectReference as ObjectSettings; } set { BottomMeshObjectSettingsHolder.ObjectReference = value; } }

        /// <summary>
        /// Gets/sets the major contour object settings.
        /// </summary>
        public ObjectSettings MajorContourObjectSettings { get { return MajorContourObjectSettingsHolder.ObjectReference as ObjectSettings; } set { MajorContourObjectSettingsHolder.ObjectReference = value; } }

        /// <summary>
        /// Gets/sets the minor contour object settings.
        /// </summary>
        public ObjectSettings MinorContourObjectSettings { get { return MinorContourObjectSettingsHolder.ObjectReference as ObjectSettings; } set { MinorContourObjectSettingsHolder.ObjectReference = value; } }

        #endregion

        #region Copy functions

        /// <summary>
        /// Called when copying from a source to this class.
        /// </summary>
        /// <param name="targetObjectSpace">The target object space.</param>
        /// <param name="targetModel">The target content management model.</param>
        /// <param name="libraryObjectSpace">The source object space.</param>
        /// <param name="sourceObjectSetting">The source object settings.</param>
        protected override void OnCopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel targetModel,
            IObjectTracker libraryObjectSpace, ApplicationObjectSettings sourceObjectSetting)
        {
            // Only another SurfaceTemplateObjectSettings carries these links; any other source
            // type copies nothing here.
            SurfaceTemplateObjectSettings settings = sourceObjectSetting as SurfaceTemplateObjectSettings;
            if (settings == null)
                return;

            // Each linked settings object is brought in through the library import rather than
            // assigned directly, so the target refers to settings that live in the target model;
            // null links on the source leave the target's current links untouched.
            if (settings.TopMeshObjectSettings != null)
                TopMeshObjectSettings = ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, settings.TopMeshObjectSettings);
            if (settings.BottomMeshObjectSettings != null)
                BottomMeshObjectSettings = ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, settings.BottomMeshObjectSettings);
            if (settings.MajorContourObjectSettings != null)
                MajorContourObjectSettings = ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, settings.MajorContourObjectSettings);
            if (settings.MinorContourObjectSettings != null)
                MinorContourObjectSettings = ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetModel, libraryObjectSpace, settings.MinorContourObjectSettings);
        }

        #endregion

        #region Private variables

        /// <summary>
        /// Display flags default to false and intervals to zero until set, so a fresh instance
        /// shows nothing and has no contour spacing.
        /// </summary>
        private bool m_topMeshDisplay;
        private IObjectHolder m_topMeshObjectSettingsHolder = new ObjectHolder();

        private bool m_bottomMeshDisplay;
        private IObjectHolder m_bottomMeshObjectSettingsHolder = new ObjectHolder();

        private bool m_componentsDisplay;

        private bool m_3dLinearFeaturesDisplay;

        private bool m_majorContourDisplay;
        private IObjectHolder m_majorContourObjectSettingsHolder = new ObjectHolder();

        private bool m_minorContourDisplay;
        private IObjectHolder m_minorContourObjectSettingsHolder = new ObjectHolder();

        /// <summary>
        /// No check ties the major interval to the minor one; callers set both independently.
        /// </summary>
        private double m_majorContourInterval;

        private double m_minorContourInterval;

        #endregion
    }
}
