using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    // Base Type LightweightClass Binder
    public class ECPnt3dToPnt2dIdentityRuleBinder
    {
        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_Pnt3dToPnt2dIdentityRule = "Pnt3dToPnt2dIdentityRule";

        /// <summary>
        /// Cached on first use; this rule adds no properties beyond those of the base geometric
        /// rule class.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Create the "Pnt3dToPnt2dIdentityRule" model lightweigth class
                    m_class = ModelLightweightClass.Create<Pnt3dToPnt2dIdentityRule>(CLASS_Pnt3dToPnt2dIdentityRule, ECBaseGeometricRuleBinder.Class, Pnt3dToPnt2dIdentityRule.Create);
                    // no properties defined for the "Pnt3dToPnt2dIdentityRule" model lightweigth class
                }
                return m_class;
            }
        }
    }
}
