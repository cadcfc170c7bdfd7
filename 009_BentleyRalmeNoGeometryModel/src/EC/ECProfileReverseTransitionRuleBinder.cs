/*
 * Registers the lightweight EC class for ProfileReverseTransitionRule on top of the profile
 * transition rule class, with five option properties and two boolean properties. The Class getter
 * builds and caches the class on first read. All option properties share one option type, and both
 * boolean properties share one boolean type. The shared delegates tell the properties apart only
 * by the PropertyIndex tag bound to each, so every property added here needs a matching case in
 * the right delegate pair.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The ProfileReverseTransitionRule CIF custom class
    /// </summary>
    public class ECProfileReverseTransitionRuleBinder
    {
        const string CLASS_ProfileReverseTransitionRule = "ProfileReverseTransitionRule";

        static private ModelLightweightClass m_class;

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // ECProfileTransitionRuleBinder.Class is evaluated first, so the parent class
                    // exists before this derived class is created.
                    m_class = ModelLightweightClass.Create<ProfileReverseTransitionRule>(CLASS_ProfileReverseTransitionRule, ECProfileTransitionRuleBinder.Class, ProfileReverseTransitionRule.Create);

                    LightweightOptionType.ValueDelegate valueDel = new LightweightOptionType.ValueDelegate(ECProfileReverseTransitionRuleBinder.GetOptionDelegate);
                    LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(ECProfileReverseTransitionRuleBinder.SetOptionDelegate);
                    // This single option type serves DirectionValue, SplineParabolaeValue,
                    // TransitionType, LoopOption and TruncateOption; the delegates route by tag,
                    // not by type.
                    LightweightOptionType solSelType = new LightweightOptionType(valueDel, setDel);

#pragma warning disable CS0612 // Type or member is obsolete
                    LightweightEntryStructType<BoolEntry>.ValueDelegate valueDel1 = new LightweightEntryStructType<BoolEntry>.ValueDelegate(ECProfileReverseTransitionRuleBinder.GetBoolDelegate);
                    LightweightEntryStructType<BoolEntry>.SetDelegate setDel1 = new LightweightEntryStructType<BoolEntry>.SetDelegate(ECProfileReverseTransitionRuleBinder.SetBoolDelegate);
                    // Boolean type shared by TrimBackElement and TrimAheadElement.
                    LightweightEntryStructType<BoolEntry> boolType = new LightweightEntryStructType<BoolEntry>(valueDel1, setDel1);
#pragma warning restore CS0612 // Type or member is obsolete

                    const string PROP_ProfileReverseTransitionRule_DirectionValue = "DirectionValue";
                    LightweightProperty directionValue = new LightweightProperty(PROP_ProfileReverseTransitionRule_DirectionValue, solSelType, PropertyIndex.DirectionValue);
                    m_class.Add(directionValue);

                    const string PROP_ProfileReverseTransitionRule_SplineParabolaeValue = "SplineParabolaeValue";
                    // SplineParabolaeValue is added second although its tag, 7, is the highest.
                    // The delegates match by tag value, not by the order of Add calls.
                    LightweightProperty splineParabolaeValue = new LightweightProperty(PROP_ProfileReverseTransitionRule_SplineParabolaeValue, solSelType, PropertyIndex.SplineParabolaeValue);
                    m_class.Add(splineParabolaeValue);

                    const string PROP_ProfileReverseTransitionRule_TransitionType = "TransitionType";
                    LightweightProperty transitionType = new LightweightProperty(PROP_ProfileReverseTransitionRule_TransitionType, solSelType, PropertyIndex.TransitionType);
                    m_class.Add(transitionType);

                    const string PROP_ProfileReverseTransitionRule_TrimBackElement = "TrimBackElement";
                    // Bound to boolType, so reads and writes of this property go to
                    // GetBoolDelegate and SetBoolDelegate rather than to the option pair.
                    LightweightProperty trimBackElement = new LightweightProperty(PROP_ProfileReverseTransitionRule_TrimBackElement, boolType, PropertyIndex.TrimBackElement);
                    m_class.Add(trimBackElement);

                    const string PROP_ProfileReverseTransitionRule_TrimAheadElement = "TrimAheadElement";
                    LightweightProperty trimAheadElement = new LightweightProperty(PROP_ProfileReverseTransitionRule_TrimAheadElement, boolType, PropertyIndex.TrimAheadElement);
                    m_class.Add(trimAheadElement);

                    const string PROP_ProfileReverseTransitionRule_LoopOption = "LoopOption";
                    LightweightProperty loopOption = new LightweightProperty(PROP_ProfileReverseTransitionRule_LoopOption, solSelType, PropertyIndex.LoopOption);
                    m_class.Add(loopOption);

                    const string PROP_ProfileReverseTransitionRule_TruncateOption = "TruncateOption";
                    LightweightProperty truncateOption = new LightweightProperty(PROP_ProfileReverseTransitionRule_TruncateOption, solSelType, PropertyIndex.TruncateOption);
                    m_class.Add(truncateOption);
                }

                return m_class;
            }
        }

        /// <summary>
        /// Maps each option tag to the matching typed OptionEntry on the rule and returns its
        /// handle. For example, tag 5 (LoopOption) returns the handle of LoopOpton. The boolean
        /// tags 3 and 4 reach default and give null.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            switch ((PropertyIndex)propertyData)
            {
                // Direction
                case PropertyIndex.DirectionValue:
                    {
                        // Each case casts inside its own block, so the cast only happens for tags
                        // served here.
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        OptionEntry<ProfileReverseTransitionRule.ReverseTransitionDirection> optEntry = profileReverseTransitionRule.Direction;
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.SplineParabolaeValue:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        // Tag 7 reads the SplineParabolas entry.
                        OptionEntry<ProfileReverseTransitionRule.SplineParabolae> optEntry = profileReverseTransitionRule.SplineParabolas;
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }

                // TransitionType
                case PropertyIndex.TransitionType:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        OptionEntry<ProfileReverseTransitionRule.ReverseTransitionType> optEntry = profileReverseTransitionRule.TransitionType;
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }

                case PropertyIndex.LoopOption:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        OptionEntry<ProfileReverseTransitionRule.LoopOption> optEntry = profileReverseTransitionRule.LoopOpton;
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.TruncateOption:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        // TruncateOption uses the shared TransitionExtendOrTrimElementOption type
                        // rather than a type nested in the rule.
                        OptionEntry<TransitionExtendOrTrimElementOption> optEntry = profileReverseTransitionRule.TruncateOption;
                        optionEntryHandle = optEntry.OptionEntryHandle;
                        break;
                    }

                default:
                    // Boolean tags and unknown tags return a null handle.
                    optionEntryHandle = null;
                    break;
            }
        }

        /// <summary>
        /// Mirrors GetOptionDelegate. Each option tag wraps the incoming handle in a new
        /// OptionEntry of that field's own option type and replaces the rule's entry. Tags 3 and 4,
        /// or any unknown tag, match no case and leave the rule untouched.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.DirectionValue:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        profileReverseTransitionRule.Direction = new OptionEntry<ProfileReverseTransitionRule.ReverseTransitionDirection>(value);
                        break;
                    }

                case PropertyIndex.SplineParabolaeValue:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        profileReverseTransitionRule.SplineParabolas = new OptionEntry<ProfileReverseTransitionRule.SplineParabolae>(value);
                        break;
                    }

                case PropertyIndex.TransitionType:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        profileReverseTransitionRule.TransitionType = new OptionEntry<ProfileReverseTransitionRule.ReverseTransitionType>(value);
                        break;
                    }

                case PropertyIndex.LoopOption:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        // Writes to LoopOpton, the same member the getter reads for tag 5, so
                        // reading and writing stay paired.
                        profileReverseTransitionRule.LoopOpton = new OptionEntry<ProfileReverseTransitionRule.LoopOption>(value);
                        break;
                    }
                case PropertyIndex.TruncateOption:
                    {
                        ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
                        profileReverseTransitionRule.TruncateOption = new OptionEntry<TransitionExtendOrTrimElementOption>(value);
                        break;
                    }
            }
        }

#pragma warning disable CS0612 // Type or member is obsolete
        /// <summary>
        /// Serves only tags 3 and 4. Any other tag, including every option tag, yields a new
        /// BoolEntry set to false.
        /// </summary>
        private static void GetBoolDelegate(out BoolEntry entry, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
#pragma warning restore CS0612 // Type or member is obsolete
        {
            ProfileReverseTransitionRule profileReverseTransitionRule = instanceData as ProfileReverseTransitionRule;
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.TrimBackElement:

                    {
                        // Returns the rule's stored back-element flag entry itself.
                        entry = profileReverseTransitionRule.isExtendOrTrimBackElement;
                        break;
                    }
                case PropertyIndex.TrimAheadElement:
                    {
                        entry = profileReverseTransitionRule.isExtendOrTrimAheadElement;
                        break;
                    }
                default:
                    {
                        entry = new BoolEntry(false);
                        break;
                    }
            }
        }

        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, BoolEntry value)
        {
            ProfileReverseTransitionRule profileReverseTransitionRule = (instanceData as ProfileReverseTransitionRule);
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.TrimBackElement:
                    {
                        // Copies only the boolean into the existing entry, so the rule keeps its
                        // own BoolEntry objects for both trim flags.
                        profileReverseTransitionRule.isExtendOrTrimBackElement.Value = value.Value;
                        break;
                    }
                case PropertyIndex.TrimAheadElement:
                    {
                        profileReverseTransitionRule.isExtendOrTrimAheadElement.Value = value.Value;
                        break;
                    }
            }
        }

        //------------------------- PropertyIndices -------------------------
        enum PropertyIndex
        {
            /// <summary>
            /// Tags must be distinct because both delegate pairs switch on them. Values 1 to 7 are
            /// split between option properties (1, 2, 5, 6, 7) and boolean properties (3, 4).
            /// </summary>
            DirectionValue = 1,
            TransitionType = 2,
            TrimBackElement = 3,
            TrimAheadElement = 4,
            LoopOption = 5,
            TruncateOption = 6,
            SplineParabolaeValue = 7
        }
    }
}
