/*
 * Registers SlopeParameterFromProfileEntityRule as a concrete EC lightweight class under the slope
 * parameter rule binder's class, and adds no properties. The class is built when Class is first
 * read and cached in m_class.
 */
using System;
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECSlopeParameterFromProfileEntityRuleBinder
        {
        private const String CLASS_SlopeParameterFromProfileEntityRule = "SlopeParameterFromProfileEntityRule";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The lambda is the factory the class uses to create new rule instances.
                    m_class = ModelLightweightClass.Create<SlopeParameterFromProfileEntityRule> (CLASS_SlopeParameterFromProfileEntityRule,
                        ECSlopeParameterRuleBinder.Class, () => SlopeParameterFromProfileEntityRule.Create());                    
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
