using System;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.GeometryModel.Wrapper;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Provides a reflection of the BaseDTMEntityDeltaRule object type that is used by the EC File framework.
    /// </summary>
    public class ECBaseDTMEntityDeltaRuleBinder
    {   
        /// <summary>
        /// The enum value is passed as the property data, which lets the option delegates identify
        /// the property.
        /// </summary>
        private enum PropertyIndex : int
        {
            DeltaMethod = 0
        }

        private static ModelLightweightClass m_class;
        
        private const string CLASS_BaseDTMEntityDeltaRule = "BaseDTMEntityDeltaRule";
        private const string PROP_BaseDTMEntityDeltaRule_DeltaMethod = "DeltaMethod";

        /// <summary>
        /// RTTI lightweight class describing the BaseDTMEntityDeltaRule.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
		            // The class is abstract, so there is no factory; only derived rules such as
		            // the delta-plane rule create instances.
		            m_class = 
                                ModelLightweightClass.CreateAbstract<BaseDTMEntityDeltaRule>
                                         (
                                        CLASS_BaseDTMEntityDeltaRule,
                                        ECDTMEntitySourceRuleBinder.Class
                                         );

                // These lines run once, when the class is first created, and add the property
                // to the class.
                LightweightOptionType.ValueDelegate getDeltaOptionDelegate = GetOptionDelegate;
                LightweightOptionType.SetDelegate setDeltaOptionDelegate = SetOptionDelegate;
                LightweightOptionType optionProperty = new LightweightOptionType(getDeltaOptionDelegate, setDeltaOptionDelegate);

                LightweightProperty deltaMethodProperty = new LightweightProperty (PROP_BaseDTMEntityDeltaRule_DeltaMethod, optionProperty, PropertyIndex.DeltaMethod);
                m_class.Add(deltaMethodProperty);
                }

		        return m_class;
            }
        }

        /// <summary>
        /// Implements a get option delegate for the EC framework.
        /// </summary>
        /// <param name="optionEntryHandle">Option entry handle value.</param>
        /// <param name="instanceData">Instance data pointer.</param>
        /// <param name="propertyData">Property data pointer.</param>
        /// <param name="arrayIndex">Array index for the property.</param>
        /// <param name="propValue">Property value object.</param>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            // The property data is unboxed to int, so it must be the boxed index and never null.
            if ((int) propertyData == (int) PropertyIndex.DeltaMethod)
            {
                // The as-cast yields null for other types, so the dereference here throws rather
                // than returning a null handle.
                OptionEntry<BaseDTMEntityDeltaRule.DeltaOption> deltaMethod = (instanceData as BaseDTMEntityDeltaRule).DeltaMethod;

                // Property data that matches no known index yields a null handle.
                optionEntryHandle = deltaMethod.OptionEntryHandle;
            }
            else
                optionEntryHandle = null;

        }

        /// <summary>
        /// Implements a set option delegate for the EC framework.
        /// </summary>
        /// <param name="instanceData">Instance data pointer.</param>
        /// <param name="propertyData">Property data pointer.</param>
        /// <param name="arrayIndex">Array index for the property.</param>
        /// <param name="propValue">Property value object.</param>
        /// <param name="value">Option entry handle value.</param>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            // Property data that matches no index leaves the rule unchanged; the handle is wrapped
            // in a new typed option entry.
            if ((int) propertyData == (int) PropertyIndex.DeltaMethod)
                (instanceData as BaseDTMEntityDeltaRule).DeltaMethod = new OptionEntry<BaseDTMEntityDeltaRule.DeltaOption>(value);
        }
    }
}
