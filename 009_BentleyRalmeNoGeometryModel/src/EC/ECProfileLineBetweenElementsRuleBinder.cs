/*
 * Defines the EC lightweight class for ProfileLineBetweenElementsRule, derived from
 * ECProfileTransitionRuleBinder.Class, with two option-valued properties, SolutionSelection and
 * SolutionLinePosition. The definition is built on the first read of Class and returned from the
 * cached field afterwards. Both properties share one option type. Its delegates cast the stored
 * PropertyIndex to decide whether to read or replace SolutionSelect or SolutionLinePosition on the
 * rule.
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
public class ECProfileLineBetweenElementsRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // Reading the parent binder's Class first makes the parent definition exist before
                // this one, and the lambda creates new rule instances.
                m_class = ModelLightweightClass.Create<ProfileLineBetweenElementsRule>(CLASS_ProfileLineBetweenElementsRule, ECProfileTransitionRuleBinder.Class, () => ProfileLineBetweenElementsRule.Create());

                LightweightOptionType lwt;
                LightweightOptionType.ValueDelegate getDel = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                // This option type is shared by both properties, so the delegates, not the type,
                // tell them apart.
                lwt = new LightweightOptionType(getDel, setDel);
                LightweightProperty prop;
                prop = new LightweightProperty(PROP_ProfileLineBetweenElementsRule_SolutionSelection, lwt, PropertyIndex.SolutionSelection);
                m_class.Add(prop);
                prop = new LightweightProperty(PROP_ProfileLineBetweenElementsRule_SolutionLinePosition, lwt, PropertyIndex.SolutionLinePosition);
                m_class.Add(prop);
                }
            return m_class;
            }
        }
        /// <summary>
        /// Values start at 1, and each value is the propertyData key that a registered property
        /// hands to the delegates.
        /// </summary>
        private enum PropertyIndex
            {
            SolutionSelection = 1,
            SolutionLinePosition = 2,
            };
        private const string CLASS_ProfileLineBetweenElementsRule = "ProfileLineBetweenElementsRule";
        private const string PROP_ProfileLineBetweenElementsRule_SolutionSelection = "SolutionSelection";
        private const string PROP_ProfileLineBetweenElementsRule_SolutionLinePosition = "SolutionLinePosition";
        private const string PROP_ProfileLineBetweenElementsRule_Truncate = "Truncate";
        private static ModelLightweightClass m_class;
/// <summary>
/// Returns the handle of the requested option entry, and instanceData must be a
/// ProfileLineBetweenElementsRule. For example, PropertyIndex.SolutionLinePosition (2) reads
/// SolutionLinePosition, whose option type is the nested LinePosition.
/// </summary>
public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    OptionEntry<ProfileLineBetweenElementsRule.SolutionSelection> option = (instanceData as ProfileLineBetweenElementsRule).SolutionSelect;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.SolutionLinePosition:
                    {
                    OptionEntry<ProfileLineBetweenElementsRule.LinePosition> option = (instanceData as ProfileLineBetweenElementsRule).SolutionLinePosition;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                // Any other index gives a null handle, so the out parameter is assigned on every
                // path.
                default:
                    optionEntryHandle = null;
                    break;
                }
            }
/// <summary>
/// Replaces the matching member with a new OptionEntry built from the handle, and SolutionSelection
/// maps to the member SolutionSelect. An index without a case leaves the rule as it was.
/// </summary>
public static void SetOptionDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    (instanceData as ProfileLineBetweenElementsRule).SolutionSelect = new OptionEntry<ProfileLineBetweenElementsRule.SolutionSelection>(value);
                    }
                    break;
                case PropertyIndex.SolutionLinePosition:
                    {
                    (instanceData as ProfileLineBetweenElementsRule).SolutionLinePosition = new OptionEntry<ProfileLineBetweenElementsRule.LinePosition>(value);
                    }
                    break;
                }
            }
    }
}
