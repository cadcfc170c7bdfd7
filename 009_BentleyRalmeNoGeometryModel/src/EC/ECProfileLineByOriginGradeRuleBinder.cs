/*
 * Registers ProfileLineByOriginGradeRule as a concrete EC lightweight class whose parent is
 * ECProfileLineRuleBinder.Class. The definition is created once on first access and adds no
 * properties.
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
public class ECProfileLineByOriginGradeRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // Unlike the abstract ProfileLineRule parent, this class gets a factory lambda
                // that creates new instances.
                m_class = ModelLightweightClass.Create<ProfileLineByOriginGradeRule>(CLASS_ProfileLineByOriginGradeRule, ECProfileLineRuleBinder.Class, () => ProfileLineByOriginGradeRule.Create());

                }
            return m_class;
            }
        }
        private const string CLASS_ProfileLineByOriginGradeRule = "ProfileLineByOriginGradeRule";
        private static ModelLightweightClass m_class;

        }
}
