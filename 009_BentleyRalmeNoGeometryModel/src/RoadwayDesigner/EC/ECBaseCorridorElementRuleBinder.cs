/*
 * Supplies the EC class for the abstract BaseCorridorElementRule. It is created on the first read
 * of Class, with the enhanced rule binder's class as its base, and cached in m_class. It adds no
 * properties or delegates of its own.
 */
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
        public class ECBaseCorridorElementRuleBinder
        {
            static private ModelLightweightClass m_class;

            private ECBaseCorridorElementRuleBinder()
            {
            }

            public static ModelLightweightClass Class
            {
                get
                {
                    if (null == m_class)
                    {
                        m_class = ModelLightweightClass.CreateAbstract<BaseCorridorElementRule>(CLASS_BaseCorridorElementRule, ECClassBinder<Bentley.RalmeNo.Model.EC.ECEnhancedRuleBinder>.Class);
                    }

                    return m_class;
                }
            }

            private const string CLASS_BaseCorridorElementRule = "BaseCorridorElementRule";
        }
}
