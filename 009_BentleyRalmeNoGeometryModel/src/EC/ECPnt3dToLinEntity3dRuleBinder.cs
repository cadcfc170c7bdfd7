using System;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    // Base Type LightweightClass Binder
    public class ECPnt3dToLinEntity3dRuleBinder
    {
        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_Pnt3dToLinEntity3dRule = "Pnt3dToLinEntity3dRule";

        /// <summary>
        /// Cached on first use; the parent is the abstract vertical rule class, so this class
        /// inherits its place in the vertical rule hierarchy.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Create the "Pnt3dToLinEntity3dRule" model lightweigth class
                    m_class = ModelLightweightClass.Create<Pnt3dToLinEntity3dRule>(CLASS_Pnt3dToLinEntity3dRule, ECPnt3dVerticalRuleBinder.Class, Pnt3dToLinEntity3dRule.Create);
                    // no properties defined for the "Pnt3dToLinEntity3dRule" model lightweigth class
                }
                return m_class;
            }
        }
    }
}
