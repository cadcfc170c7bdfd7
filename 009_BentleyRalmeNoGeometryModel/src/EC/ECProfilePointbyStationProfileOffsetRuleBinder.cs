/*
 * Registers four lightweight EC classes for profile points placed by station: by profile offset,
 * by slope, by delta elevation and by elevation. Each derives from the base 2D horizontal point
 * rule class and exposes one option property, PositionType, of type SnapPositionType. All four
 * binders follow the same path. A Class getter creates and caches its class on first read. A
 * GetOptionDelegate and SetOptionDelegate pair moves the option between the rule and an
 * OptionEntryHandle. A private PropertyIndex enum has the single tag 0. The binders share no
 * state; each keeps its own cached class, and only the parent class binder is common to them.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECProfilePointbyStationProfileOffsetRuleBinder
    {
        const string CLASS_ProfilePointbyStationProfileOffsetRule = "ProfilePointbyStationProfileOffsetRule";

        /// <summary>
        /// Cached class for the station/profile-offset rule; null until Class is first read, then
        /// reused for every later read.
        /// </summary>
        static private ModelLightweightClass m_class;

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent ECBasePnt2dHorizontalRuleBinder.Class is read as an argument, so
                    // it is built before this derived class.
                    m_class = ModelLightweightClass.Create<ProfilePointbyStationProfileOffsetRule>(CLASS_ProfilePointbyStationProfileOffsetRule, ECBasePnt2dHorizontalRuleBinder.Class, ProfilePointbyStationProfileOffsetRule.Create);

                    LightweightOptionType.ValueDelegate valueDel = new LightweightOptionType.ValueDelegate(ECProfilePointbyStationProfileOffsetRuleBinder.GetOptionDelegate);
                    LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(ECProfilePointbyStationProfileOffsetRuleBinder.SetOptionDelegate);
                    // The getter and setter are joined into one option type, which the
                    // PositionType property then uses.
                    LightweightOptionType direType = new LightweightOptionType(valueDel, setDel);

                    LightweightProperty prop = null;

                    const string PROP_ProfilePointbyStationProfileOffsetRule_PositionType = "PositionType";
                    // The PositionType tag (0) is what both option delegates compare the cast
                    // propertyData against.
                    prop = new LightweightProperty(PROP_ProfilePointbyStationProfileOffsetRule_PositionType, direType, PropertyIndex.PositionType);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            return Bentley.ECObjects.Lightweight.LWIsNullReturnValue.no;
        }

        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            // The cast to the rule runs before the switch, so it happens even for tags that end in
            // the default case.
            ProfilePointbyStationProfileOffsetRule profilePointbyStationProfileOffsetRule= instanceData as ProfilePointbyStationProfileOffsetRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        OptionEntry<SnapPositionType> optEntry = profilePointbyStationProfileOffsetRule.PositionTypeOption;
                        // Returns the handle inside the rule's current PositionTypeOption, so a
                        // read reflects the rule's stored snap position type.
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }

                default:
                    {
                        // Any tag other than PositionType gets a null handle; for example, a tag
                        // value of 1 lands here.
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            ProfilePointbyStationProfileOffsetRule profilePointbyStationProfileOffsetRule = instanceData as ProfilePointbyStationProfileOffsetRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        // Replaces the rule's option with a new OptionEntry built from the handle.
                        // Tags that match no case fall through the switch and change nothing.
                        profilePointbyStationProfileOffsetRule.PositionTypeOption = new OptionEntry<SnapPositionType>(value);
                        break;
                    }
            }
        }
        //------------------------- PropertyIndices -------------------------
        enum PropertyIndex
        {
            /// <summary>
            /// Only tag. Unlike the other binders in this document, it starts at 0.
            /// </summary>
            PositionType = 0
        }
    }

    /// <summary>
    /// Binds ProfilePointbyStationSlopeRule in the same way as the offset binder above, with its
    /// own cache and delegates.
    /// </summary>
    public class ECProfilePointbyStationSlopeRuleBinder
    {
        const string CLASS_ProfilePointbyStationSlopeRule = "ProfilePointbyStationSlopeRule";

        /// <summary>
        /// Cached slope-rule class; filled on the first Class read and returned unchanged
        /// afterwards.
        /// </summary>
        static private ModelLightweightClass m_class;

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Builds on the same parent class as the other station point binders. Reading
                    // that parent's Class first ensures it exists.
                    m_class = ModelLightweightClass.Create<ProfilePointbyStationSlopeRule>(CLASS_ProfilePointbyStationSlopeRule, ECBasePnt2dHorizontalRuleBinder.Class, ProfilePointbyStationSlopeRule.Create);



                    LightweightOptionType.ValueDelegate valueDel = new LightweightOptionType.ValueDelegate(ECProfilePointbyStationSlopeRuleBinder.GetOptionDelegate);
                    LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(ECProfilePointbyStationSlopeRuleBinder.SetOptionDelegate);
                    LightweightOptionType direType = new LightweightOptionType(valueDel, setDel);



                    LightweightProperty prop = null;

                    const string PROP_ProfilePointbyStationSlopeRule_PositionType = "PositionType";
                    // Bound with tag 0. The delegates below serve only this tag.
                    prop = new LightweightProperty(PROP_ProfilePointbyStationSlopeRule_PositionType, direType, PropertyIndex.PositionType);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            return Bentley.ECObjects.Lightweight.LWIsNullReturnValue.no;
        }

        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            // The rule is cast once, ahead of the switch, and reused by the single case.
            ProfilePointbyStationSlopeRule profilePointbyStationSlopeRule= instanceData as ProfilePointbyStationSlopeRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        OptionEntry<SnapPositionType> optEntry = profilePointbyStationSlopeRule.PositionTypeOption;
                        // Exposes the handle of the slope rule's stored PositionTypeOption.
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }

                default:
                    {
                        // Unknown tags return a null handle instead of an option.
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            ProfilePointbyStationSlopeRule profilePointbyStationSlopeRule = instanceData as ProfilePointbyStationSlopeRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        // Builds a fresh typed OptionEntry around the handle and stores it on the
                        // rule; nothing happens for other tags.
                        profilePointbyStationSlopeRule.PositionTypeOption = new OptionEntry<SnapPositionType>(value);
                        break;
                    }
            }
        }
        //------------------------- PropertyIndices -------------------------
        enum PropertyIndex
        {
            /// <summary>
            /// Single tag 0, shared by both option delegates of this binder.
            /// </summary>
            PositionType = 0
        }
    }

    /// <summary>
    /// Binds ProfilePointbyStationDeltaElevationRule with the same single PositionType option.
    /// </summary>
    public class ECProfilePointbyStationDeltaElevationRuleBinder
    {
        const string CLASS_ProfilePointbyStationDeltaElevationRule = "ProfilePointbyStationDeltaElevationRule";

        /// <summary>
        /// Per-binder cache for the delta-elevation class; null until first use.
        /// </summary>
        static private ModelLightweightClass m_class;

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent is resolved before creation, so this class always derives from a
                    // built base 2D horizontal point rule class.
                    m_class = ModelLightweightClass.Create<ProfilePointbyStationDeltaElevationRule>(CLASS_ProfilePointbyStationDeltaElevationRule, ECBasePnt2dHorizontalRuleBinder.Class, ProfilePointbyStationDeltaElevationRule.Create);

                    LightweightOptionType.ValueDelegate valueDel = new LightweightOptionType.ValueDelegate(ECProfilePointbyStationDeltaElevationRuleBinder.GetOptionDelegate);
                    LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(ECProfilePointbyStationDeltaElevationRuleBinder.SetOptionDelegate);
                    LightweightOptionType direType = new LightweightOptionType(valueDel, setDel);

                    LightweightProperty prop = null;

                    const string PROP_ProfilePointbyStationDeltaElevationRule_PositionType = "PositionType";
                    // Property tagged 0. The option delegates switch on this value.
                    prop = new LightweightProperty(PROP_ProfilePointbyStationDeltaElevationRule_PositionType, direType, PropertyIndex.PositionType);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            return Bentley.ECObjects.Lightweight.LWIsNullReturnValue.no;
        }

        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            // Cast done before dispatch, for use by the PositionType case.
            ProfilePointbyStationDeltaElevationRule profilePointbyStationDeltaElevationRule= instanceData as ProfilePointbyStationDeltaElevationRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        OptionEntry<SnapPositionType> optEntry = profilePointbyStationDeltaElevationRule.PositionTypeOption;
                        // Reads the handle from the delta-elevation rule's current
                        // PositionTypeOption.
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }

                default:
                    {
                        // Tags other than 0 yield null.
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            ProfilePointbyStationDeltaElevationRule profilePointbyStationDeltaElevationRule = instanceData as ProfilePointbyStationDeltaElevationRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        // Stores a new OptionEntry wrapping the handle in place of the rule's
                        // previous one.
                        profilePointbyStationDeltaElevationRule.PositionTypeOption = new OptionEntry<SnapPositionType>(value);
                        break;
                    }
            }
        }
        //------------------------- PropertyIndices -------------------------
        enum PropertyIndex
        {
            /// <summary>
            /// Only tag; any other value reaching the delegates falls to their default paths.
            /// </summary>
            PositionType = 0
        }
    }

    /// <summary>
    /// Binds ProfilePointbyStationElevationRule, the last of the four station point binders, in the
    /// same way as the others.
    /// </summary>
    public class ECProfilePointbyStationElevationRuleBinder
    {
        const string CLASS_ProfilePointbyStationElevationRule = "ProfilePointbyStationElevationRule";

        /// <summary>
        /// Cached elevation-rule class, built lazily by the Class getter.
        /// </summary>
        static private ModelLightweightClass m_class;

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent class is evaluated first, then this class is created with the
                    // rule's Create factory.
                    m_class = ModelLightweightClass.Create<ProfilePointbyStationElevationRule>(CLASS_ProfilePointbyStationElevationRule, ECBasePnt2dHorizontalRuleBinder.Class, ProfilePointbyStationElevationRule.Create);



                    LightweightOptionType.ValueDelegate valueDel = new LightweightOptionType.ValueDelegate(ECProfilePointbyStationElevationRuleBinder.GetOptionDelegate);
                    LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(ECProfilePointbyStationElevationRuleBinder.SetOptionDelegate);
                    LightweightOptionType direType = new LightweightOptionType(valueDel, setDel);



                    LightweightProperty prop = null;

                    const string PROP_ProfilePointbyStationElevationRule_PositionType = "PositionType";
                    // PositionType property with tag 0, bound to the option type built above.
                    prop = new LightweightProperty(PROP_ProfilePointbyStationElevationRule_PositionType, direType, PropertyIndex.PositionType);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            return Bentley.ECObjects.Lightweight.LWIsNullReturnValue.no;
        }

        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            // The rule is cast before the switch, so it is ready for the only case.
            ProfilePointbyStationElevationRule profilePointbyStationElevationRule= instanceData as ProfilePointbyStationElevationRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        OptionEntry<SnapPositionType> optEntry = profilePointbyStationElevationRule.PositionTypeOption;
                        // Returns the handle of the elevation rule's stored position-type option.
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }

                default:
                    {
                        // Any tag but PositionType produces a null handle.
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            ProfilePointbyStationElevationRule profilePointbyStationElevationRule = instanceData as ProfilePointbyStationElevationRule;
            switch ((PropertyIndex)propertyData)
            {
                // PositionType
                case PropertyIndex.PositionType:
                    {
                        // Replaces the option with a new typed entry around the handle; other tags
                        // leave the rule unchanged.
                        profilePointbyStationElevationRule.PositionTypeOption = new OptionEntry<SnapPositionType>(value);
                        break;
                    }
            }
        }
        //------------------------- PropertyIndices -------------------------
        enum PropertyIndex
        {
            /// <summary>
            /// Sole tag, value 0.
            /// </summary>
            PositionType = 0
        }
    }
}
