/*
 * Defines the concrete EC lightweight class for ProfileLineBy2LinElemConstraintRule under
 * ECProfileLineRuleBinder.Class. It is built on the first read of Class, cached, and declares no
 * properties of its own.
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
public class ECProfileLineBy2LinElemConstraintRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // The lambda is the factory for new instances, and reading the parent's Class
                // builds that definition first if needed.
                m_class = ModelLightweightClass.Create<ProfileLineBy2LinElemConstraintRule>(CLASS_ProfileLineBy2LinElemConstraintRule, ECProfileLineRuleBinder.Class, () => ProfileLineBy2LinElemConstraintRule.Create());
                }
            return m_class;
            }
        }
        private const string CLASS_ProfileLineBy2LinElemConstraintRule   = "ProfileLineBy2LinElemConstraintRule";
        private static ModelLightweightClass m_class;

        }
}
