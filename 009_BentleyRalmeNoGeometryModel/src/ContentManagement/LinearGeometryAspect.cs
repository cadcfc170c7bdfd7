using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    #region LinearGeometryAspect

    /// <summary>
    /// Geometry Aspect class for Linear geometry annotation (Plan, Profile, Cross Section)
    /// </summary>
    [ProviderExtension]
    public sealed class LinearGeometryAspect : GeometricGeometryAspect
    {
        #region Constructors
        /// <summary>
        /// Factory method to construct a Linear Geometry Aspect object.
        /// </summary>

        internal static LinearGeometryAspect Create()
        {
            return new LinearGeometryAspect();
        }

        private LinearGeometryAspect()
        {
        }
        #endregion


        #region IGeometryAspect Implementation

        /// <inheritdoc/>
        public override void CopyFrom (ContentManagementModel.ContentManagementModel targetModel, GeometryAspect geometryAspect)
        {
            // The base copy runs first, so the shared template paths are in place before the
            // linear-only templates are added on top of them.
            base.CopyFrom (targetModel, geometryAspect);
            // A source of another aspect type contributes only the shared part, and the arc,
            // spiral and intersection templates stay unchanged.
            var linearGeometryAspect = geometryAspect as LinearGeometryAspect;
            if (linearGeometryAspect != null)
            {
                // Templates are resolved against the target model's root file, so the copy refers
                // to that file's template and not to the source library's template.
                SetPlanArcTemplate (targetModel.CivilModel, linearGeometryAspect.PlanArcElementTemplate);
                SetPlanSpiralTemplate (targetModel.CivilModel, linearGeometryAspect.PlanSpiralElementTemplate);
                SetProfileIntersectionTemplate (targetModel.CivilModel, linearGeometryAspect.ProfileIntersectionElementTemplate);
            }
        }

        /// <inheritdoc/>
        public override void OnSyncFrom (IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Model.Entity sourceEntity, Action<INamedEntity> presentationSync)
        {
            base.OnSyncFrom (targetObjectSpace, targetModel, libraryObjectSpace, sourceEntity, presentationSync);
            var source = sourceEntity as LinearGeometryAspect;
            // Only a LinearGeometryAspect carries the extra templates, so any other source stops
            // after the base sync.
            if (source == null)
            {
                return;
            }

            // A template that is not set on the source is skipped, which leaves the local choice
            // as it is instead of clearing it; so is one this aspect does not hold.
            if (source.PlanArcElementTemplate != null)
            {
                PlanArcElementTemplate?.SyncFrom (targetObjectSpace, targetModel, libraryObjectSpace, source.PlanArcElementTemplate, presentationSync);
            }
            if (source.PlanSpiralElementTemplate != null)
            {
                PlanSpiralElementTemplate?.SyncFrom (targetObjectSpace, targetModel, libraryObjectSpace, source.PlanSpiralElementTemplate, presentationSync);
            }
            if (source.ProfileIntersectionElementTemplate != null)
            {
                ProfileIntersectionElementTemplate?.SyncFrom (targetObjectSpace, targetModel, libraryObjectSpace, source.ProfileIntersectionElementTemplate, presentationSync);
            }
        }

        /// <summary>
        /// Determine the draw path and optional cross section draw path for the specified entity.  This should set the draw
        /// path and possibly the xsCutDraw, based upon PlanTemplatePath and CrossSectionTemplatePath and whatever other aspect properties
        /// the implementation supports.
        /// </summary>
        protected override void GetDrawForEntity(FeaturizedEntity entity, out string draw, out string xsCutDraw)
        {
            // Both outputs start empty, so an entity that matches no branch, or a plan path that
            // is not set, produces no draw.
            draw = string.Empty;
            xsCutDraw = string.Empty;
            if (entity is LinearEntity2dInPlan)
            {
                if (!string.IsNullOrEmpty(PlanTemplatePath))
                {
                    draw = PlanTemplatePath;

                    // The arc and spiral paths fall back to PlanTemplatePath, so when both equal
                    // the plan path nothing is joined. For example, plan "P" and arc "A" give "P;A".
                    if ((!string.IsNullOrEmpty(PlanArcTemplatePath) && PlanArcTemplatePath != PlanTemplatePath)
                        || (!string.IsNullOrEmpty(PlanSpiralTemplatePath) && PlanSpiralTemplatePath != PlanTemplatePath))
                    {
                        draw = draw + ";" + PlanArcTemplatePath;
                        // The arc path keeps its place before the spiral path. With plan "P", arc
                        // equal to "P" and spiral "S", the result is "P;P;S".
                        if (!string.IsNullOrEmpty(PlanSpiralTemplatePath) && PlanSpiralTemplatePath != PlanTemplatePath)
                        {
                            draw = draw + ";" + PlanSpiralTemplatePath;
                        }
                    }
                }
            }
            else if (entity is LinearEntity3d)
            {
                // Only 3D linear geometry gets a cross-section cut draw. Every other branch leaves
                // xsCutDraw empty.
                draw = ThreeDTemplatePath;
                xsCutDraw = CrossSectionTemplatePath;
            }
            else if (entity is PointEntity2d pe2 && pe2.GeometricSpace.GeometricSpaceType == GeometricSpaceType.LongSectionSpace)
            {
                // This falls back to PlanTemplatePath when no intersection template is set.
                draw = ProfileIntersectionTemplatePath;
            }
            else
            {
                if (!string.IsNullOrEmpty(PlanTemplatePath))
                {
                    draw = PlanTemplatePath;
                }
            }
        }

        #endregion

        #region IHasChildObjects Implementation

        /// <summary>
        /// The holders are internal and settable, so a holder can be swapped as a whole. The typed
        /// getters below read through whichever holder is current.
        /// </summary>
        internal IObjectHolder PlanArcElementTemplateHolder { get; set; } = new ObjectHolder();
        private ElementTemplate PlanArcElementTemplate => PlanArcElementTemplateHolder.ObjectReference as ElementTemplate;
        /// <summary>
        /// Plan Arc Template Path.  If plan arc template is not explictly set, returns the PlanTemplatePath
        /// </summary>
        public string PlanArcTemplatePath => PlanArcElementTemplate != null ? PlanArcElementTemplate.Path : PlanTemplatePath;
        /// <summary>
        /// Plan Arc Template Path.  Does not return PlanTemplatePath if plan arc template is not explictly set, returns an empty string
        /// </summary>
        public string PlanArcTemplatePath_NoDefault => PlanArcElementTemplate != null ? PlanArcElementTemplate.Path : string.Empty;
        /// <summary>
        /// If the model or its root file is null, the call does nothing and the existing template
        /// stays.
        /// </summary>
        public void SetPlanArcTemplatePath(CivilModel model, string value)
        {
            var root = model?.RootFile;
            if (root != null)
                PlanArcElementTemplateHolder.ObjectReference = root.GetOrCreateTemplate (value);
        }
        public void SetPlanArcTemplate(CivilModel model, ElementTemplate value)
        {
            var root = model?.RootFile;
            if (root != null)
                PlanArcElementTemplateHolder.ObjectReference = root.GetOrCreateTemplate(value);
        }

        internal IObjectHolder PlanSpiralElementTemplateHolder { get; set; } = new ObjectHolder();
        private ElementTemplate PlanSpiralElementTemplate => PlanSpiralElementTemplateHolder.ObjectReference as ElementTemplate;
        /// <summary>
        /// Plan Spiral Template Path.  If plan spiral template is not explictly set, returns the PlanTemplatePath
        /// </summary>
        public string PlanSpiralTemplatePath => PlanSpiralElementTemplate != null ? PlanSpiralElementTemplate.Path : PlanTemplatePath;
        /// <summary>
        /// Plan Spiral Template Path.  Does not return PlanTemplatePath if plan spiral template is not explictly set, returns an empty string
        /// </summary>
        public string PlanSpiralTemplatePath_NoDefault => PlanSpiralElementTemplate != null ? PlanSpiralElementTemplate.Path : string.Empty;
        public void SetPlanSpiralTemplatePath(CivilModel model, string value)
        {
            var root = model?.RootFile;
            if (root != null)
                PlanSpiralElementTemplateHolder.ObjectReference = root.GetOrCreateTemplate(value);
        }
        public void SetPlanSpiralTemplate(CivilModel model, ElementTemplate value)
        {
            var root = model?.RootFile;
            if (root != null)
                PlanSpiralElementTemplateHolder.ObjectReference = root.GetOrCreateTemplate(value);
        }


        internal IObjectHolder ProfileIntersectionElementTemplateHolder { get; set; } = new ObjectHolder();
        private ElementTemplate ProfileIntersectionElementTemplate => ProfileIntersectionElementTemplateHolder.ObjectReference as ElementTemplate;
        /// <summary>
        /// Intersection Template Path.  If intersection template is not explictly set, returns the PlanTemplatePath
        /// </summary>
        public string ProfileIntersectionTemplatePath => ProfileIntersectionElementTemplate != null ? ProfileIntersectionElementTemplate.Path : PlanTemplatePath;
        /// <summary>
        /// Profile Intersection Template Path.  Does not return PlanTemplatePath if profile intersection template is not explictly set, returns an empty string
        /// </summary>
        public string ProfileIntersectionTemplatePath_NoDefault => ProfileIntersectionElementTemplate != null ? ProfileIntersectionElementTemplate.Path : string.Empty;
        public void SetProfileIntersectionTemplatePath(CivilModel model, string value)
        {
            var root = model?.RootFile;
            if (root != null)
                ProfileIntersectionElementTemplateHolder.ObjectReference = root.GetOrCreateTemplate(value);
        }
        public void SetProfileIntersectionTemplate(CivilModel model, ElementTemplate value)
        {
            var root = model?.RootFile;
            if (root != null)
                ProfileIntersectionElementTemplateHolder.ObjectReference = root.GetOrCreateTemplate(value);
        }

        #endregion

        public override Type DomainClass => typeof(LinearEntity);

        #region Factory
        /// <summary>
        /// Creates a LinearGeometryAspect
        /// </summary>
        /// <returns>LinearGeometryAspect</returns>
        public static LinearGeometryAspect CreateNewLinearGeometryAspect()
        {
            return Create();
        }
        #endregion

        #region Annotation Groups

        /// <summary>
        /// The target types are static and shared by every instance. TryGetAnnotationTargetType
        /// returns these same objects.
        /// </summary>
        private static readonly SchemaNameClassNamePair ALIGNMENTTARGETTYPE = new SchemaNameClassNamePair ("Civil", "Alignment");
        private static readonly SchemaNameClassNamePair LINEARENTITY3DTARGETTYPE = new SchemaNameClassNamePair ("Civil", "Linear3dItem");

        /// <summary>
        /// These tags are public constants and are used as keys for annotation groups and role-set
        /// overrides, so changing a value breaks the lookup of existing data.
        /// </summary>
        public const string ALIGNMENTANNOTATIONTAG = "LinearGeometryAspect_Annotation_Alignment";
        public const string LINEARENTITY3DANNOTATIONTAG = "LinearGeometryAspect_Annotation_LinearEntity3d";

        public static IEnumerable<SchemaNameClassNamePair> AnnotationTargetTypes
        {
            get
            {
                yield return ALIGNMENTTARGETTYPE;
                yield return LINEARENTITY3DTARGETTYPE;
            }
        }

        public AnnotationGroup AlignmentAnnotationGroup => GetAnnotationGroup (ALIGNMENTANNOTATIONTAG);
        public AnnotationGroup ThreeDAnnotationGroup => GetAnnotationGroup (LINEARENTITY3DANNOTATIONTAG);

        public IEnumerable<RoleSetOverrides> AlignmentRoleSetOverrides => GetRoleSetOverrides (ALIGNMENTANNOTATIONTAG);
        public IEnumerable<RoleSetOverrides> ThreeDRoleSetOverrides => GetRoleSetOverrides (LINEARENTITY3DANNOTATIONTAG);

        /// <summary>
        /// This returns false and a null target type for any tag not defined in this class,
        /// including null.
        /// </summary>
        public override bool TryGetAnnotationTargetType (string tag, out SchemaNameClassNamePair targetType)
        {
            targetType = null;
            switch (tag)
            {
                case ALIGNMENTANNOTATIONTAG: targetType = ALIGNMENTTARGETTYPE; return true;
                case LINEARENTITY3DANNOTATIONTAG: targetType = LINEARENTITY3DTARGETTYPE; return true;
                default: return false;
            }
        }

        #endregion
    }

    #endregion
}
