using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Abstract parent for the profile rules that project a featurized entity; it adds no
    /// properties of its own.
    /// </summary>
    public class ECBaseProfileByProjectingFeaturizedEntityRuleBinder
    {
        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_BaseProfileByProjectingFeaturizedEntityRule = "BaseProfileByProjectingFeaturizedEntityRule";

        /// <summary>
        /// Created on the first read of Class and then reused, with no lock around the null check.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Create the "BaseProfileByProjectingFeaturizedEntityRule" model lightweigth class
                    m_class = ModelLightweightClass.CreateAbstract<BaseProfileByProjectingFeaturizedEntityRule>(
                        CLASS_BaseProfileByProjectingFeaturizedEntityRule, ECBaseProfileEntityRuleBinder.Class);
                    // no properties defined for the "BaseProfileByProjectingFeaturizedEntityRule" model lightweigth class
                }
                return m_class;
            }
        }
    }
}
