/*
 * Registers DistanceAlongParameterRule as an abstract EC lightweight class under the distance
 * parameter rule binder's class, and adds no properties. It is built on the first read of Class
 * and cached.
 */
using System;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDistanceAlongParameterRuleBinder
        {
        private const String CLASS_DistanceParameterRule = "DistanceAlongParameterRule";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // No factory delegate is passed here, unlike the Create calls that concrete
                // subclasses such as the point-and-linear-entity rule make.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.CreateAbstract<DistanceAlongParameterRule>(CLASS_DistanceParameterRule, ECDistanceParameterRuleBinder.Class);
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
