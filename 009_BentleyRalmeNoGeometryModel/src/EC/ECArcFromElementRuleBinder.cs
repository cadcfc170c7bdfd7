/*
 * Builds the lightweight EC class description for ArcFromElementRule objects the first time it is
 * requested. The description derives from the ArcByElementRule class and adds three boolean
 * properties: Mode, IsReversedArc and IsForward. Each property carries a PropertyIndex tag as its
 * property data. The shared get and set delegates cast that tag back and switch on it to reach the
 * matching BoolEntry on the rule object, so the tags used at registration and the switch cases
 * must stay in step.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Formatting;
using Bentley.GeometryNET;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Internal cif schema element that stores information about ArcFromElementRule.
    /// </summary>
    public class ECArcFromElementRuleBinder
    {
        private const string CLASS_ArcFromElementRule = "ArcFromElementRule";

        private const string PROP_ArcFromElementRule_IsForward = "IsForward";
        private const string PROP_ArcFromElementRule_IsReversedArc = "IsReversedArc";
        private const string PROP_ArcFromElementRule_Mode = "Mode";

        /// <summary>
        /// Cached class description; it stays null until the first read of Class fills it, and
        /// later reads return the same object.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Retrieves ECArcFromElementRuleBinder schema information.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Reading ECArcByElementRuleBinder.Class here builds the parent description
                    // first if needed. The lambda is the factory that creates blank
                    // ArcFromElementRule instances.
                    m_class = ModelLightweightClass.Create(CLASS_ArcFromElementRule, ECArcByElementRuleBinder.Class, () => new ArcFromElementRule());

                    // A single get/set pair serves all three boolean properties; they are told
                    // apart only by the PropertyIndex value passed as the third constructor
                    // argument.
                    LightweightEntryStructType<BoolEntry> lightweightEntryType_BoolEntry = new LightweightEntryStructType<BoolEntry>(GetBoolDelegate, SetBoolDelegate);
                    LightweightProperty lightweightProp_BoolEntry = new LightweightProperty(PROP_ArcFromElementRule_Mode, lightweightEntryType_BoolEntry, PropertyIndex.Mode);
                    m_class.Add(lightweightProp_BoolEntry);

                    lightweightProp_BoolEntry = new LightweightProperty(PROP_ArcFromElementRule_IsReversedArc, lightweightEntryType_BoolEntry, PropertyIndex.IsReversedArc);
                    m_class.Add(lightweightProp_BoolEntry);

                    lightweightProp_BoolEntry = new LightweightProperty(PROP_ArcFromElementRule_IsForward, lightweightEntryType_BoolEntry, PropertyIndex.IsForward);
                    m_class.Add(lightweightProp_BoolEntry);
                }

                return m_class;
            }
        }

        private static void GetBoolDelegate(out BoolEntry entry, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            // Expects instanceData to be an ArcFromElementRule; the tag picks which of its three
            // BoolEntry members is returned.
            ArcFromElementRule data = instanceData as ArcFromElementRule;

            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.IsForward:
                    entry = data.IsForward;
                    return;
                case PropertyIndex.IsReversedArc:
                    entry = data.IsReversedArc;
                    return;
                case PropertyIndex.Mode:
                    entry = data.Mode;
                    return;
            }

            // A tag outside the three known values yields false rather than leaving the out
            // parameter unassigned.
            entry = new BoolEntry(false);
        }

        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, BoolEntry value)
        {
            // Copies only the Value of the incoming entry into the rule's existing BoolEntry, so
            // the rule keeps its own entry object; a tag outside the three known values changes
            // nothing.
            ArcFromElementRule data = instanceData as ArcFromElementRule;

            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.IsForward:
                    data.IsForward.Value = value.Value;
                    break;
                case PropertyIndex.IsReversedArc:
                    data.IsReversedArc.Value = value.Value;
                    break;
                case PropertyIndex.Mode:
                    data.Mode.Value = value.Value;
                    break;
            }
        }

        /// <summary>
        /// Private tags handed over as property data at registration and read back by both
        /// delegates; each property must keep a distinct value so the switches can tell them apart.
        /// </summary>
        private enum PropertyIndex : int
        {
            IsReversedArc = 4,
            IsForward = 6,
            Mode = 7,
        }
    }
}
