/*
 * Describes the GeometryAspectNameSet type to the EC lightweight layer. The class is built once on
 * the first read of Class, with a factory lambda for GeometryAspectNameSet.Create and the class
 * that ECClassBinder returns for ECNamedEntitySetEmbeddingBinder. Unlike ECCategoryNameSetBinder,
 * it registers no holder, list or property callbacks.
 */
namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    using Be.Rule;
    using Be.Imodel;
    using Bentley.RalmeNo.Annotation;
    using Bentley.RalmeNo.CadSystem.Interfaces;
    using Bentley.RalmeNo.Graphics.EC;
    using Bentley.RalmeNo.Model.EC;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.RalmeNo.DgnPlatform.Platform;
    using Bentley.RalmeNo.CompatibilityAssist.DependentProperty;
    
    using Bentley.ECObjects.Lightweight;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.Instance;

    using Bentley.RalmeNo.Objects.Support;
    
    
    public class ECGeometryAspectNameSetBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_GeometryAspectNameSet = "GeometryAspectNameSet";
        public static ModelLightweightClass Class
        {
            get {
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<GeometryAspectNameSet>(CLASS_GeometryAspectNameSet, ECClassBinder<Bentley.RalmeNo.Model.EC.ECNamedEntitySetEmbeddingBinder>.Class, () => GeometryAspectNameSet.Create());
                    // Runs inside the null check, so ECHelpers.SetPreviousClassName is applied
                    // once to the cached class. It receives the name FeatureDefinitionNameSet and
                    // the schema name given here.
                    ECHelpers.SetPreviousClassName(m_class, "FeatureDefinitionNameSet", "Bentley_Civil__Model_ContentManagement.03.01"); 
                }
                return m_class;
            }
        }

    }
}
