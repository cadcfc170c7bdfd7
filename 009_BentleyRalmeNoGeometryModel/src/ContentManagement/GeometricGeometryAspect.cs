using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    using ContentManagementModel = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;

    /// <summary>
    /// The GeometricGeometryAspect class.
    /// </summary>
    public abstract class GeometricGeometryAspect : GeometryAspect
    {
        /// <summary>
        /// Overridden to determine the draw symbology to use based on entity type
        /// </summary>
        protected abstract void GetDrawForEntity(FeaturizedEntity entity, out string draw, out string xsCutDraw);

        /// <summary>
        /// Content of the object to save and load
        /// </summary>
        #region Content
        /// <summary>
        /// Constructs this GeometricGeometryAspect
        /// </summary>
        public GeometricGeometryAspect() : base()
        { }

        /// <summary>
        /// Each view has its own holder; the public path getters fall back to the default template
        /// when a view holder is empty.
        /// </summary>
        private IObjectHolder m_defaultElementTemplateHolder = new ObjectHolder();
        internal IObjectHolder DefaultElementTemplateHolder { get { return m_defaultElementTemplateHolder; } set { m_defaultElementTemplateHolder = value; } }

        private IObjectHolder m_planElementTemplateHolder = new ObjectHolder();
        internal IObjectHolder PlanElementTemplateHolder { get { return m_planElementTemplateHolder; } set { m_planElementTemplateHolder = value; } }

        private IObjectHolder m_profileElementTemplateHolder = new ObjectHolder();
        internal IObjectHolder ProfileElementTemplateHolder { get { return m_profileElementTemplateHolder; } set { m_profileElementTemplateHolder = value; } }

        private IObjectHolder m_crossSectionElementTemplateHolder = new ObjectHolder();
        internal IObjectHolder CrossSectionElementTemplateHolder { get { return m_crossSectionElementTemplateHolder; } set { m_crossSectionElementTemplateHolder = value; } }

        private IObjectHolder m_threeDElementTemplateHolder = new ObjectHolder();
        internal IObjectHolder ThreeDElementTemplateHolder { get { return m_threeDElementTemplateHolder; } set { m_threeDElementTemplateHolder = value; } }

        private IObjectHolder m_schematicElementTemplateHolder = new ObjectHolder();
        internal IObjectHolder SchematicElementTemplateHolder { get { return m_schematicElementTemplateHolder; } set { m_schematicElementTemplateHolder = value; } }

        /// <summary>
        /// Gets the name of this GeometricGeometryAspect without the entity type
        /// </summary>
        public string NameWithoutType
        {
            get
            {
                // Strips the separator and everything after it, e.g. "Road>~Surface" becomes
                // "Road"; names without the separator are returned whole.
                string stripedName = Name;
                if (stripedName.Contains(GEOMETRYASPECT_NAME_SEPARATOR))
                    stripedName = this.Name.Substring(0, this.Name.IndexOf(GEOMETRYASPECT_NAME_SEPARATOR));
                return stripedName;
            }
        }

        /// <summary>
        /// Gets the ElementTemplate, if any, that is used for any type of display not covered by a more specific type (PlanTemplate, ProfileTemplate, etc
        /// </summary>
        public ElementTemplate DefaultElementTemplate { get { return DefaultElementTemplateHolder.ObjectReference as ElementTemplate; } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for any type of display not covered by a more specific type (PlanTemplate, ProfileTemplate, etc
        /// </summary>
        public string DefaultTemplatePath { get { return (DefaultElementTemplate != null ? DefaultElementTemplate.Path : string.Empty); } }

        /// <summary>
        /// Gets the ElementTemplate, if any, that is used for Plan display
        /// </summary>
        public ElementTemplate PlanElementTemplate { get { return PlanElementTemplateHolder.ObjectReference as ElementTemplate; } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for Plan display
        /// </summary>
        public string PlanTemplatePath { get { return (PlanElementTemplate != null ? PlanElementTemplate.Path : DefaultTemplatePath); } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for Plan display
        /// </summary>
        public string PlanTemplatePath_NoDefault { get { return (PlanElementTemplate != null ? PlanElementTemplate.Path : string.Empty); } }

        /// <summary>
        /// Sets the path to the ElementTemplate, if any, that is used for Plan display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">Path to the ElementTemplate</param>
        public void SetPlanTemplatePath(CivilModel model, string value)
        {
            // With no model or root file the setter does nothing, leaving any previous template in
            // place.
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                PlanElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Sets the template, if any, that is used for Plan display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">ElementTemplate</param>
        public void SetPlanTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                PlanElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Gets the ElementTemplate, if any, that is used for Profile display
        /// </summary>
        public ElementTemplate ProfileElementTemplate { get { return ProfileElementTemplateHolder.ObjectReference as ElementTemplate; } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for Profile display
        /// </summary>
        public string ProfileTemplatePath { get { return (ProfileElementTemplate != null ? ProfileElementTemplate.Path : DefaultTemplatePath); } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for Profile display
        /// </summary>
        public string ProfileTemplatePath_NoDefault { get { return (ProfileElementTemplate != null ? ProfileElementTemplate.Path : string.Empty); } }

        /// <summary>
        /// Sets the path to the ElementTemplate, if any, that is used for Profile display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">Path to the ElementTemplate</param>
        public void SetProfileTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                ProfileElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Sets the template, if any, that is used for Profile display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">ElementTemplate</param>
        public void SetProfileTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                ProfileElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Gets the ElementTemplate, if any, that is used for CrossSection display
        /// </summary>
        public ElementTemplate CrossSectionElementTemplate { get { return CrossSectionElementTemplateHolder.ObjectReference as ElementTemplate; } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for CrossSection display
        /// </summary>
        public string CrossSectionTemplatePath { get { return (CrossSectionElementTemplate != null ? CrossSectionElementTemplate.Path : DefaultTemplatePath); } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for CrossSection display
        /// </summary>
        public string CrossSectionTemplatePath_NoDefault { get { return (CrossSectionElementTemplate != null ? CrossSectionElementTemplate.Path : string.Empty); } }

        /// <summary>
        /// Sets the path to the ElementTemplate, if any, that is used for CrossSection display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">Path to the ElementTemplate</param>
        public void SetCrossSectionTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                CrossSectionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Sets the template, if any, that is used for CrossSection display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">ElementTemplate</param>
        public void SetCrossSectionTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                CrossSectionElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Gets the ElementTemplate, if any, that is used for 3D display
        /// </summary>
        public ElementTemplate ThreeDElementTemplate { get { return ThreeDElementTemplateHolder.ObjectReference as ElementTemplate; } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for 3D display
        /// </summary>
        public string ThreeDTemplatePath { get { return (ThreeDElementTemplate != null ? ThreeDElementTemplate.Path : DefaultTemplatePath); } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for 3D display
        /// </summary>
        public string ThreeDTemplatePath_NoDefault { get { return (ThreeDElementTemplate != null ? ThreeDElementTemplate.Path : string.Empty); } }

        /// <summary>
        /// Sets the path to the ElementTemplate, if any, that is used for Schematic display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">Path to the ElementTemplate</param>
        public void SetSchematicTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                SchematicElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Sets the template, if any, that is used for Schematic display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">ElementTemplate</param>
        public void SetSchematicTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = (model != null ? model.RootFile : null);
            if (rootFile != null)
                SchematicElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for Schematic  display
        /// </summary>
        public string SchematicTemplatePath { get { return (SchematicElementTemplate != null ? SchematicElementTemplate.Path : DefaultTemplatePath); } }

        /// <summary>
        /// Gets the path to the ElementTemplate, if any, that is used for Schematic display
        /// </summary>
        public string SchematicTemplatePath_NoDefault { get { return (SchematicElementTemplate != null ? SchematicElementTemplate.Path : string.Empty); } }

        /// <summary>
        /// Gets the ElementTemplate, if any, that is used for Schematic display
        /// </summary>
        public ElementTemplate SchematicElementTemplate { get { return SchematicElementTemplateHolder.ObjectReference as ElementTemplate; } }

        #endregion

        /// <summary>
        /// Behaviors with regards to performing
        /// 
        /// All Geometric ObjectSettings Aspects will
        /// function in the way. 
        /// </summary>
        #region Behaviors

        #region Apply

        /// <summary>
        /// Applies the geometry aspect to the entity.
        /// </summary>
        /// <param name="objectSpace">The the object space.</param>
        /// <param name="entity">The entity.</param>
        /// <param name="changeInfo">The change info.</param>
        /// <param name="info">The dependency cycle info.</param>
        protected sealed override void ApplyGeometryAspectToObject(IObjectTracker objectSpace, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info)
        {
            // Draw paths are chosen by the subclass before the provider lookup, so
            // GetDrawForEntity runs even when no provider exists.
            if (entity == null)
                return;

            string draw;
            string xsCutDraw;
            GetDrawForEntity(entity, out draw, out xsCutDraw);

            GeometryAspectProvider provider = ContentManagementProviders.Instance.GetGeometryAspectProvider(this.DomainClass);

            // Without a provider for the domain class neither symbology is applied.
            if (provider == null)
                return;

            // An empty draw path means no template resolved, so the main symbology is skipped.
            if (!string.IsNullOrEmpty(draw))
                ProviderApplyGeometryAspectToObject(objectSpace, entity, changeInfo, info, draw, provider);

            if (!string.IsNullOrEmpty(xsCutDraw))
            {
                // Cut symbology is applied only when the provider is a geometric provider; others
                // silently skip it.
                GeometricGeometryAspectProvider geoProv = provider as GeometricGeometryAspectProvider;
                if (geoProv != null)
                {
                    geoProv.ApplyXSCutGraphicsSymbology(objectSpace, xsCutDraw, entity, changeInfo, info);
                }
            }

        }

        /// <summary>
        /// Called to apply geometry aspect to the provider
        /// </summary>
        /// <param name="objectSpace">Object space</param>
        /// <param name="entity">Feature that is being applied</param>
        /// <param name="changeInfo">Info about the entity itself</param>
        /// <param name="info">Cycle info</param>
        /// <param name="draw">Draw symbology to use</param>
        /// <param name="provider">Provider to use</param>
        protected virtual void ProviderApplyGeometryAspectToObject(IObjectTracker objectSpace, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info, string draw, GeometryAspectProvider provider)
        {
            provider.ApplyGeometryAspectToObject(objectSpace, draw, entity, changeInfo, info);
        }
        #endregion

        #endregion

        /// <summary>
        /// Assigns to entity.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="domainClass">The domain class.</param>
        /// <param name="entity">The entity.</param>
        /// <param name="info">The dependency cycle info.</param>
        protected override void OnAssignedToEntity(IObjectTracker objectSpace, Type domainClass, FeaturizedEntity entity,
            DependencyCycleInfo info)
        {
            base.OnAssignedToEntity(objectSpace, domainClass, entity, info);
        }

        /// <summary>
        /// Unassigns to entity.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="entity">The entity.</param>
        /// <param name="info">The dependency cycle info.</param>
        protected override void OnUnassignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        {
            base.OnUnassignedToEntity(objectSpace, entity, info);
        }

        #region Copy functions

        /// <summary>
        /// Copies geometryAspect, including its element templates, into this aspect within the ContentManagementModel targetModel
        /// </summary>
        /// <param name="targetModel">The target model</param>
        /// <param name="geometryAspect">The geometry aspect to copy</param>
        public override void CopyFrom(ContentManagementModel targetModel, GeometryAspect geometryAspect)
        {
            // Base data is copied first; template links copy only when the source is also a
            // geometric aspect.
            base.CopyFrom(targetModel, geometryAspect);

            GeometricGeometryAspect ga = geometryAspect as GeometricGeometryAspect;
            if (ga == null)
                return;

            // Every template is re-created in the target model's root file, so the copy references
            // target-side templates rather than the source's.
            SetDefaultTemplate(targetModel.CivilModel, ga.DefaultElementTemplate);
            SetPlanTemplate(targetModel.CivilModel, ga.PlanElementTemplate);
            SetProfileTemplate(targetModel.CivilModel, ga.ProfileElementTemplate);
            SetCrossSectionTemplate(targetModel.CivilModel, ga.CrossSectionElementTemplate);
            SetThreeDTemplate(targetModel.CivilModel, ga.ThreeDElementTemplate);
            SetSchematicTemplate(targetModel.CivilModel, ga.SchematicElementTemplate);
        }

        /// <summary>
        /// Synch the target feature definition from source feature definition.
        /// </summary>
        /// <param name="targetObjectSpace">The targt object space.</param>
        /// <param name="targetModel">The target model.</param>
        /// <param name="libraryObjectSpace">The source object space.</param>
        /// <param name="sourceEntity">The entity to sync from.</param>
        /// <param name="presentationSync">Action to call if presentation sync is required.</param>
        public override void OnSyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
        {
            GeometricGeometryAspect ga = sourceEntity as GeometricGeometryAspect;
            if (ga == null)
                return;

            // Each template syncs into this aspect's matching template; views with no template set
            // here are skipped.
            if (ga.DefaultElementTemplate != null && DefaultElementTemplate != null)
                DefaultElementTemplate.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, ga.DefaultElementTemplate, presentationSync);
            if (ga.PlanElementTemplate != null && PlanElementTemplate != null)
                PlanElementTemplate.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, ga.PlanElementTemplate, presentationSync);
            if (ga.ProfileElementTemplate != null && ProfileElementTemplate != null)
                ProfileElementTemplate.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, ga.ProfileElementTemplate, presentationSync);
            if (ga.CrossSectionElementTemplate != null && CrossSectionElementTemplate != null)
                CrossSectionElementTemplate.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, ga.CrossSectionElementTemplate, presentationSync);
            if (ga.ThreeDElementTemplate != null && ThreeDElementTemplate != null)
                ThreeDElementTemplate.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, ga.ThreeDElementTemplate, presentationSync);
            if (ga.SchematicElementTemplate != null && SchematicElementTemplate != null)
                SchematicElementTemplate.SyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, ga.SchematicElementTemplate, presentationSync);
        }

        #endregion

        #region Template path overrides

        /// <summary>
        /// Sets the path to the ElementTemplate, if any, that is used for any type of display not covered by a more specific type (PlanTemplate, ProfileTemplate, etc
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">Path to the ElementTemplate</param>
        public override sealed void SetDefaultTemplatePath(CivilModel model, string value)
        {
            // Same rule as the other setters: no model or root file means no change.
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                DefaultElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Sets the template, if any, that is used for any type of display not covered by a more specific type (PlanTemplate, ProfileTemplate, etc
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">ElementTemplate</param>
        public override sealed void SetDefaultTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                DefaultElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Sets the path to the ElementTemplate, if any, that is used for 3D display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">Path to the ElementTemplate</param>
        public override sealed void SetThreeDTemplatePath(CivilModel model, string value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                ThreeDElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }

        /// <summary>
        /// Sets the template, if any, that is used for 3D display
        /// </summary>
        /// <param name="model">Model where template will be stored</param>
        /// <param name="value">ElementTemplate</param>
        public override sealed void SetThreeDTemplate(CivilModel model, ElementTemplate value)
        {
            RootFile rootFile = model?.RootFile;
            if (rootFile != null)
                ThreeDElementTemplateHolder.ObjectReference = rootFile.GetOrCreateTemplate(value);
        }
        #endregion

        #region Helpers

        /// <summary>
        /// Reads the group name from the named XML attribute; returns false if the attribute is
        /// absent or empty or no group of that name exists.
        /// </summary>
        protected bool GetAnnotationGroup(IObjectSpace objectSpace, string groupName, XmlNode gaElement, out AnnotationGroup ag)
        {
            ag = null;
            if (gaElement.Attributes.GetNamedItem(groupName) != null)
            {
                string agName = gaElement.Attributes.GetNamedItem(groupName).Value;
                if (!string.IsNullOrEmpty(agName) && ContentManagementModel.TryGetAnnotationGroupByName(objectSpace, agName, out ag))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Name separator
        /// </summary>
        public const string GEOMETRYASPECT_NAME_SEPARATOR = ">~";

        #endregion
    }
}
