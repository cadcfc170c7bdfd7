using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    // Base Type LightweightClass Binder
    public class ECBaseProfileByProjectingLineEnt3dRuleBinder
    {
        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_BaseProfileByProjectingLineEnt3dRule = "BaseProfileByProjectingLineEnt3dRule";

        /// <summary>
        /// Abstract parent for the profile rules that project a line entity, built on the points
        /// range offset profile class.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Create the "BaseProfileByProjectingLineEnt3dRule" model lightweigth class
                    m_class = ModelLightweightClass.CreateAbstract<BaseProfileByProjectingLineEnt3dRule>(
                        CLASS_BaseProfileByProjectingLineEnt3dRule, ECBaseProfileByPointsRangeOffsetRuleBinder.Class, false);
                    // no properties defined for the "BaseProfileByProjectingLineEnt3dRule" model lightweigth class
                }
                return m_class;
            }
        }
    }
}
