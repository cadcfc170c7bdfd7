/*
 * Builds, on first read, the lightweight EC class named BooleanObjectBySurfaceRule from
 * ECBooleanBySurfaceRuleBinder.Class and BooleanObjectBySurfaceRule.Create, adding no properties
 * of its own.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    internal class ECBooleanObjectBySurfaceRuleBinder
    {
        private const String CLASS_BooleanObjectBySurfaceRule = "BooleanObjectBySurfaceRule";

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                // Created on the first read only; every later read returns the cached instance.
                if( null == m_class )
                {
                    m_class = ModelLightweightClass.Create(CLASS_BooleanObjectBySurfaceRule, ECBooleanBySurfaceRuleBinder.Class, BooleanObjectBySurfaceRule.Create);
                }
                return m_class;
            }
        }

    }
}
