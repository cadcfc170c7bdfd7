/*
 * Supplies the cached EC lightweight class for ProfileLineByOriginThroughPointRule, a concrete
 * child of ECProfileLineRuleBinder.Class. The first read of Class builds it, later reads reuse it,
 * and it declares no properties.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECProfileLineByOriginThroughPointRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // The lambda creates new ProfileLineByOriginThroughPointRule instances when the
                // class needs them.
                m_class = ModelLightweightClass.Create<ProfileLineByOriginThroughPointRule>(CLASS_ProfileLineByOriginThroughPointRule, ECProfileLineRuleBinder.Class, () => ProfileLineByOriginThroughPointRule.Create());

                }
            return m_class;
            }
        }
        private const string CLASS_ProfileLineByOriginThroughPointRule = "ProfileLineByOriginThroughPointRule";
        private static ModelLightweightClass m_class;

        }
}
