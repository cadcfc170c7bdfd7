using System.Collections.Generic;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    /// <summary>
    /// Type of three-dimensional geometry aspect.
    /// </summary>
    /// <remarks>
    /// This aspect may have multiple template files for different draw types.  For example, in many cases there will be
    /// a 3DTop and a 3DBottom template.  This must have as least one template, 3DTemplate.
    /// </remarks>
    public sealed class SolidGeometryAspect : GeometricGeometryAspect
    {
        /// ********************************************************************
        /// Constructors
        /// ********************************************************************
        #region "Constructors"

        private SolidGeometryAspect() : base() { }

        /// <summary>
        /// The constructor is private, so this factory and CreateNewSolidGeometryAspect are the
        /// only ways to make an instance.
        /// </summary>
        internal static SolidGeometryAspect Create()
        {
            return new SolidGeometryAspect();
        }
        #endregion

        /// ********************************************************************
        /// Private Member Variables
        /// ********************************************************************
        #region "Private Member Variables"

        // 3-D element templates
        private IObjectHolder                               m_topElementTemplateHolder = new ObjectHolder();
        private IObjectHolder                               m_bottomElementTemplateHolder = new ObjectHolder();

        // The following element templates are for future cross-section aspects from a solid and will not be used for
        // a profile similar to the Top and Bottom.
        private IObjectHolder                               m_sideElementTemplateHolder1 = new ObjectHolder();
        private IObjectHolder                               m_sideElementTemplateHolder2 = new ObjectHolder();
        private IObjectHolder                               m_sideElementTemplateHolder3 = new ObjectHolder();
        private IObjectHolder                               m_sideElementTemplateHolder4 = new ObjectHolder();

        #endregion

        /// ********************************************************************
        /// Internal Properties
        /// ********************************************************************
        #region "Internal Properties"

        /// <summary>
        /// 3-D top element template object holder.
        /// </summary>
        internal IObjectHolder TopElementTemplateHolder
        {
            get { return m_topElementTemplateHolder; }
            set { m_topElementTemplateHolder = value; }
        }
        /// <summary>
        /// 3-D bottom element template object holder.
        /// </summary>
        internal IObjectHolder BottomElementTemplateHolder
        {
            get { return m_bottomElementTemplateHolder; }
            set { m_bottomElementTemplateHolder = value; }
        }
        /// <summary>
        /// Side element template object holder.
        /// </summary>
        internal IObjectHolder SideElementTemplateHolder1
        {
            get { return m_sideElementTemplateHolder1; }
            set { m_sideElementTemplateHolder1 = value; }
        }
        /// <summary>
        /// Side element template object holder.
        /// </summary>
        internal IObjectHolder SideElementTemplateHolder2
        {
            get { return m_sideElementTemplateHolder2; }
            set { m_sideElementTemplateHolder2 = value; }
        }
        /// <summary>
        /// Side element template object holder.
        /// </summary>
        internal IObjectHolder SideElementTemplateHolder3
        {
            get { return m_sideElementTemplateHolder3; }
            set { m_sideElementTemplateHolder3 = value; }
        }
        /// <summary>
        /// Side element template object holder.
        /// </summary>
        internal IObjectHolder SideElementTemplateHolder4
        {
            get { return m_sideElementTemplateHolder4; }
            set { m_sideElementTemplateHolder4 = value; }
        }
        #endregion

        /// ********************************************************************
        /// Public 3-D Template Properties
        /// ********************************************************************
        #region "Public 3-D Template Properties"

        private ElementTemplate ThreeDTopTemplate
        {
            get { return this.TopElementTemplateHolder.ObjectReference as ElementTemplate; }
        }
        /// <summary>
        /// Gets the 3-D top element template path.
        /// <para>
        /// If there's no 3-D top element template then the value returned is <see cref="string.Empty"/>.
        /// </para>
        /// </summary>
        public string ThreeDTopTemplatePath
        {
            get
            {
                if (this.ThreeDTopTemplate != null)
                    return this.ThreeDTopTemplate.Path;
                // An empty string means no top template is set. This getter and the _NoDefault one
                // return the same value.
                return string.Empty;
            }
          }

        /// <summary>
        /// Gets the 3-D top element template path.
        /// <para>
        /// If there's no 3-D top element template then the value returned is <see cref="string.Empty"/>.
        /// </para>
        /// </summary>
        public string ThreeDTopTemplatePath_NoDefault
        {
            get
            {
                if (this.ThreeDTopTemplate != null)
                    return this.ThreeDTopTemplate.Path;

                return string.Empty;
            }
        }

        /// <summary>
        /// Sets the 3-D top element template.
        /// </summary>
        public void SetThreeDTopTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.TopElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        public void SetThreeDTopTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.TopElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        private ElementTemplate ThreeDBottomTemplate
        {
            get { return this.BottomElementTemplateHolder.ObjectReference as ElementTemplate; }
        }
        /// <summary>
        /// Gets the 3-D bottom element template path.
        /// <para>
        /// If there's no 3-D bottom element template then the value returned is <see cref="string.Empty"/>.
        /// </para>
        /// </summary>
        public string ThreeDBottomTemplatePath
        {
            get
            {
                if (this.ThreeDBottomTemplate != null)
                    return this.ThreeDBottomTemplate.Path;

                // The bottom path has no fallback either, so both getters agree.
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the 3-D bottom element template path.
        /// <para>
        /// If there's no 3-D bottom element template then the value returned is <see cref="string.Empty"/>.
        /// </para>
        /// </summary>
        public string ThreeDBottomTemplatePath_NoDefault
        {
            get
            {
                if (this.ThreeDBottomTemplate != null)
                    return this.ThreeDBottomTemplate.Path;

                return string.Empty;
            }
        }

        /// <summary>
        /// Sets the 3-D bottom element template.
        /// </summary>
        public void SetThreeDBottomTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.BottomElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        public void SetThreeDBottomTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                this.BottomElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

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
            base.CopyFrom(targetModel, geometryAspect);

            var solidGeometryAspect = geometryAspect as SolidGeometryAspect;
            if (solidGeometryAspect != null)
            {
                // Copy the element templates
                this.SetThreeDTopTemplate(targetModel.CivilModel, solidGeometryAspect.ThreeDTopTemplate);
                this.SetThreeDBottomTemplate(targetModel.CivilModel, solidGeometryAspect.ThreeDBottomTemplate);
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
            var sourceAspect = sourceEntity as SolidGeometryAspect;
            // A non-solid source has nothing more to sync after the base sync.
            if (sourceAspect == null)
                return;

            // The template is synced on this aspect's own top or bottom template, when this aspect
            // has one set.
            if (sourceAspect.ThreeDTopTemplate != null)
                ThreeDTopTemplate?.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceAspect.ThreeDTopTemplate, presentationSync);
            if (sourceAspect.ThreeDBottomTemplate != null)
                ThreeDBottomTemplate?.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceAspect.ThreeDBottomTemplate, presentationSync);
        }

        /// <summary>
        /// Returns the draw and cross-section draw for an entity
        /// </summary>
        protected override void GetDrawForEntity(FeaturizedEntity entity, out string draw, out string xsCutDraw)
        {
            // Solids never get a cross-section draw.
            xsCutDraw = string.Empty;

            // The path is chosen in order: the general 3D template, then bottom, then top. The
            // first one that is not empty is used.
            draw = ThreeDTemplatePath;
            if (string.IsNullOrEmpty(draw))
                draw = ThreeDBottomTemplatePath;
            if (string.IsNullOrEmpty(draw))
                draw = ThreeDTopTemplatePath;

            // Allows profile features to reuse the design-time overriden style.
            if(entity is ProfileEntity)
                draw = ProfileTemplatePath;
        }
        #endregion

        /// ********************************************************************
        /// Overridden members
        /// ********************************************************************
        #region "Overridden Members"

        /// <summary>
        /// Returns the type of domain class associated with this aspect class.
        /// </summary>
        public override System.Type DomainClass { get { return typeof(SolidEntity); } }

        #endregion

        #region Aspect Ref Library
        // For use in the aspect reference managed library for creating a new aspect.
        public static SolidGeometryAspect CreateNewSolidGeometryAspect()
        {
            return SolidGeometryAspect.Create();
        }
        #endregion

        #region Annotation Handling
        /// <summary>
        /// Tag for the <see cref="AnnotationGroup"/> associated with the vertical plane view text.
        /// </summary>
        public const string SOLIDANNOTATIONTAG = "SolidGeometryAspect_Annotation_Solid";
        private static readonly SchemaNameClassNamePair SOLIDTARGETTYPE = new SchemaNameClassNamePair("Civil", "Solid");

        static public IEnumerable<SchemaNameClassNamePair> AnnotationTargetTypes 
        { 
            get
            {
                yield return SOLIDTARGETTYPE;
            }
        }
        /// <summary>
        /// Despite the Profile name, this reads the solid annotation tag.
        /// </summary>
        public AnnotationGroup ProfileAnnotationGroup 
        { 
            get { return base.GetAnnotationGroup(SolidGeometryAspect.SOLIDANNOTATIONTAG); }
        }
        public IEnumerable<RoleSetOverrides> ProfileRoleSetOverrides 
        { 
            get { return base.GetRoleSetOverrides(SolidGeometryAspect.SOLIDANNOTATIONTAG); }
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
            // Only the solid tag is recognised. Any other tag returns false with a null target
            // type.
            if (tag == SOLIDANNOTATIONTAG)
            {
                targetType = SOLIDTARGETTYPE;
                return true;
            }
            return false;
        }
        #endregion
    }
}
