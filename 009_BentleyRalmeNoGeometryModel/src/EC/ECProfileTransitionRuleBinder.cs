/*
 * Describes the abstract lightweight EC class "ProfileTransitionRule", built on
 * ECBaseProfileEntityRuleBinder.Class and given no instance factory. It registers three option
 * properties, the back and ahead transition definition methods and TruncateOption. All three share
 * one option type and are routed by PropertyIndex through GetOptionDelegate and SetOptionDelegate.
 * Object-holder delegates link the back and ahead interval-marker relationships to the matching
 * holders on the rule. Class does all registration on its first read and caches the result.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileTransitionRuleBinder
        {
        const string CLASS_ProfileTransitionRule = "ProfileTransitionRule";
        const string PROP_ProfileTransitionRule_BackTransitionDefinitionMethod = "BackTransitionDefinitionMethod";
        const string PROP_ProfileTransitionRule_AheadTransitionDefinitionMethod = "AheadTransitionDefinitionMethod";
        const string PROP_ProfileTransitionRule_TruncateOption = "TruncateOption";
        
        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get 
                {
                // Built once on first read; later reads skip registration and return the cached
                // class.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.CreateAbstract<ProfileTransitionRule>
                                                (
                                                CLASS_ProfileTransitionRule,
                                                ECBaseProfileEntityRuleBinder.Class
                                                );

                    LightweightOptionType.ValueDelegate ValueDelegate = new LightweightOptionType.ValueDelegate (GetOptionDelegate);
                    LightweightOptionType.SetDelegate SetDelegate = new LightweightOptionType.SetDelegate (SetOptionDelegate);

                    // One option type serves all three properties. Their distinct PropertyIndex
                    // values 1, 2 and 3 are what let the shared delegates pick the right member.
                    var lwOptionType = new LightweightOptionType (ValueDelegate, SetDelegate);
                    LightweightProperty property = new LightweightProperty (PROP_ProfileTransitionRule_BackTransitionDefinitionMethod, lwOptionType, PropertyIndex.BackTransitionDefinitionMethod);
                    m_class.Add (property);

                    property = new LightweightProperty (PROP_ProfileTransitionRule_AheadTransitionDefinitionMethod, lwOptionType, PropertyIndex.AheadTransitionDefinitionMethod);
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

        /// <summary>
        /// Returns the handle of the matching member's current option entry; an index outside the
        /// three gives null. instanceData must be a ProfileTransitionRule, otherwise the as cast
        /// yields null and the access throws.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    optionEntryHandle = (instanceData as ProfileTransitionRule).BackTransitionDefinitionMethod.OptionEntryHandle;
                    break;

                case PropertyIndex.AheadTransitionDefinitionMethod:
                    optionEntryHandle = (instanceData as ProfileTransitionRule).AheadTransitionDefinitionMethod.OptionEntryHandle;
                    break;

                case PropertyIndex.TruncateOption:
                    optionEntryHandle = (instanceData as ProfileTransitionRule).TruncateOption.OptionEntryHandle;
                    break;
                
                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// The back and ahead methods are both rebuilt as
        /// OptionEntry&lt;TransitionDefinitionMethod&gt;. Each write replaces the member's entry
        /// with a new one built from the handle. Unmatched indexes change nothing.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    (instanceData as ProfileTransitionRule).BackTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;

                case PropertyIndex.AheadTransitionDefinitionMethod:
                    (instanceData as ProfileTransitionRule).AheadTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;

                // The truncate option here uses TransitionExtendOrTrimElementOption, a different
                // type from the ElementExtendOrTrimElementOption that ECProfileByElementRuleBinder
                // wraps for the same EC property name.
                case PropertyIndex.TruncateOption:
                    (instanceData as ProfileTransitionRule).TruncateOption = new OptionEntry<TransitionExtendOrTrimElementOption>(value);
                    break;

                }
            }

        #region EC definitions

        /// <summary>
        /// Switches on the relationship class name. The "_Back" name returns
        /// BackIntervalMarkerDefinitionHolder, the "_Ahead" name returns
        /// AheadIntervalMarkerDefinitionHolder, and any other name returns null. The direct cast
        /// throws if instance is not a ProfileTransitionRule.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder objectHolder = null;

            switch (relation.RelationshipClass.Name)
                {
                case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                    return ((ProfileTransitionRule)instance).BackIntervalMarkerDefinitionHolder;

                case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead":
                    return ((ProfileTransitionRule)instance).AheadIntervalMarkerDefinitionHolder;
                }

            return objectHolder;
            }

        /// <summary>
        /// Stores holder in the back or ahead slot, chosen by the same two names. For any other
        /// relationship the holder is not stored.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back":
                    ((ProfileTransitionRule)instance).BackIntervalMarkerDefinitionHolder = holder;
                    break;

                case "TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead":
                    ((ProfileTransitionRule)instance).AheadIntervalMarkerDefinitionHolder = holder;
                    break;

                }
            }

        #endregion EC definitions

        /// <summary>
        /// Values stored as property data; the switches in both option delegates match on them.
        /// </summary>
        enum PropertyIndex
            {
            BackTransitionDefinitionMethod = 1,
            AheadTransitionDefinitionMethod = 2,
            TruncateOption = 3,
            }
        }
    }
