/*
 * Holds the display options for super-elevation. These are two flags for fill and gradient, one
 * linear geometry aspect stored under the tag "TagLinear", and a left and a right element template
 * kept in object holders. The template setters resolve the template through the model's RootFile
 * with GetOrCreateTemplate. The path getters read the template back and return its Path, or an
 * empty string when no template is held. OnCopyFrom copies the two templates from another instance
 * of this type into the target model. The two flags are not copied by that override.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class SuperElevationObjectSettings : ApplicationObjectSettings
    {
        /// *******************************************************************
        /// Constructors
        /// *******************************************************************
        #region "Constructors"

        public static SuperElevationObjectSettings Create()
        {
            return new SuperElevationObjectSettings();
        }

        #endregion

        /// *******************************************************************
        /// Public Attributes
        /// *******************************************************************
        #region "Public Attributes"
        private const string m_tagLinearGeometryAspect = "TagLinear";
        /// <summary>
        /// Both flags start false, so fill and gradient are off until they are set.
        /// </summary>
        private bool m_displayFill = false;
        private bool m_enableGradient = false;

        // Display Fill defines if the "infill" is displayed for the super-elevation.
        public bool DisplayFill
        {
            get { return m_displayFill; }
            set { m_displayFill = value; }
        }
        // EnableGradient defines if the infill will be color graded.
        public bool EnableGradient
        {
            get { return m_enableGradient; }
            set { m_enableGradient = value; }
        }

        #endregion

        /// *******************************************************************
        /// Public Super-Elevation Properties
        /// *******************************************************************
        #region "Public Super-Elevation Properties"

        private IObjectHolder      m_leftSideElementTemplateHolder = new ObjectHolder();

        /// <summary>
        /// The getter returns null when the holder is empty or holds something other than an
        /// ElementTemplate.
        /// </summary>
        private ElementTemplate LeftSideElementTemplate
        {
            get { return this.LeftSideElementTemplateHolder.ObjectReference as ElementTemplate; }
        }
        internal IObjectHolder LeftSideElementTemplateHolder
        {
            get { return m_leftSideElementTemplateHolder; }
            set { m_leftSideElementTemplateHolder = value; }
        }

        /// <summary>
        /// If model or its RootFile is null, nothing is assigned and the previous template stays in
        /// the holder.
        /// </summary>
        public void SetLeftSideElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.LeftSideElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        /// <summary>
        /// This overload takes an ElementTemplate rather than a path. It still goes through
        /// GetOrCreateTemplate on the model's RootFile, so the holder receives that method's
        /// result, not necessarily the passed object.
        /// </summary>
        public void SetLeftSideElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.LeftSideElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        /// <summary>
        /// Unlike some template paths, this one has no default fallback: a missing template yields
        /// string.Empty.
        /// </summary>
        public string LeftSideElementTemplatePath
        {
            get
            {
                if (this.LeftSideElementTemplate != null)
                    return this.LeftSideElementTemplate.Path;
                return string.Empty;
            }
          }

        /// <summary>
        /// This mirrors the left-side template. It has its own holder, getter, setters and path
        /// property.
        /// </summary>
        private IObjectHolder      m_rightSideElementTemplateHolder = new ObjectHolder();
        private ElementTemplate RightSideElementTemplate
        {
            get { return this.RightSideElementTemplateHolder.ObjectReference as ElementTemplate; }
        }
        internal IObjectHolder RightSideElementTemplateHolder
        {
            get { return m_rightSideElementTemplateHolder; }
            set { m_rightSideElementTemplateHolder = value; }
        }

        public void SetRightSideElementTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.RightSideElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        public void SetRightSideElementTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.RightSideElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        /// <summary>
        /// The getter returns the template's Path if a right-side template is held, otherwise
        /// string.Empty.
        /// </summary>
        public string RightSideElementTemplatePath
        {
            get
            {
                if (this.RightSideElementTemplate != null)
                    return this.RightSideElementTemplate.Path;

                return string.Empty;
            }
        }

        // Properity Linear Geometry Aspect
        public GeometryAspect LinearGeometryAspect
        {
          get { return GetGeometryAspectByTag(m_tagLinearGeometryAspect); }
          set { SetGeometryAspectByTag(m_tagLinearGeometryAspect, value); }
        }
        /// <summary>
        /// Copies only the element templates from another SuperElevationObjectSettings. A source of
        /// any other type, or null, makes the method return at once.
        /// </summary>
        protected override void OnCopyFrom(
            IObjectTracker                  targetObjectSpace,
            ContentManagementModel.ContentManagementModel       targetModel,
            IObjectTracker                  libraryObjectSpace,
            ApplicationObjectSettings       sourceObjectSetting)
        {
            // A source of a different settings type fails this cast and ends the copy before
            // anything is changed.
            var sourceSettings = sourceObjectSetting as SuperElevationObjectSettings;
            if (sourceSettings == null)
                return;

            // Copy the element templates
            if (sourceSettings.LeftSideElementTemplate != null)
                this.SetLeftSideElementTemplate(targetModel.CivilModel, sourceSettings.LeftSideElementTemplate);
            // A side whose source template is null is skipped, so this object keeps its existing
            // template for that side instead of being cleared.
            if (sourceSettings.RightSideElementTemplate != null)
                this.SetRightSideElementTemplate(targetModel.CivilModel, sourceSettings.RightSideElementTemplate);
        }
        #endregion
    }
}
