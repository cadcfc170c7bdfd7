/*
 * Describes the concrete lightweight EC class "ProfileCurveRule", built on
 * ECBaseProfileEntityRuleBinder.Class and created through ProfileCurveRule.Create. It exposes two
 * option properties, StartPositionMethod and EndPositionMethod, which share one option type. The
 * PropertyIndex each property carries maps them to the rule's StartArcDefinitionMethod and
 * EndArcDefinitionMethod members. It also installs object-holder delegates that link the
 * "ProfileCurveRule__ProfileCurveBaseRule" relationship to the rule's CurveBaseRuleHolder. Class
 * builds all of this on first read and caches it.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileCurveRuleBinder
        {
        
        static ModelLightweightClass m_class;

        const string CLASS_ProfileCurveRule = "ProfileCurveRule";
        const string PROP_ProfileCurveRule_StartPositionMethod = "StartPositionMethod";
        const string PROP_ProfileCurveRule_EndPositionMethod = "EndPositionMethod";

        public static ModelLightweightClass Class
            {
            get 
                {
                // The base class is fetched, and built if needed, before this class is created.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<ProfileCurveRule>
                                                (                
                                                CLASS_ProfileCurveRule, 
                                                ECBaseProfileEntityRuleBinder.Class,
                                                ProfileCurveRule.Create
                                                );

                    LightweightOptionType.ValueDelegate ValueDelegate = new LightweightOptionType.ValueDelegate (GetOptionDelegate);
                    LightweightOptionType.SetDelegate SetDelegate = new LightweightOptionType.SetDelegate (SetOptionDelegate);

                    // Both properties share this option type; their distinct PropertyIndex values
                    // are what let the shared delegates route them.
                    var lwOptionType = new LightweightOptionType (ValueDelegate, SetDelegate);
                    LightweightProperty property = new LightweightProperty (PROP_ProfileCurveRule_StartPositionMethod, lwOptionType, PropertyIndex.StartPositionMethod);
                    m_class.Add (property);

                    property = new LightweightProperty (PROP_ProfileCurveRule_EndPositionMethod, lwOptionType, PropertyIndex.EndPositionMethod);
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
        /// Returns CurveBaseRuleHolder only for the relationship whose class name is exactly
        /// "ProfileCurveRule__ProfileCurveBaseRule"; every other relationship gives null. The cast
        /// to ProfileCurveRule is direct, so any other instance type throws InvalidCastException.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder objectHolder = null;

            if (relation.RelationshipClass.Name == "ProfileCurveRule__ProfileCurveBaseRule")
                return ((ProfileCurveRule)instance).CurveBaseRuleHolder;

            return objectHolder;
            }

        /// <summary>
        /// Sets CurveBaseRuleHolder for that one relationship name. Holders for any other
        /// relationship are not stored.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "ProfileCurveRule__ProfileCurveBaseRule")
                ((ProfileCurveRule)instance).CurveBaseRuleHolder = holder;
            }

        /// <summary>
        /// Maps the EC names to members with different names: StartPositionMethod reads
        /// StartArcDefinitionMethod, and EndPositionMethod reads EndArcDefinitionMethod. Unknown
        /// indexes return null. A non-ProfileCurveRule instance makes the as cast null, and the
        /// access then throws.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.StartPositionMethod:
                    optionEntryHandle = (instanceData as ProfileCurveRule).StartArcDefinitionMethod.OptionEntryHandle;
                    break;

                case PropertyIndex.EndPositionMethod:
                    optionEntryHandle = (instanceData as ProfileCurveRule).EndArcDefinitionMethod.OptionEntryHandle;
                    break;
                
                default:
                    optionEntryHandle = null;
                    break;
                }
            }


        /// <summary>
        /// Each branch wraps the handle in a new
        /// OptionEntry&lt;ProfileCurveArcDefinitionMethod&gt;, so both ends use the same option
        /// enum. Unmatched indexes change nothing.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.StartPositionMethod:
                    (instanceData as ProfileCurveRule).StartArcDefinitionMethod = new OptionEntry<ProfileCurveArcDefinitionMethod>(value);
                    break;

                case PropertyIndex.EndPositionMethod:
                    (instanceData as ProfileCurveRule).EndArcDefinitionMethod = new OptionEntry<ProfileCurveArcDefinitionMethod>(value);
                    break;

                }

            }

        #endregion EC definitions


        /// <summary>
        /// Tags 1 and 2 are stored as property data and matched in both switches.
        /// </summary>
        enum PropertyIndex
            {
            StartPositionMethod = 1,
            EndPositionMethod = 2,
            }
        }
    }
