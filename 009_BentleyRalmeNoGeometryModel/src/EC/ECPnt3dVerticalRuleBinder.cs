using System;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    // Base Type LightweightClass Binder
    public class ECPnt3dVerticalRuleBinder
    {
        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_Pnt3dVerticalRule = "Pnt3dVerticalRule";

        /// <summary>
        /// Created with CreateAbstract and no factory method, so it serves only as the parent of
        /// the vertical projection rule classes.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Create the "Pnt3dVerticalRule" model lightweigth class
                    m_class = ModelLightweightClass.CreateAbstract<Pnt3dVerticalRule>(CLASS_Pnt3dVerticalRule, ECBaseGeometricRuleBinder.Class);
                    // no properties defined for the "Pnt3dVerticalRule" model lightweigth class
                }
                return m_class;
            }
        }
    }
}
