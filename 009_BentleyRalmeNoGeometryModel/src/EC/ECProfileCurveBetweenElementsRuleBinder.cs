/*
 * Defines the EC lightweight class for ProfileCurveBetweenElementsRule, derived from
 * ECProfileTransitionRuleBinder.Class, and exposes two option-valued properties, CrestSagSelection
 * and VerticalCurveTypeSelection. The getter builds the definition on first read and caches it.
 * Both properties share one option type. Its delegates switch on the PropertyIndex stored with
 * each property to reach CrestSagSelectionOption or VerticalCurveTypeSelectionOption on the rule.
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
public class ECProfileCurveBetweenElementsRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // Reading the parent binder's Class here forces that definition to exist first,
                // and the lambda is the factory for new rule instances.
                m_class = ModelLightweightClass.Create<ProfileCurveBetweenElementsRule>(CLASS_ProfileCurveBetweenElementsRule, ECProfileTransitionRuleBinder.Class, () => ProfileCurveBetweenElementsRule.Create());

                LightweightOptionType lwt;
                LightweightOptionType.ValueDelegate getDel = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                lwt = new LightweightOptionType(getDel, setDel);
                // The EC property names are the short strings declared below, while the rule
                // members they map to carry an Option suffix.
                LightweightProperty prop = new LightweightProperty(PROP_ProfileCurveBetweenElementsRule_CrestSagSelection, lwt, PropertyIndex.CrestSagSelection);
                m_class.Add(prop);
                prop = new LightweightProperty(PROP_ProfileCurveBetweenElementsRule_VerticalCurveTypeSelection, lwt, PropertyIndex.VerticalCurveTypeSelection);
                m_class.Add(prop);

                }
            return m_class;
            }
        }
        /// <summary>
        /// Values start at 1 and serve only as the keys passed back as propertyData.
        /// </summary>
        private enum PropertyIndex
            {
            CrestSagSelection = 1,
            VerticalCurveTypeSelection = 2,
            }
        private const string CLASS_ProfileCurveBetweenElementsRule = "ProfileCurveBetweenElementsRule";
        private const string PROP_ProfileCurveBetweenElementsRule_CrestSagSelection = "CrestSagSelection";
        private const string PROP_ProfileCurveBetweenElementsRule_VerticalCurveTypeSelection = "VerticalCurveTypeSelection";
        private static ModelLightweightClass m_class;
/// <summary>
/// Returns the handle of the selected option entry, and instanceData must be a
/// ProfileCurveBetweenElementsRule. For example, PropertyIndex.VerticalCurveTypeSelection (2)
/// yields VerticalCurveTypeSelectionOption.OptionEntryHandle.
/// </summary>
public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.CrestSagSelection:
                    {
                    OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection> option = (instanceData as ProfileCurveBetweenElementsRule).CrestSagSelectionOption;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.VerticalCurveTypeSelection:
                    {
                    OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection> option = (instanceData as ProfileCurveBetweenElementsRule).VerticalCurveTypeSelectionOption;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                // Any other index assigns a null handle, since the out parameter needs a value on
                // every path.
                default:
                    optionEntryHandle = null;
                    break;
                }
            }
/// <summary>
/// Builds a new OptionEntry of the nested enum type from the handle and assigns it to the matching
/// member, replacing the old entry. An index without a case leaves the rule untouched.
/// </summary>
public static void SetOptionDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.CrestSagSelection:
                    {
                    (instanceData as ProfileCurveBetweenElementsRule).CrestSagSelectionOption = new OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>(value);
                    }
                    break;
                case PropertyIndex.VerticalCurveTypeSelection:
                    {
                    (instanceData as ProfileCurveBetweenElementsRule).VerticalCurveTypeSelectionOption = new OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>(value);
                    }
                    break;

                }
            }
    }
}
