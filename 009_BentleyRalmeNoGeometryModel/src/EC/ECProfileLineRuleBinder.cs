/*
 * Provides the abstract EC lightweight class ProfileLineRule, built once under
 * ECBaseGeometricRuleBinder.Class. The binders for ProfileLineBy2LinElemConstraintRule,
 * ProfileLineByOriginGradeRule and ProfileLineByOriginThroughPointRule use it as their parent.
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
public class ECProfileLineRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // The class is abstract, so no factory is given.
                m_class = ModelLightweightClass.CreateAbstract<ProfileLineRule>(CLASS_ProfileLineRule, ECBaseGeometricRuleBinder.Class);

                }
            return m_class;
            }
        }
        private const string CLASS_ProfileLineRule = "ProfileLineRule";
        private static ModelLightweightClass m_class;

        }
}
