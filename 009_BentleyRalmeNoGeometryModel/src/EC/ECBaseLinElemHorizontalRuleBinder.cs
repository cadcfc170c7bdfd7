using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The abstract EC class of the horizontal rules that make a linear element from another (by distances, offsets);
    /// it adds nothing to the 2D linear rule's class.
    /// </summary>
    public class ECBaseLinElemHorizontalRuleBinder
    {
        const string CLASS_BaseLinElemHorizontalRule = "BaseLinElemHorizontalRule";

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<BaseLinElemHorizontalRule>(CLASS_BaseLinElemHorizontalRule, ECBaseLinearEntity2dRuleBinder.Class);
                return m_class;
            }
        }
    }
}
