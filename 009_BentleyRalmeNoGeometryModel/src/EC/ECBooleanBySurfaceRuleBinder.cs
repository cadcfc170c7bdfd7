/*
 * Builds the abstract lightweight class for BooleanBySurfaceRule on first read and caches it, with
 * the enhanced-rule class as its base. The concrete boolean-by-surface binders pass it as their
 * base class.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    class ECBooleanBySurfaceRuleBinder
    {
        private const string CLASS_BooleanBySurfaceRule = "BooleanBySurfaceRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built on a read that finds the field unset. Later reads return the
                // cached object.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.CreateAbstract<BooleanBySurfaceRule>(CLASS_BooleanBySurfaceRule, ECClassBinder<ECEnhancedRuleBinder>.Class);
                }
                return m_class;
            }
        }

    }
}
