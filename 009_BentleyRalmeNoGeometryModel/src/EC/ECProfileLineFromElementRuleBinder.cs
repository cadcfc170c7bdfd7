/*
 * Registers the lightweight EC class for ProfileLineFromElementRule on top of the
 * profile-by-element rule class, and exposes one option property, SolutionSelection. The Class
 * getter builds and caches the class on first read. The property is read and written through
 * GetOptionDelegate and SetOptionDelegate, which pass option values as OptionEntryHandle objects
 * while the rule itself stores a typed OptionEntry.
 */
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The ProfileLineFromElementRule CIF custom class
    /// </summary>
    public class ECProfileLineFromElementRuleBinder
    {
        //------------------------- Class -------------------------
        static private ModelLightweightClass m_class;
        const string CLASS_ProfileLineFromElementRule = "ProfileLineFromElementRule";

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Evaluating ECProfileByElementRuleBinder.Class first makes sure the parent
                    // class exists before this one derives from it.
                    m_class = ModelLightweightClass.Create<ProfileLineFromElementRule>(CLASS_ProfileLineFromElementRule, ECProfileByElementRuleBinder.Class, ProfileLineFromElementRule.Create);

                    LightweightOptionType.ValueDelegate valueDel = new LightweightOptionType.ValueDelegate(ECProfileLineFromElementRuleBinder.GetOptionDelegate);
                    LightweightOptionType.SetDelegate setDel = new LightweightOptionType.SetDelegate(ECProfileLineFromElementRuleBinder.SetOptionDelegate);
                    // One option type holds the getter and setter below; the SolutionSelection
                    // property is bound to it with the SolutionSelection tag.
                    LightweightOptionType solSelType = new LightweightOptionType(valueDel, setDel);
                    const string PROP_ProfileLineFromElementRule_SolutionSelection = "SolutionSelection";
                    LightweightProperty solutionSelection = new LightweightProperty(PROP_ProfileLineFromElementRule_SolutionSelection, solSelType, PropertyIndex.SolutionSelection);
                    m_class.Add(solutionSelection);
                }

                return m_class;
            }
        }

        //------------------------- SolutionSelection -------------------------
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            // Only the SolutionSelection tag is served. Any other tag, for example a tag value of
            // 2, gets a null handle.
            if (PropertyIndex.SolutionSelection == (PropertyIndex)propertyData)
            {
                ProfileLineFromElementRule profileLineFromElementRule = instanceData as ProfileLineFromElementRule;
                OptionEntry<ProfileLineFromElementRule.SolutionSelection> optEntry = profileLineFromElementRule.SolutionSelect;
                // Hands out the handle held by the rule's current OptionEntry, so the caller sees
                // the selection the rule already stores.
                optionEntryHandle = optEntry.OptionEntryHandle;
            }
            else
            {
                optionEntryHandle = null;
            }
        }


        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            if (PropertyIndex.SolutionSelection == (PropertyIndex)propertyData)
            {
                ProfileLineFromElementRule profileLineFromElementRule = instanceData as ProfileLineFromElementRule;
                // Wraps the incoming handle in a new typed OptionEntry and replaces the rule's
                // entry. Other tags leave the rule unchanged.
                profileLineFromElementRule.SolutionSelect = new OptionEntry<ProfileLineFromElementRule.SolutionSelection>(value);
            }
        }


        //------------------------- PropertyIndices -------------------------
        enum PropertyIndex
        {
            /// <summary>
            /// Sole tag, value 1, matched by both delegates.
            /// </summary>
            SolutionSelection = 1,
        }
    }
}
