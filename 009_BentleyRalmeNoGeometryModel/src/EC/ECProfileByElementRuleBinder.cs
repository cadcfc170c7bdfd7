/*
 * Describes the abstract lightweight EC class "ProfileByElementRule", built on
 * ECBaseProfileEntityRuleBinder.Class and given no instance factory. The Class getter builds it
 * once and caches it. It registers two option properties, BackTransitionDefinitionMethod and
 * TruncateOption, which share one option type, so GetOptionDelegate and SetOptionDelegate tell
 * them apart only by the PropertyIndex each property carries. It also installs object-holder
 * delegates that link the relationship named
 * "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back" to the rule's
 * BackIntervalMarkerDefinitionHolder.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileByElementRuleBinder
        {
        const string CLASS_ProfileByElementRule = "ProfileByElementRule";
        const string PROP_ProfileTransitionRule_BackTransitionDefinitionMethod = "BackTransitionDefinitionMethod";
        const string PROP_ProfileTransitionRule_AheadTransitionDefinitionMethod = "AheadTransitionDefinitionMethod";
        const string PROP_ProfileTransitionRule_TruncateOption = "TruncateOption";

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get 
                {
                // The first read builds the class and later reads return the cached instance.
                // CreateAbstract is given no factory here, unlike the concrete binders that pass a
                // Create method.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.CreateAbstract<ProfileByElementRule>
                                                (
                                                CLASS_ProfileByElementRule,
                                                ECBaseProfileEntityRuleBinder.Class
                                                );

                    LightweightOptionType.ValueDelegate ValueDelegate = new LightweightOptionType.ValueDelegate (GetOptionDelegate);
                    LightweightOptionType.SetDelegate SetDelegate = new LightweightOptionType.SetDelegate (SetOptionDelegate);

                    // One option type serves both properties below. The property data, a
                    // PropertyIndex, is the only thing the shared delegates use to pick the
                    // member.
                    var lwOptionType = new LightweightOptionType (ValueDelegate, SetDelegate);
                    LightweightProperty property = new LightweightProperty(PROP_ProfileTransitionRule_BackTransitionDefinitionMethod, lwOptionType, PropertyIndex.BackTransitionDefinitionMethod);
                    m_class.Add (property);

                    property = new LightweightProperty (PROP_ProfileTransitionRule_TruncateOption, lwOptionType, PropertyIndex.TruncateOption);
                    m_class.Add (property);


                    // ObjectHolders
                    m_class.SetObjectHolderDelegates ( 
                        SetObjectHolder,
                        GetObjectHolder
                    );

                    }
                return m_class;
                }
            }
            

        #region EC definitions

        /// <summary>
        /// Returns the holder only for the relationship whose class name matches exactly; every
        /// other relationship gives null. The comparison is an ordinary case-sensitive string
        /// equality. The direct cast throws InvalidCastException if instance is not a
        /// ProfileByElementRule.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder objectHolder = null;

            if (relation.RelationshipClass.Name == "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back")
                return ((ProfileByElementRule)instance).BackIntervalMarkerDefinitionHolder;

            return objectHolder;
            }

        /// <summary>
        /// Stores holder on the rule only for that same relationship name. For any other
        /// relationship nothing is stored.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back")
                ((ProfileByElementRule)instance).BackIntervalMarkerDefinitionHolder = holder;
            }

        /// <summary>
        /// instanceData is cast with as to ProfileByElementRule. Any other type makes the cast
        /// null, and the member access then throws.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    optionEntryHandle = (instanceData as ProfileByElementRule).BackTransitionDefinitionMethod.OptionEntryHandle;
                    break;

                case PropertyIndex.TruncateOption:
                    optionEntryHandle = (instanceData as ProfileByElementRule).TruncateOption.OptionEntryHandle;
                    break;

                // Any index not matched above returns a null handle.
                default:
                    optionEntryHandle = null;
                    break;
                } // switch 
            }  //GetOptionDelegate

        /// <summary>
        /// Wraps the handle in a new OptionEntry of the member's enum type:
        /// TransitionDefinitionMethod for the back method and ElementExtendOrTrimElementOption for
        /// truncation. Unmatched indexes change nothing.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    (instanceData as ProfileByElementRule).BackTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;

                case PropertyIndex.TruncateOption:
                    (instanceData as ProfileByElementRule).TruncateOption = new OptionEntry<ElementExtendOrTrimElementOption>(value);
                    break;
                }
            }  //SetOptionDelegate

        #endregion EC definitions

        /// <summary>
        /// Values carried as property data. BackTransitionDefinitionMethod is 1 and TruncateOption
        /// is 3, and both switches match on these.
        /// </summary>
        enum PropertyIndex
            {
            BackTransitionDefinitionMethod = 1,
            AheadTransitionDefinitionMethod = 2,
            TruncateOption = 3,
            }

        }
    }
