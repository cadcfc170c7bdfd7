/*
 * Registers VolumeParameterRule as an abstract EC lightweight class whose parent is the geometric
 * entity referencing rule binder's class. It adds no properties and is built once, on the first
 * read of Class.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECVolumeParameterRuleBinder
        {
        private const String CLASS_VolumeParameterRule = "VolumeParameterRule";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // No factory delegate is passed here, unlike the Create calls for concrete
                // classes, and the result is cached in m_class for later reads.
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.CreateAbstract<VolumeParameterRule>(CLASS_VolumeParameterRule, ECGeometricEntityReferencingRuleBinder.Class);
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
