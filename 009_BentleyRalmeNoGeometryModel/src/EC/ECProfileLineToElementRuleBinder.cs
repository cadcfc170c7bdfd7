/*
 * Binds ProfileLineToElementRule to the lightweight EC layer. The Class getter creates the class
 * once, on top of the class held by ECProfileByElementRuleBinder, and adds one option property,
 * SolutionSelection. Reads and writes of that property go through GetOptionDelegate and
 * SetOptionDelegate, which pass the rule's SolutionSelect entry in and out as an
 * OptionEntryHandle.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileLineToElementRuleBinder
        {
        #region constants
        private const string CLASS_ProfileLineToElementRule = "ProfileLineToElementRule";
        private const string PROP_ProfileLineToElementRule_SolutionSelection = "SolutionSelection";

        #endregion


        #region Binder Properties
        /// <summary>
        /// The only value passed as property data; the delegates compare against it to recognise
        /// the SolutionSelection property.
        /// </summary>
        private enum PropertyIndex
            {
                SolutionSelection = 1,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create(CLASS_ProfileLineToElementRule, ECProfileByElementRuleBinder.Class, () => { return ProfileLineToElementRule.Create(); });
                    LightweightOptionType.ValueDelegate valDel = GetOptionDelegate;
                    LightweightOptionType.SetDelegate setDel = SetOptionDelegate;

                    // The delegates are bound once here, and each read or write of the property
                    // calls back into them with the rule as instanceData.
                    var profileEndListOptionType = new LightweightOptionType(valDel, setDel);
                    LightweightProperty prop = new LightweightProperty(PROP_ProfileLineToElementRule_SolutionSelection, profileEndListOptionType, PropertyIndex.SolutionSelection);
                    m_class.Add(prop);
                    }

                return m_class;
                }
            }
        #endregion

        #region PlainECObject
        /// <summary>
        /// Returns the handle of the rule's SolutionSelect entry when propertyData is
        /// SolutionSelection, and a null handle for any other index. arrayIndex and propValue are
        /// not used.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            ProfileLineToElementRule profileLineToElementRule = instanceData as ProfileLineToElementRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            if (PropertyIndex.SolutionSelection == propertyIndex)
            {
                OptionEntry<ProfileLineToElementRule.SolutionSelection> option = profileLineToElementRule.SolutionSelect;
                optionEntryHandle = option.OptionEntryHandle;
                return;
            }

            optionEntryHandle = null;
            return;
        }

        /// <summary>
        /// Replaces SolutionSelect with a new OptionEntry wrapping the given handle; for any other
        /// index the rule is left as it is.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            ProfileLineToElementRule profileLineToElementRule = instanceData as ProfileLineToElementRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            if (PropertyIndex.SolutionSelection == propertyIndex)
            {
                profileLineToElementRule.SolutionSelect = new OptionEntry<ProfileLineToElementRule.SolutionSelection>(value);
            }
        }
        #endregion
        }

    }
