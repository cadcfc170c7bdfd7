/*
 * Defines the EC lightweight class for ProfileLineSegmentRule under
 * ECBaseProfileEntityRuleBinder.Class and connects it to the rule object in two ways. Three
 * option-valued properties share one option type whose delegates switch on the stored
 * PropertyIndex to read or replace the rule's start method, end method and solution selection. The
 * class also registers object-holder delegates so that the relationship named
 * ProfileLineSegmentRule__ProfileLineRule reads and writes the rule's ProfileLineRuleHolder.
 * Everything is built on the first read of Class and cached.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using System;
namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECProfileLineSegmentRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // The lambda is the factory for new ProfileLineSegmentRule instances.
                m_class = ModelLightweightClass.Create<ProfileLineSegmentRule>(CLASS_ProfileLineSegmentRule, ECBaseProfileEntityRuleBinder.Class, () => ProfileLineSegmentRule.Create());
                LightweightOptionType lwt;
                LightweightOptionType.ValueDelegate getDel = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                // One option type backs all three properties registered below.
                lwt = new LightweightOptionType(getDel, setDel);
                LightweightProperty prop = new LightweightProperty(PROP_ProfileLineSegmentRule_StartPositionMethod, lwt, PropertyIndex.StartPositionMethod);
                m_class.Add(prop);
                    prop = new LightweightProperty(PROP_ProfileLineSegmentRule_EndPositionMethod, lwt, PropertyIndex.EndPositionMethod);
                // Passes the setter first and then the getter, so the class can reach the rule's
                // ProfileLineRule holder through a relationship.
                m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                m_class.Add(prop);

                    prop = new LightweightProperty(PROP_ProfileLineSegmentRule_SolutionSelection, lwt, PropertyIndex.SolutionSelection);
                m_class.Add(prop);
                }
            return m_class;
            }
        }
        /// <summary>
        /// Values start at 1 and only key each registered property to its branch in the delegates.
        /// </summary>
        private enum PropertyIndex
            {
            StartPositionMethod = 1,
            EndPositionMethod = 2,
            SolutionSelection = 3,
            };

        private const string CLASS_ProfileLineSegmentRule = "ProfileLineSegmentRule";
        private const string PROP_ProfileLineSegmentRule_StartPositionMethod = "StartPositionMethod";
        private const string PROP_ProfileLineSegmentRule_EndPositionMethod = "EndPositionMethod";
        private const string PROP_ProfileLineSegmentRule_SolutionSelection = "SolutionSelection";
        private static ModelLightweightClass m_class;
/// <summary>
/// Returns the handle of the chosen option entry, and instanceData must be a
/// ProfileLineSegmentRule. For example, PropertyIndex.EndPositionMethod (2) yields
/// EndSegmentDefinitionMethod.OptionEntryHandle.
/// </summary>
public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.StartPositionMethod:
                    {
                    // Start and end share the SegmentDefinitionMethod option type but are separate
                    // entries on the rule, so setting one leaves the other alone.
                    OptionEntry<SegmentDefinitionMethod> option = (instanceData as ProfileLineSegmentRule).StartSegmentDefinitionMethod;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.EndPositionMethod:
                    {
                    OptionEntry<SegmentDefinitionMethod> option = (instanceData as ProfileLineSegmentRule).EndSegmentDefinitionMethod;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.SolutionSelection:
                    {
                    OptionEntry<ProfileLineSegmentRule.SolutionSelection> option = (instanceData as ProfileLineSegmentRule).SolutionSelect;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                // Any other index yields a null handle, so the out parameter is assigned on every
                // path.
                default:
                    optionEntryHandle = null;
                    break;
                }
            }
/// <summary>
/// Replaces the matching member with a new OptionEntry built from the handle. An index without a
/// case leaves the rule unchanged.
/// </summary>
public static void SetOptionDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.StartPositionMethod:
                    {
                    (instanceData as ProfileLineSegmentRule).StartSegmentDefinitionMethod = new OptionEntry<SegmentDefinitionMethod>(value);
                    }
                    break;
                case PropertyIndex.EndPositionMethod:
                    {
                    (instanceData as ProfileLineSegmentRule).EndSegmentDefinitionMethod = new OptionEntry<SegmentDefinitionMethod>(value);
                    }
                    break;
                case PropertyIndex.SolutionSelection:
                    {
                    (instanceData as ProfileLineSegmentRule).SolutionSelect = new OptionEntry<ProfileLineSegmentRule.SolutionSelection>(value);
                    }
                    break;
                }
            }
        /// <summary>
        /// Returns the rule's ProfileLineRuleHolder only when the relationship class name exactly
        /// matches ProfileLineSegmentRule__ProfileLineRule, and any other relationship gets null.
        /// The instance is cast directly, so an object that is not a ProfileLineSegmentRule throws
        /// InvalidCastException.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;
            if (relation.RelationshipClass.Name == "ProfileLineSegmentRule__ProfileLineRule")

                holder = ((ProfileLineSegmentRule)instance).ProfileLineRuleHolder;

            return holder;
            }
        /// <summary>
        /// Stores the holder on the rule for the same relationship name used by GetObjectHolder and
        /// ignores every other relationship, so the two names must stay in step.
        /// </summary>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "ProfileLineSegmentRule__ProfileLineRule")

                ((ProfileLineSegmentRule)instance).ProfileLineRuleHolder = holder;
            }
    }
}
