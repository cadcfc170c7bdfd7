/*
 * Builds the EC lightweight class for ProfileByPnt3dSlopeRule and routes reads and writes of its
 * three option-valued properties to the rule object. The Class getter creates the definition once,
 * under ECBaseProfileByPnt3dSlopeRuleBinder.Class. It registers each property with one shared
 * option type whose get and set delegates are GetOptionDelegate and SetOptionDelegate. Each
 * property carries a PropertyIndex value as its property data, and the delegates cast it back to
 * choose which rule member to read or replace.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using System;
using Bentley.RalmeNo.LinearGeometry;
namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECProfileByPnt3dSlopeRuleBinder
    {
public static ModelLightweightClass Class
        {
        get
            {
            if (null == m_class)
                {
                // The class is concrete, and the lambda is the factory it uses to make new
                // ProfileByPnt3dSlopeRule instances.
                m_class = ModelLightweightClass.Create<ProfileByPnt3dSlopeRule>(CLASS_ProfileByPnt3dSlopeRule, ECBaseProfileByPnt3dSlopeRuleBinder.Class, () => ProfileByPnt3dSlopeRule.Create());
                LightweightOptionType lwt;
                LightweightOptionType.ValueDelegate getDel = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                // One option type serves all three properties, so both delegates must branch on
                // the property data to find the right member.
                lwt = new LightweightOptionType(getDel, setDel);
                // The PropertyIndex passed here comes back as propertyData in every delegate call
                // for this property.
                LightweightProperty prop = new LightweightProperty(PROP_ProfileByPnt3dSlopeRule_PointSelection, lwt, PropertyIndex.PointSelection);
                m_class.Add(prop);
                prop = new LightweightProperty(PROP_ProfileByPnt3dSlopeRule_ProjectionMethod, lwt, PropertyIndex.PointProjection);
                m_class.Add(prop);
                prop = new LightweightProperty(PROP_ProfileByPnt3dSlopeRule_ProfileAdjustment, lwt, PropertyIndex.ProfileAdjustment);
                m_class.Add(prop);
                }
            return m_class;
            }
        }
        /// <summary>
        /// Numbering starts at 1, and the values are only keys that tie a registered property to
        /// its branch in the delegates. Adding a property needs a new member, a registration and a
        /// case in both delegates.
        /// </summary>
        private enum PropertyIndex
            {
            PointSelection = 1,
            PointProjection = 2,
            ProfileAdjustment = 3,
            };
        private const string CLASS_ProfileByPnt3dSlopeRule = "ProfileByPnt3dSlopeRule";
        private const string PROP_ProfileByPnt3dSlopeRule_ProjectionMethod = "ProjectionMethod";
        private const string PROP_ProfileByPnt3dSlopeRule_PointSelection = "PointSelection";
        private const string PROP_ProfileByPnt3dSlopeRule_ProfileAdjustment = "ProfileAdjustment";
        private static ModelLightweightClass m_class;
/// <summary>
/// Returns the handle of the rule's current option entry for the requested property, and
/// instanceData must be a ProfileByPnt3dSlopeRule. For example, property data
/// PropertyIndex.PointProjection (2) yields PointProjection.OptionEntryHandle.
/// </summary>
private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.PointSelection:
                    {
                    OptionEntry<PointSelectionOption> option = (instanceData as ProfileByPnt3dSlopeRule).PointSelection;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.PointProjection:
                    {
                    OptionEntry<PointProjectionOption> option = (instanceData as ProfileByPnt3dSlopeRule).PointProjection;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.ProfileAdjustment:
                    {
                    OptionEntry<ProfileAdjustment> option = (instanceData as ProfileByPnt3dSlopeRule).ProfileAdjustmentOption;
                    optionEntryHandle = option.OptionEntryHandle;
                    }
                    break;
                // An unknown index produces a null handle, because the out parameter must be
                // assigned on every path.
                default:
                    optionEntryHandle = null;
                    break;
                }
            }
        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry of the matching option type and assigns
        /// it, replacing the rule's previous entry rather than changing it in place. An index
        /// without a case leaves the rule unchanged.
        /// </summary>
        private static void SetOptionDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue  propVal, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.PointSelection:
                    {
                    (instanceData as ProfileByPnt3dSlopeRule).PointSelection = new OptionEntry<PointSelectionOption>(value);
                    }
                    break;
                case PropertyIndex.PointProjection:
                    {
                    (instanceData as ProfileByPnt3dSlopeRule).PointProjection = new OptionEntry<PointProjectionOption>(value);
                    }
                    break;
                case PropertyIndex.ProfileAdjustment:
                    {
                    (instanceData as ProfileByPnt3dSlopeRule).ProfileAdjustmentOption = new OptionEntry<ProfileAdjustment>(value);
                    }
                    break;
                }
            }
    }
}
