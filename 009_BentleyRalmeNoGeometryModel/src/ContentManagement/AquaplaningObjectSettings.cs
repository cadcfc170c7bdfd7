/*
 * Stores the display settings for aquaplaning analysis objects. Six geometry aspects are each kept
 * in the base settings under their own string tag. There is also a flag for template geometry and
 * a choice of flow-line water-depth formula. When the settings are assigned to an entity, one of
 * the aspects is chosen by the entity's runtime type. Any other entity type is handed back to the
 * base class. Reads and writes of each aspect go through the base tag helpers, so the tags below
 * are the only link between a property and its stored value.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class AquaplaningObjectSettings : ApplicationObjectSettings
    {
        #region Constants
        /// <summary>
        /// Each tag is the key handed to the inherited get and set helpers. Each tag must stay
        /// unique: if two properties shared a tag, writing one would overwrite the other.
        /// </summary>
        private const string m_tagLowRiskGeometryAspect = "TagLowRisk";
        private const string m_tagAcceptableRiskGeometryAspect = "TagAcceptableRisk";
        private const string m_tagHighRiskGeometryAspect = "TagHighRisk";
        private const string m_tagUnacceptableRiskGeometryAspect = "TagUnacceptableRisk";
        private const string m_tagSurfaceGeometryAspect = "TagSurface";
        private const string m_tagLinearGeometryAspect = "TagLinear";
        #endregion

        #region Private Fields
        /// <summary>
        /// This is a plain flag with no side effects in this class. It reads false, the C# field
        /// default, until a caller sets it.
        /// </summary>
        private bool m_createTemplateGeometry;
        /// <summary>
        /// The entry is created at construction holding the Gallaway option, so FormulaOption
        /// returns that entry until a caller replaces it.
        /// </summary>
        private OptionEntry<FlowLineWaterDepthFormulaOption> m_formulaOption = new OptionEntry<FlowLineWaterDepthFormulaOption>(FlowLineWaterDepthFormulaOption.Gallaway);
        #endregion

        #region Properties
        public static AquaplaningObjectSettings Create()
        {
            return new AquaplaningObjectSettings();
        }

        public bool CreateTemplateGeometry
        {
            get { return m_createTemplateGeometry; }
            set { m_createTemplateGeometry = value; }
        }

        public GeometryAspect LowRiskGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagLowRiskGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagLowRiskGeometryAspect, value); }
        }

        public GeometryAspect AcceptableRiskGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagAcceptableRiskGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagAcceptableRiskGeometryAspect, value); }
        }

        public GeometryAspect HighRiskGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagHighRiskGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagHighRiskGeometryAspect, value); }
        }

        public GeometryAspect UnacceptableRiskGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagUnacceptableRiskGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagUnacceptableRiskGeometryAspect, value); }
        }

        public GeometryAspect SurfaceGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagSurfaceGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagSurfaceGeometryAspect, value); }
        }

        public GeometryAspect LinearGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagLinearGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagLinearGeometryAspect, value); }
        }
        #endregion Properties

        #region Methods
        public OptionEntry<FlowLineWaterDepthFormulaOption> FormulaOption
        {
            get { return m_formulaOption; }
            set { m_formulaOption = value; }
        }
        /// <summary>
        /// The type tests run in order and the first match wins. Surface entities and flow model
        /// components both get SurfaceGeometryAspect, and linear entities get LinearGeometryAspect.
        /// The four risk aspects are never applied here. Any entity matching none of the three
        /// tests goes to the base implementation unchanged.
        /// </summary>
        protected override void OnAssignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        {
            if (entity is SurfaceEntity)
            {
                entity.SetGeometryAspect(SurfaceGeometryAspect);
            }
            else if (entity is FlowModelComponent)
            {
                entity.SetGeometryAspect(SurfaceGeometryAspect);
            }
            else if (entity is LinearEntity)
            {
                entity.SetGeometryAspect(LinearGeometryAspect);
            }
            else
            {
                base.OnAssignedToEntity(objectSpace, entity, info);
            }
        }
        /// <summary>
        /// The override returns the base value unchanged and adds no behaviour of its own.
        /// </summary>
        protected override Entity ParentForEmbedding
        {
            get
            {
                return base.ParentForEmbedding;
            }
        }
        protected override Entity EffectiveEntity
        {
            get
            {
                return base.EffectiveEntity;
            }
        }
        #endregion Methods
    }
}
