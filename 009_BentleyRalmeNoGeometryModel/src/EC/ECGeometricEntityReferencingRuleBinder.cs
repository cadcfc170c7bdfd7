using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The abstract EC class of the rules that reference geometric entities (the base of the constrained-point owners
    /// and parameter rules); it adds nothing to the enhanced rule's class.
    /// </summary>
    public class ECGeometricEntityReferencingRuleBinder
    {
        const string CLASS_GeometricEntityReferencingRule = "GeometricEntityReferencingRule";

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<GeometricEntityReferencingRule>(CLASS_GeometricEntityReferencingRule, ECClassBinder<ECEnhancedRuleBinder>.Class);
                return m_class;
            }
        }
    }
}
