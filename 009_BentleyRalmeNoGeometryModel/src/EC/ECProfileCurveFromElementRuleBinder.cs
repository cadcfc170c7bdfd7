/*
 * Defines the EC lightweight class for ProfileCurveFromElementRule under
 * ECProfileByElementRuleBinder.Class and maps its three properties onto the rule. IsReversed is a
 * boolean exposed through a struct entry type with GetBoolDelegate and SetBoolDelegate.
 * SolutionSelection and VerticalCurveTypeSelection share one option type served by
 * GetOptionDelegate and SetOptionDelegate. All four delegates cast the property data back to
 * PropertyIndex to pick the member, and the class definition is built on the first read of Class
 * and then cached.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using System;
using Bentley.RalmeNo.Geometry;
namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECProfileCurveFromElementRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // The lambda is the factory used to create new rule instances.
                m_class = ModelLightweightClass.Create<ProfileCurveFromElementRule>(CLASS_ProfileCurveFromElementRule, ECProfileByElementRuleBinder.Class, () => ProfileCurveFromElementRule.Create());
                LightweightOptionType lwt;
                LightweightOptionType.ValueDelegate getDel = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                // This option type is reused by both option properties registered below.
                lwt = new LightweightOptionType(getDel, setDel);
                LightweightEntryStructType<BoolEntry> bhandle;
                LightweightEntryStructType<BoolEntry>.ValueDelegate getBoolDel = new LightweightEntryStructType<BoolEntry>.ValueDelegate(GetBoolDelegate);
                LightweightEntryStructType<BoolEntry>.SetDelegate setBoolDel = new LightweightEntryStructType<BoolEntry>.SetDelegate(SetBoolDelegate);
                // A separate struct entry type for BoolEntry values, used only by IsReversed.
                bhandle = new LightweightEntryStructType<BoolEntry>(getBoolDel, setBoolDel);
                // IsReversed is added first even though its PropertyIndex is 2, because the enum
                // value is only the key handed back to the delegates, not a position.
                LightweightProperty prop = new LightweightProperty(PROP_ProfileCurveFromElementRule_IsReversed, bhandle, PropertyIndex.IsReversed);
                m_class.Add(prop);
                prop = new LightweightProperty(PROP_ProfileCurveFromElementRule_SolutionSelection, lwt, PropertyIndex.SolutionSelection);
                m_class.Add(prop);
                // In both option delegates, the EC name VerticalCurveTypeSelection maps to the
                // rule's CurveGeometry member, not to a member with a similar name.
                prop = new LightweightProperty(PROP_ProfileCurveFromElementRule_VerticalCurveTypeSelection, lwt, PropertyIndex.VerticalCurveTypeSelection);
                m_class.Add(prop);
                }
            return m_class;
            }
        }
        private enum PropertyIndex
            {
            SolutionSelection = 1,
            IsReversed = 2,
            VerticalCurveTypeSelection = 3,
            };
        private const string CLASS_ProfileCurveFromElementRule = "ProfileCurveFromElementRule";
        private const string PROP_ProfileCurveFromElementRule_SolutionSelection = "SolutionSelection";
        private const string PROP_ProfileCurveFromElementRule_IsReversed = "IsReversed";
        private const string PROP_ProfileCurveFromElementRule_VerticalCurveTypeSelection = "VerticalCurveTypeSelection";
        private static ModelLightweightClass m_class;
/// <summary>
/// Returns the rule's isReverse entry for IsReversed, and instanceData must be a
/// ProfileCurveFromElementRule.
/// </summary>
private static void GetBoolDelegate(out BoolEntry entry, Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            ProfileCurveFromElementRule rule = instanceData as ProfileCurveFromElementRule;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.IsReversed:
                    {
                    entry = rule.isReverse;
                    }
                    break;
                // Any other index reports false instead of leaving the out parameter unassigned.
                default:
                    entry = new BoolEntry(false);
                    break;
                }
            }
        /// <summary>
        /// Only IsReversed is handled, and any other index changes nothing.
        /// </summary>
        private static void SetBoolDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, BoolEntry value)
            {
            ProfileCurveFromElementRule seg = instanceData as ProfileCurveFromElementRule;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.IsReversed:
                    {
                    // Copies the incoming Value into the rule's existing isReverse entry instead
                    // of assigning a new entry, unlike the option setter below.
                    seg.isReverse.Value = value.Value;
                    }
                    break;
                }
            }
/// <summary>
/// Picks the option entry by index and returns its handle. For example,
/// PropertyIndex.SolutionSelection (1) yields SolutionSelect.OptionEntryHandle, and an index
/// without a case yields null.
/// </summary>
public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    OptionEntry<ProfileCurveFromElementRule.SolutionSelection> option = (instanceData as ProfileCurveFromElementRule).SolutionSelect;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.VerticalCurveTypeSelection:
                    {
                    OptionEntry<ProfileCurveGeometry> option = (instanceData as ProfileCurveFromElementRule).CurveGeometry;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                default:
                    optionEntryHandle = null;
                    break;
                }
            }

/// <summary>
/// Wraps the handle in a new OptionEntry of the member's type and assigns it, replacing the
/// previous entry. For VerticalCurveTypeSelection that type is ProfileCurveGeometry.
/// </summary>
public static void SetOptionDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    (instanceData as ProfileCurveFromElementRule).SolutionSelect = new OptionEntry<ProfileCurveFromElementRule.SolutionSelection>(value);
                    }
                    break;
                case PropertyIndex.VerticalCurveTypeSelection:
                    {
                    (instanceData as ProfileCurveFromElementRule).CurveGeometry  = new OptionEntry<ProfileCurveGeometry>(value);
                    }
                    break;
                }
            }
    }
}
