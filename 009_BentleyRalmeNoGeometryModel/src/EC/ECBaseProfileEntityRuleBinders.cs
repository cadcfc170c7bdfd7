/*
 * Defines the abstract lightweight EC classes for profile entity rules as a chain of definitions
 * that are built on first use and then cached. Reading Class on ECBaseProfileEntityRuleBinder or
 * ECProfileEntityRuleWithContextBinder first reads ECSuperBaseProfileEntityRuleBinder.Class, which
 * in turn reads ECBaseLinearEntity2dRuleBinder.Class. Each parent definition therefore exists
 * before its child is created. None of the three classes declares properties of its own.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECSuperBaseProfileEntityRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
                if (null == m_class)
                {
                // Abstract, so no factory is passed; later reads skip this branch and return the
                // cached definition.
                m_class = ModelLightweightClass.CreateAbstract<SuperBaseProfileEntityRule>(CLASS_SuperBaseProfileEntityRule, ECBaseLinearEntity2dRuleBinder.Class);
                }
            return m_class;
            }
        }
        private const string CLASS_SuperBaseProfileEntityRule = "SuperBaseProfileEntityRule";
        private static ModelLightweightClass m_class;
        }
public class ECBaseProfileEntityRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                m_class = ModelLightweightClass.CreateAbstract<BaseProfileEntityRule>(CLASS_BaseProfileEntityRule, ECSuperBaseProfileEntityRuleBinder.Class);
                }
            return m_class;
            }
        }
        private const string CLASS_BaseProfileEntityRule = "BaseProfileEntityRule";
        private static ModelLightweightClass m_class;

        }
public class ECProfileEntityRuleWithContextBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // Uses the same parent as BaseProfileEntityRule, so the two are sibling classes.
                m_class = ModelLightweightClass.CreateAbstract<ProfileEntityRuleWithContext>(CLASS_ProfileEntityRuleWithContext, ECSuperBaseProfileEntityRuleBinder.Class);

                }
            return m_class;
            }
        }
        private const string CLASS_ProfileEntityRuleWithContext = "ProfileEntityRuleWithContext";
        private static ModelLightweightClass m_class;

        }

}
