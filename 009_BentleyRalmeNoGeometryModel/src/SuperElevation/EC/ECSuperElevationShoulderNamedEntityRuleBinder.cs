/*
 * Builds, on first use, the lightweight EC class for SuperElevationShoulderNamedEntityRule,
 * derived from the class returned by ECSuperElevationNamedEntityRuleBinder.Class. It adds one
 * option-typed property, TransitionMethod, and two boolean properties, SetMaxSlope and
 * SetMinSlope. Each property carries a PropertyIndex value as its data. The option delegates
 * handle only TransitionMethod, and the boolean delegates handle only the two slope flags. The
 * option delegates convert between the rule's OptionEntry<ShoulderRollupTransition> and the
 * OptionEntryHandle the EC layer works with. A new property needs its constant, enum member, Add
 * call and a case in the delegates of its type.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;


namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
    {
    class ECSuperElevationShoulderNamedEntityRuleBinder
        {
        const string CLASS_SuperElevationShoulderEntityRule = "SuperElevationShoulderNamedEntityRule";
        const string PROP_SuperElevationShoulderNamedEntity_TransitionMethod = "SuperElevationShoulderNamedEntity_TransitionMethod";
        const string PROP_SuperElevationShoulderNamedEntity_SetMaxSlope = "SuperElevationShoulderNamedEntity_SetMaxSlope";
        const string PROP_SuperElevationShoulderNamedEntity_SetMinSlope = "SuperElevationShoulderNamedEntity_SetMinSlope";

        /// <summary>
        /// Stored as each property's data; TransitionMethod reaches only the option delegates and
        /// the slope flags only the boolean ones, so each switch handles just its own members.
        /// </summary>
        enum PropertyIndex
            {
            TransitionMethod,
            SetMaxSlope,
            SetMinSlope,
            }

        static ModelLightweightClass m_class;

        private ECSuperElevationShoulderNamedEntityRuleBinder() { }
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<SuperElevationShoulderNamedEntityRule>(CLASS_SuperElevationShoulderEntityRule, ECSuperElevationNamedEntityRuleBinder.Class,
                        new System.Func<SuperElevationShoulderNamedEntityRule>(SuperElevationShoulderNamedEntityRule.CreateShoulder));

                    // Each type is built once and shared by the properties of that kind; the
                    // property data picks the member.
                    LightweightOptionType optionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    LightweightBooleanType boolType = new LightweightBooleanType(GetBoolDelegate, SetBoolType);

                    // The option type is tied to TransitionMethod, and the boolean type to the two
                    // slope flags.
                    m_class.Add(new LightweightProperty(PROP_SuperElevationShoulderNamedEntity_TransitionMethod, optionType, PropertyIndex.TransitionMethod));
                    m_class.Add(new LightweightProperty(PROP_SuperElevationShoulderNamedEntity_SetMaxSlope, boolType, PropertyIndex.SetMaxSlope));
                    m_class.Add(new LightweightProperty(PROP_SuperElevationShoulderNamedEntity_SetMinSlope, boolType, PropertyIndex.SetMinSlope));
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Hands back the handle of the rule's current transition option. The out parameter must be
        /// set on every path, so any other index yields a null handle.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TransitionMethod:
                    // The rule is reached through "as", so a non-rule instance throws
                    // NullReferenceException here.
                    OptionEntry<ShoulderRollupTransition> transmethod = (instanceData as SuperElevationShoulderNamedEntityRule).TransitionMethod;
                    optionEntryHandle = transmethod.OptionEntryHandle;
                    break;
                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry and assigns it to the rule; any other
        /// index is ignored.
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TransitionMethod:
                    (instanceData as SuperElevationShoulderNamedEntityRule).TransitionMethod = new OptionEntry<ShoulderRollupTransition>(value);
                    break;
                default:
                    break;
                }
            }

        /// <summary>
        /// Reads the matching slope flag; TransitionMethod or any other index falls to the default
        /// and reads as false.
        /// </summary>
        static private bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.SetMaxSlope:
                    return (instanceData as SuperElevationShoulderNamedEntityRule).SetMaxSlope;
                case PropertyIndex.SetMinSlope:
                    return (instanceData as SuperElevationShoulderNamedEntityRule).SetMinSlope;
                default:
                    return false;
                }
            }

        /// <summary>
        /// Writes the matching slope flag; any other index leaves the rule unchanged.
        /// </summary>
        static private void SetBoolType(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.SetMaxSlope:
                    (instanceData as SuperElevationShoulderNamedEntityRule).SetMaxSlope = value;
                    break;
                case PropertyIndex.SetMinSlope:
                    (instanceData as SuperElevationShoulderNamedEntityRule).SetMinSlope = value;
                    break;
                }
            }
        }
    }
