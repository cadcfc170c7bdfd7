/*
 * Builds and caches the abstract lightweight EC class "TwoDSpace" for TwoDSpace objects, derived
 * from the geometric space class. CreateAbstract is given no creation delegate, and no properties
 * or relationship delegates are added.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.XmlSerialization;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.EC.Profiles;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECTwoDSpaceBinder
    {
        private const String CLASS_TwoDSpace = "TwoDSpace";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get 
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.CreateAbstract<TwoDSpace>(CLASS_TwoDSpace, ECGeometricSpaceBinder.Class);  
                }

                return m_class;
            }
        }
    }
}
