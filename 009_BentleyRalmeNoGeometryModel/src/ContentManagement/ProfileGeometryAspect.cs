using System.Collections.Generic;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    /// <summary>
    /// Type of Profile geometry aspect.
    /// </summary>
    public sealed class ProfileGeometryAspect : GeometricGeometryAspect
    {
        /// ********************************************************************
        /// Constructors
        /// ********************************************************************
        #region "Constructors"

        private ProfileGeometryAspect() : base() { }

        /// <summary>
        /// Instances come only from this factory or CreateNewProfileGeometryAspect, because the
        /// constructor is private.
        /// </summary>
        internal static ProfileGeometryAspect Create()
        {
            return new ProfileGeometryAspect();
        }

        #endregion

        /// ********************************************************************
        /// Private Member Variables
        /// ********************************************************************
        #region "Private Member Variables"

        // Profile element templates
        private IObjectHolder                               m_profileCurveElementTemplateHolder = new ObjectHolder();
        private IObjectHolder                               m_profileProjectionElementTemplateHolder = new ObjectHolder();
        private IObjectHolder                               m_profileIntersectionElementTemplateHolder = new ObjectHolder();

        #endregion

        /// ********************************************************************
        /// Public Members
        /// ********************************************************************
        #region "Public Members"

        /// <summary>
        /// Copies the specified geometry aspect to this geometry aspect.
        /// </summary>
        public override void CopyFrom(ContentManagementModel.ContentManagementModel targetModel, GeometryAspect geometryAspect)
        {
            // The base copy runs first; the template copies below then overwrite whatever it set
            // for these holders.
            base.CopyFrom(targetModel, geometryAspect);

            // If the source is another aspect type, only the base copy applies.
            var profileGeometryAspect = geometryAspect as ProfileGeometryAspect;
            if (profileGeometryAspect != null)
            {
                // Copy the element templates
                this.SetProfileProjectionTemplate(targetModel.CivilModel, profileGeometryAspect.ProfileProjectionElementTemplate);
                // These calls pass null through unchecked when the source holder is empty; the
                // effect on the target is up to GetOrCreateTemplate.
                this.SetProfileIntersectionTemplate(targetModel.CivilModel, profileGeometryAspect.ProfileIntersectionElementTemplate);
                this.SetProfileCurveTemplate(targetModel.CivilModel, profileGeometryAspect.ProfileCurveElementTemplate);
            }
        }
        /// <summary>
        /// Perform custom synchronization of the aspect.
        /// </summary>
        /// <remarks>
        /// For the given type of designated aspect, performs a custom sync from the given source aspect over to this class.
        /// For example, this would allow syncing of sub-entities contained in this aspect.
        /// <seealso cref="ContentManagementModel.ContentManagementModel.SyncFrom"/>
        /// </remarks>
        public override void OnSyncFrom(
            IObjectTracker          targetObjectSpace,
            DataSetModel            targetModel,
            IObjectTracker          libraryObjectSpace,
            Entity                  sourceEntity,
            System.Action<INamedEntity> presentationSync)
        {
            // Sync the base aspect
            base.OnSyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceEntity, presentationSync);

            // Sync the templates (if not already synced from the base sync above).
            var sourceAspect = sourceEntity as ProfileGeometryAspect;
            // A non-profile source has nothing more to sync after the base sync.
            if (sourceAspect == null)
                return;

            // Each template syncs only when the source has one. The call is made on this aspect's
            // template, so a template this aspect does not hold is skipped.
            if (sourceAspect.ProfileProjectionElementTemplate != null)
                ProfileProjectionElementTemplate?.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceAspect.ProfileProjectionElementTemplate, presentationSync);
            if (sourceAspect.ProfileIntersectionElementTemplate != null)
                ProfileIntersectionElementTemplate?.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceAspect.ProfileIntersectionElementTemplate, presentationSync);
            if (sourceAspect.ProfileCurveElementTemplate != null)
                ProfileCurveElementTemplate?.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceAspect.ProfileCurveElementTemplate, presentationSync);
           }
        /// <summary>
        /// Returns the draw and cross-section draw for an entity
        /// </summary>
       protected override void GetDrawForEntity(FeaturizedEntity entity, out string draw, out string xsCutDraw)
        {
            // Both outputs start empty, so any entity the branches below do not match gets empty
            // draw strings.
            draw = string.Empty;
            xsCutDraw = string.Empty;

            var profileEntity = entity as ProfileEntity;
            if(profileEntity != null)
            {
                var longSectionSpace = profileEntity.GeometricSpace as LongSectionSpace;
                // A profile whose long-section space is laid out along a different horizontal
                // element than its own reference is drawn as a projection, not with the normal
                // profile template. Every null check must pass first; otherwise the plain profile
                // draw is used.
                if (longSectionSpace != null && longSectionSpace.LinearDefinition != null && profileEntity.HorizontalReference != null
                    && longSectionSpace.LinearDefinition.Name != profileEntity.HorizontalReference.Name)
                {
                    draw = this.ProfileProjectionTemplatePath;
                }
                else
                {
                    draw = this.ProfileTemplatePath;

                    // The curve template is added only when it differs from the profile template.
                    // Because ProfileCurveTemplatePath falls back to ProfileTemplatePath, an unset
                    // curve template adds nothing here.
                    if (!string.IsNullOrEmpty(this.ProfileCurveTemplatePath) && this.ProfileCurveTemplatePath != this.ProfileTemplatePath)
                        draw += ";" + this.ProfileCurveTemplatePath + ";" + this.ProfileCurveTemplatePath; // needs to have 3
                }
            }
            else
            {
                GeometricEntity geometricEntity = entity as GeometricEntity;
                // Intersection points are only 2D points in a long-section space. Any other
                // entity, including one that is not a GeometricEntity, keeps an empty draw.
                if (geometricEntity is PointEntity2d && geometricEntity.GeometricSpace.GeometricSpaceType == GeometricSpaceType.LongSectionSpace)
                    draw = this.ProfileIntersectionTemplatePath;
            }
        }

        #endregion

        /// ********************************************************************
        /// Internal Properties
        /// ********************************************************************
        #region "Internal Properties"

        /// <summary>
        /// Profile element template object holder.
        /// </summary>
        internal IObjectHolder ProfileCurveElementTemplateHolder
        {
            get { return m_profileCurveElementTemplateHolder; }
            set { m_profileCurveElementTemplateHolder = value; }
        }
        /// <summary>
        /// Profile element template object holder.
        /// </summary>
        internal IObjectHolder ProfileProjectionElementTemplateHolder
        {
            get { return m_profileProjectionElementTemplateHolder; }
            set { m_profileProjectionElementTemplateHolder = value; }
        }
        /// <summary>
        /// Profile element template object holder.
        /// </summary>
        internal IObjectHolder ProfileIntersectionElementTemplateHolder
        {
            get { return m_profileIntersectionElementTemplateHolder; }
            set { m_profileIntersectionElementTemplateHolder = value; }
        }

        #endregion

        /// <summary>
        /// Returns the type of domain class associated with this aspect class.
        /// </summary>
        public override System.Type DomainClass { get { return typeof(ProfileEntity); } }

        /// ********************************************************************
        /// Public Profile Properties
        /// ********************************************************************
        #region "Public Profile Properties"
        private ElementTemplate ProfileCurveElementTemplate
        {
            get { return this.ProfileCurveElementTemplateHolder.ObjectReference as ElementTemplate; }
        }

        /// <summary>
        /// Gets the profile element template path.
        /// <para>
        /// If there's no ProfileCurveElementTemplate then the passed in value var(<seealso cref="ProfileTemplatePath"/>) is returned.
        /// </para>
        /// </summary>
        public string ProfileCurveTemplatePath
        {
            // Falls back to the profile template path, so an unset curve template is treated as
            // the same as the profile template.
            get
            {
                if (this.ProfileCurveElementTemplate != null)
                    return this.ProfileCurveElementTemplate.Path;

                return this.ProfileTemplatePath;
            }
        }

        /// <summary>
        /// Gets the profile element template path.
        /// <para>
        /// If there's no ProfileCurveElementTemplate then the value returned is <see cref="string.Empty"/>.
        /// </para>
        /// </summary>
        public string ProfileCurveTemplatePath_NoDefault
        {
            // Use this getter to tell an explicit curve template apart from the fallback.
            get
            {
                if (this.ProfileCurveElementTemplate != null)
                    return this.ProfileCurveElementTemplate.Path;

                return string.Empty;
            }
        }
        /// <summary>
        /// Sets the profile element template.
        /// </summary>
        public void SetProfileCurveTemplatePath(CivilModel model, string value)
        {
            // With no model or root file this does nothing and the old reference stays. The
            // template is resolved through the root file so the holder refers to a template owned
            // by this model's file.
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.ProfileCurveElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        /// <summary>
        /// Same as the path overload, but resolves from an existing template object, which may
        /// belong to another library or file.
        /// </summary>
        public void SetProfileCurveTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.ProfileCurveElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        private ElementTemplate ProfileProjectionElementTemplate
        {
            get { return this.ProfileProjectionElementTemplateHolder.ObjectReference as ElementTemplate; }
        }

        /// <summary>
        /// Gets the profile element template path.
        /// <para>
        /// If there's no ProfileProjectionElementTemplate then the default template path is returned.
        /// </para>
        /// </summary>
        public string ProfileProjectionTemplatePath
        {
            // Unlike the curve template, this falls back to the general default template, not the
            // profile template.
            get
            {
                if (this.ProfileProjectionElementTemplate != null)
                    return this.ProfileProjectionElementTemplate.Path;

                return this.DefaultTemplatePath;
            }
        }

        /// <summary>
        /// Gets the profile element template path.
        /// <para>
        /// If there's no ProfileProjectionElementTemplate then the value returned is <see cref="string.Empty"/>.
        /// </para>
        /// </summary>
        public string ProfileProjectionTemplatePath_NoDefault
        {
            get
            {
                if (this.ProfileProjectionElementTemplate != null)
                    return this.ProfileProjectionElementTemplate.Path;

                return string.Empty;
            }
        }
        /// <summary>
        /// Sets the profile element template.
        /// </summary>
        public void SetProfileProjectionTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.ProfileProjectionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        public void SetProfileProjectionTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.ProfileProjectionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        private ElementTemplate ProfileIntersectionElementTemplate
        {
            get { return this.ProfileIntersectionElementTemplateHolder.ObjectReference as ElementTemplate; }
        }

        /// <summary>
        /// Gets the profile element template path.
        /// <para>
        /// If there's no ProfileIntersectionElementTemplate then the default template path is returned.
        /// </para>
        /// </summary>
        public string ProfileIntersectionTemplatePath
        {
            // Falls back to the general default template when none is set.
            get
            {
                if (this.ProfileIntersectionElementTemplate != null)
                    return this.ProfileIntersectionElementTemplate.Path;

                return this.DefaultTemplatePath;
            }
        }

        /// <summary>
        /// Gets the profile element template path.
        /// <para>
        /// If there's no ProfileIntersectionElementTemplate then the value returned is <see cref="string.Empty"/>.
        /// </para>
        /// </summary>
        public string ProfileIntersectionTemplatePath_NoDefault
        {
            get
            {
                if (this.ProfileIntersectionElementTemplate != null)
                    return this.ProfileIntersectionElementTemplate.Path;

                return string.Empty;
            }
        }
        /// <summary>
        /// Sets the profile element template.
        /// </summary>
        public void SetProfileIntersectionTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.ProfileIntersectionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        public void SetProfileIntersectionTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.ProfileIntersectionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        #endregion

        #region Aspect Ref Library
        // For use in the aspect reference managed library for creating a new aspect.
        public static ProfileGeometryAspect CreateNewProfileGeometryAspect()
        {
            return ProfileGeometryAspect.Create();
        }
        #endregion

        #region Annotation Handling
        /// <summary>
        /// Tag for the <see cref="AnnotationGroup"/> associated with the vertical plane view text.
        /// </summary>
        public const string PROFILEANNOTATIONTAG = "ProfileGeometryAspect_Annotation_Profile";
        /// <summary>
        /// One shared instance is returned both by AnnotationTargetTypes and by
        /// TryGetAnnotationTargetType.
        /// </summary>
        private static readonly SchemaNameClassNamePair PROFILETARGETTYPE = new SchemaNameClassNamePair("Civil", "Profile");

        static public IEnumerable<SchemaNameClassNamePair> AnnotationTargetTypes
        {
            get
            {
                yield return PROFILETARGETTYPE;
            }
        }
        public AnnotationGroup ProfileAnnotationGroup
        {
            get { return base.GetAnnotationGroup(ProfileGeometryAspect.PROFILEANNOTATIONTAG); }
        }
        public IEnumerable<RoleSetOverrides> ProfileRoleSetOverrides
        {
            get { return base.GetRoleSetOverrides(ProfileGeometryAspect.PROFILEANNOTATIONTAG); }
        }

        /// <summary>
        /// <see cref="SchemaNameClassNamePair"/> associated with the given annotation tag.
        /// </summary>
        /// <remarks>
        /// This is provided so that external components can discover what annotation types an aspect supports.
        /// </remarks>
        public override bool TryGetAnnotationTargetType(string tag, out SchemaNameClassNamePair targetType)
        {
            targetType = null;
            // This is an ordinal, case-sensitive match on the one supported tag. Any other tag
            // gives false with a null target type.
            if (tag == PROFILEANNOTATIONTAG)
            {
                targetType = PROFILETARGETTYPE;
                return true;
            }
            return false;
        }
        #endregion
    }
}
