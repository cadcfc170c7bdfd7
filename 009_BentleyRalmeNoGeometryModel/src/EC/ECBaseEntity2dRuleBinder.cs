/*
 * Lazily builds and caches the abstract lightweight EC class for BaseEntity2dRule, derived from
 * the class that ECBaseGeometricRuleBinder.Class returns. It adds no properties of its own, so it
 * only serves as a parent in the class chain.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECBaseEntity2dRuleBinder
    {
        const string CLASS_BaseEntity2dRule = "BaseEntity2dRule";

        static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.CreateAbstract<BaseEntity2dRule>(CLASS_BaseEntity2dRule, ECBaseGeometricRuleBinder.Class);
                }

                return m_class;
            }
        }
    }
}
