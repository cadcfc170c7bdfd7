using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    // Base Type LightweightClass Binder
    public class ECPnt3dToDTMEntityOffsetRuleBinder
    {
        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_Pnt3dToDTMEntityOffsetRule = "Pnt3dToDTMEntityOffsetRule";

        /// <summary>
        /// Cached on first use; this class adds no properties and derives from the abstract
        /// vertical rule class.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Create the "Pnt3dToDTMEntityOffsetRule" model lightweigth class
                    m_class = ModelLightweightClass.Create<Pnt3dToDTMEntityOffsetRule>(CLASS_Pnt3dToDTMEntityOffsetRule, ECPnt3dVerticalRuleBinder.Class, Pnt3dToDTMEntityOffsetRule.Create);
                    // no properties defined for the "Pnt3dToDTMEntityOffsetRule" model lightweigth class
                }
                return m_class;
            }
        }
    }
}
