/*
 * Builds and caches the lightweight EC class for DTMPondRule, derived from
 * ECDTMEntityRuleBinder.Class and created through DTMPondRule.Create. It has two option-valued
 * properties, PondDesignMethod and PondTarget. Both share one option type whose delegates switch
 * on the PropertyIndex stored as property data. The delegates convert between the rule's typed
 * OptionEntry fields and the untyped OptionEntryHandle that the EC layer passes in and out. The
 * two enum types are brought in from DTMPondDesignCriteria by the static using.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using static Bentley.TerrainModelNET.DTMPondDesignCriteria;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECDTMPondRuleBinder
    {
        #region Class Definition

        /// <summary>
        /// This constant is public, unlike the property names, so code outside this binder can use
        /// the class name.
        /// </summary>
        public const string CLASS_DTMPondRule = "DTMPondRule";
        const string PROP_DTMPondRule_PondDesignMethod = "PondDesignMethod";
        const string PROP_DTMPondRule_PondTarget = "PondTarget";

        /// <summary>
        /// PondDesignMethod is 0 and PondTarget is 1. These are the property-data keys that both
        /// option delegates switch on.
        /// </summary>
        private enum PropertyIndex
        {
            PondDesignMethod,
            PondTarget
        }

        static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<DTMPondRule>(CLASS_DTMPondRule, ECDTMEntityRuleBinder.Class, DTMPondRule.Create);

                    LightweightOptionType lwOptionType = new LightweightOptionType(new LightweightOptionType.ValueDelegate(GetOptionDelegate), new LightweightOptionType.SetDelegate(SetOptionDelegate));

                    LightweightProperty prop;

                    prop = new LightweightProperty(PROP_DTMPondRule_PondDesignMethod, lwOptionType, ECDTMPondRuleBinder.PropertyIndex.PondDesignMethod);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_DTMPondRule_PondTarget, lwOptionType, ECDTMPondRuleBinder.PropertyIndex.PondTarget);
                    m_class.Add(prop);
                }
                return m_class;
            }
        }

        #endregion
        #region Lightweight Delegates

        /// <summary>
        /// Hands back the OptionEntryHandle of the selected OptionEntry field. An index with no
        /// case gets a null handle, so the out parameter is assigned on every path, as C# requires.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex propertyType = (PropertyIndex)propertyData;

            switch (propertyType)
            {
                case PropertyIndex.PondDesignMethod:
                    {
                        OptionEntry<DTMPondDesignMethodEnum> value = (instanceData as DTMPondRule).PondDesignMethod;
                        optionEntryHandle = value.OptionEntryHandle;
                        return;
                    }
                case PropertyIndex.PondTarget:
                    {
                        OptionEntry<DTMPondTargetEnum> value = (instanceData as DTMPondRule).PondTarget;
                        optionEntryHandle = value.OptionEntryHandle;
                        return;
                    }
            }

            optionEntryHandle = null;

            return;
        }

        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry of the matching enum type and replaces
        /// the field with it. Unknown indexes are ignored.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            PropertyIndex properyType = (PropertyIndex)propertyData;

            switch (properyType)
            {
                case PropertyIndex.PondDesignMethod:
                    {
                        (instanceData as DTMPondRule).PondDesignMethod = new OptionEntry<DTMPondDesignMethodEnum>(value);
                        return;
                    }
                case PropertyIndex.PondTarget:
                    {
                        (instanceData as DTMPondRule).PondTarget = new OptionEntry<DTMPondTargetEnum>(value);
                        return;
                    }
            }
        }
        #endregion

    }
}
