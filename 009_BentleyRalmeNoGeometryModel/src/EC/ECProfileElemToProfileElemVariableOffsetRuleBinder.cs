/*
 * Exposes the offset options of ProfileElemToProfileElemVariableOffsetRule as lightweight EC
 * properties. The Class getter builds the class once, derived from the class held by
 * ECBaseProfileEntityRuleBinder, and registers four option properties that share one
 * LightweightOptionType. Reads and writes reach the rule through GetOptionDelegate and
 * SetOptionDelegate. These switch on the PropertyIndex stored with each property to pick the rule
 * member and its OptionEntry type.
 */
namespace Bentley.RalmeNo.GeometryModel.EC
    {
    using Bentley.RalmeNo.Formatting;
    using Bentley.RalmeNo.Geometry;
    using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
    using Bentley.RalmeNo.Objects;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Lightweight;
    using Bentley.ECObjects.Schema;

    public class ECProfileElemToProfileElemVariableOffsetRuleBinder
        {
        #region constants
        private const string CLASS_ProfileElemToProfileElemVariableOffsetRule = "ProfileElemToProfileElemVariableOffsetRule";

        private const string PROP_ProfileElemToProfileElemVariableOffsetRule_OffsetMethod = "OffsetMethod";
        private const string PROP_ProfileElemToProfileElemVariableOffsetRule_StartDistanceMethod = "StartDistanceMethod";
        private const string PROP_ProfileElemToProfileElemVariableOffsetRule_EndDistanceMethod = "EndDistanceMethod";
        private const string PROP_ProfileElemToProfileElemVariableOffsetRule_OffsetSide = "OffsetSide";

        #endregion

        #region Binder Properties
        /// <summary>
        /// Property data for the four option properties. Each value needs a matching case in both
        /// delegates, or reads return a null handle and writes are silently dropped.
        /// </summary>
        private enum PropertyIndex
            {
            OffsetMethod = 0,
            StartDistanceMethod = 1,
            EndDistanceMethod = 2,
            OffsetSide = 3
            }

        /// <summary>
        /// Cached class, created on the first read of Class and reused afterwards.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The lambda is the factory the class uses to create a new rule instance.
                    m_class = ModelLightweightClass.Create(CLASS_ProfileElemToProfileElemVariableOffsetRule, ECBaseProfileEntityRuleBinder.Class, () => { return ProfileElemToProfileElemVariableOffsetRule.Create(); });

                    LightweightOptionType.ValueDelegate valDel = GetOptionDelegate;
                    LightweightOptionType.SetDelegate setDel = SetOptionDelegate;

                    // Shared by all four properties; the delegates tell them apart only by the
                    // PropertyIndex passed as property data.
                    var optionType = new LightweightOptionType(valDel, setDel);
                    LightweightProperty prop = new LightweightProperty(PROP_ProfileElemToProfileElemVariableOffsetRule_OffsetMethod, optionType, PropertyIndex.OffsetMethod);
                    m_class.Add(prop);

                    // Properties are registered in the order OffsetMethod, OffsetSide,
                    // StartDistanceMethod, EndDistanceMethod, which differs from the enum order.
                    // The enum values, not the registration order, select the rule member.
                    prop = new LightweightProperty(PROP_ProfileElemToProfileElemVariableOffsetRule_OffsetSide, optionType, PropertyIndex.OffsetSide);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_ProfileElemToProfileElemVariableOffsetRule_StartDistanceMethod, optionType, PropertyIndex.StartDistanceMethod);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_ProfileElemToProfileElemVariableOffsetRule_EndDistanceMethod, optionType, PropertyIndex.EndDistanceMethod);
                    m_class.Add(prop);
                    }

                return m_class;
                }
            }
        #endregion

        #region PlainECObject
        /// <summary>
        /// Looks up the rule member for the index and returns its handle. OffsetMethod maps to an
        /// OffsetDefinitionMethod entry, OffsetSide to the rule's UnsignedOffsetSide, and the start
        /// and end indices to DistanceDefinitionMethod entries. arrayIndex and propValue are not
        /// used.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            ProfileElemToProfileElemVariableOffsetRule ProfElemToProfElemOffsetRule = instanceData as ProfileElemToProfileElemVariableOffsetRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.OffsetMethod:
                    {
                    OptionEntry<OffsetDefinitionMethod> option = ProfElemToProfElemOffsetRule.OffsetMethod;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;

                    }
                case PropertyIndex.OffsetSide:
                    {
                    OptionEntry<OffsetSide> option = ProfElemToProfElemOffsetRule.UnsignedOffsetSide;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;

                    }
                case PropertyIndex.StartDistanceMethod:
                    {
                    OptionEntry<DistanceDefinitionMethod> option = ProfElemToProfElemOffsetRule.StartDistanceMethod;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;

                    }
                case PropertyIndex.EndDistanceMethod:
                    {
                    OptionEntry<DistanceDefinitionMethod> option = ProfElemToProfElemOffsetRule.EndDistanceMethod;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;

                    }
                // An unmatched index returns a null handle, since the out parameter has to be
                // assigned.
                default:
                    optionEntryHandle = null;
                    return;

                }
            }

        /// <summary>
        /// Wraps the handle in a new OptionEntry of the type the member expects, for example
        /// OptionEntry&lt;OffsetSide&gt; for OffsetSide, and assigns it; an unmatched index leaves
        /// the rule unchanged.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            ProfileElemToProfileElemVariableOffsetRule ProfElemToProfElemOffsetRule = instanceData as ProfileElemToProfileElemVariableOffsetRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.OffsetMethod:
                    {
                    ProfElemToProfElemOffsetRule.OffsetMethod = new OptionEntry<OffsetDefinitionMethod>(value);
                    return;
                    }
                case PropertyIndex.OffsetSide:
                    {
                    // The OffsetSide property is stored in UnsignedOffsetSide, so the EC property
                    // name and the rule member name differ.
                    ProfElemToProfElemOffsetRule.UnsignedOffsetSide = new OptionEntry<OffsetSide>(value);
                    return;
                    }
                case PropertyIndex.StartDistanceMethod:
                    {
                    ProfElemToProfElemOffsetRule.StartDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(value);
                    return;
                    }
                case PropertyIndex.EndDistanceMethod:
                    {
                    ProfElemToProfElemOffsetRule.EndDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(value);
                    return;
                    }
                default:
                    return;
                }
            }
        #endregion
        }

    }
