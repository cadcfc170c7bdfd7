/*
 * Registers the concrete DTMEntityToDTMEntityAssociatorRule type as an EC lightweight class whose
 * parent is the rule associator base binder's class, and adds no properties of its own. The class
 * is built on the first read of Class and then cached.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public sealed class ECDTMEntityToDTMEntityAssociatorRuleBinder
        {
        const String CLASS_DTMEntityToDTMEntityAssociatorRule = "DTMEntityToDTMEntityAssociatorRule";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// The private constructor leaves the static Class property as the only way to use this
        /// type.
        /// </summary>
        private ECDTMEntityToDTMEntityAssociatorRuleBinder () { }

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<DTMEntityToDTMEntityAssociatorRule> (CLASS_DTMEntityToDTMEntityAssociatorRule,
                        Model.EC.ECRuleAssociatorBaseBinder.Class, () => DTMEntityToDTMEntityAssociatorRule.Create());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
