/*
 * Describes the lightweight EC class "ProfileByDTMOffsetRule" for ProfileByDTMOffsetRule objects
 * and exposes their DrapeOption member as one option property. The Class getter builds this
 * description once and caches it in a static field. The option type it registers sends every read
 * of that property to GetOptionDelegate and every write to SetOptionDelegate. Both delegates pick
 * the member by the PropertyIndex value stored with the property.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileByDTMOffsetRuleBinder
        {
        const string CLASS_ProfileToDTMEntityOffsetRule = "ProfileByDTMOffsetRule";
        const string PROP_ProfileToDTMEntityOffsetRule_DrapeOption = "DrapeOption";

        /// <summary>
        /// Cached class description. It stays null until Class is first read, and every later read
        /// returns this same object.
        /// </summary>
        static ModelLightweightClass m_class;


        public static ModelLightweightClass Class
            {
            get 
                {
                // The class is built on first access only. The parent from
                // ECBaseProfileByPointsRangeOffsetRuleBinder.Class is fetched, and built if
                // needed, before this class is created. ProfileByDTMOffsetRule.Create is passed as
                // the factory for new instances.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<ProfileByDTMOffsetRule>(CLASS_ProfileToDTMEntityOffsetRule,
                                                                                    ECBaseProfileByPointsRangeOffsetRuleBinder.Class, 
                                                                                    ProfileByDTMOffsetRule.Create);

                    ECHelpers.SetRuleShouldBePersistedInMasterModel (m_class);

                    LightweightOptionType.ValueDelegate ValueDelegate = new LightweightOptionType.ValueDelegate (GetOptionDelegate);
                    LightweightOptionType.SetDelegate SetDelegate = new LightweightOptionType.SetDelegate (SetOptionDelegate);
                    var lwOptionType = new LightweightOptionType (ValueDelegate, SetDelegate);
                    // PropertyIndex.DrapeOption is stored as the property's data and comes back as
                    // propertyData in both delegates, which is how they tell which member to read
                    // or write.
                    LightweightProperty property = new LightweightProperty (PROP_ProfileToDTMEntityOffsetRule_DrapeOption, lwOptionType, PropertyIndex.DrapeOption);
                    m_class.Add (property);

                    }
                return m_class;
                }
            }

        private static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // instanceData must be a ProfileByDTMOffsetRule. For any other object the as cast
            // yields null, and the member access then throws.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.DrapeOption:
                    optionEntryHandle = (instanceData as ProfileByDTMOffsetRule).DrapeOption.OptionEntryHandle;
                    break;
                // Any index other than DrapeOption gives a null handle.
                default:
                    optionEntryHandle = null;
                    break;
                } // switch
            }  //GetOptionDelegate

        private static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, OptionEntryHandle value)
            {
            switch ((PropertyIndex)propertyData)
                {
                // The incoming handle is wrapped in a new OptionEntry<DTMDrapeOption>, which
                // replaces the rule's entry. Any other index leaves the rule unchanged.
                case PropertyIndex.DrapeOption:
                    (instanceData as ProfileByDTMOffsetRule).DrapeOption = new OptionEntry<DTMDrapeOption>(value);
                    break;
                }
            }  //SetOptionDelegate

        /// <summary>
        /// Tags passed as property data; both delegates compare propertyData against these values.
        /// </summary>
        enum PropertyIndex
            {
            DrapeOption = 6,
            }


        }
    }
