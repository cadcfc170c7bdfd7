/*
 * Binds ProjectExtendedProfileRule to the lightweight EC layer with one option property,
 * ProjectEndToExtend, on top of the class held by ECBaseProfileEntityRuleBinder. The Class getter
 * builds and caches the class on first use. The two option delegates move the rule's
 * ProfileEndToExtend entry in and out as an OptionEntryHandle.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public static class ECProjectExtendedProfileRuleBinder
        {
        #region constants
        private const string CLASS_ProjectExtendedProfileRule = "ProjectExtendedProfileRule";
        private const string PROP_ProjectExtendedProfile_ProjectEndToExtend = "ProjectEndToExtend";
        #endregion

        #region Binder Properties
        /// <summary>
        /// ProjectEndToExtend is the only index the delegates recognise; it is stored as property
        /// data when the property is registered and compared when the delegates run.
        /// </summary>
        private enum PropertyIndex
            {
            ProjectEndToExtend = 7,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create(CLASS_ProjectExtendedProfileRule, ECBaseProfileEntityRuleBinder.Class, () => { return ProjectExtendedProfileRule.Create(); });

                    LightweightOptionType.ValueDelegate valDel = GetOptionDelegate;
                    LightweightOptionType.SetDelegate setDel = SetOptionDelegate;

                    var profileEndListOptionType = new LightweightOptionType(valDel, setDel);
                    // The EC property is named ProjectEndToExtend while the rule member it maps to
                    // is ProfileEndToExtend.
                    LightweightProperty prop = new LightweightProperty(PROP_ProjectExtendedProfile_ProjectEndToExtend, profileEndListOptionType, PropertyIndex.ProjectEndToExtend);
                    m_class.Add(prop);
                    }

                return m_class;
                }
            }
        #endregion

        #region PlainECObject
        /// <summary>
        /// Returns the handle held by ProfileEndToExtend for the ProjectEndToExtend index and a
        /// null handle otherwise. arrayIndex and propVal are not used.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            ProjectExtendedProfileRule extendedPRofile = instanceData as ProjectExtendedProfileRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            if (PropertyIndex.ProjectEndToExtend == propertyIndex)
                {
                OptionEntry<ProjectExtendedProfileRule.ProfileExtendEnd> option = extendedPRofile.ProfileEndToExtend;
                optionEntryHandle = option.OptionEntryHandle;
                return;
                }
            
            optionEntryHandle = null;
            return;
            }

        /// <summary>
        /// Assigns a new OptionEntry of ProfileExtendEnd built from the handle; any other index
        /// leaves the rule unchanged.
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, OptionEntryHandle value)
            {
            ProjectExtendedProfileRule extendedPRofile = instanceData as ProjectExtendedProfileRule;

            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            if (PropertyIndex.ProjectEndToExtend == propertyIndex)
                {
                extendedPRofile.ProfileEndToExtend = new OptionEntry<ProjectExtendedProfileRule.ProfileExtendEnd>(value);
                }
            }
        #endregion
        }
    }
