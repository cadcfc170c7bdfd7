/*
 * Defines a lightweight EC class named "AquaplaningObjectSettings" under the application object
 * settings class, with one option-typed property bound to the FormulaOption of an
 * AquaplaningObjectSettings instance. The Class getter builds the class once, registers the
 * property with the get and set option delegates, and caches the result. The getter hands out the
 * option's entry handle through an out parameter. The setter wraps an incoming handle in a new
 * OptionEntry of FlowLineWaterDepthFormulaOption, so the stored option always carries that enum
 * type.
 */
using System;
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    #region ECAquaplaningObjectSettingsBinder
    public class ECAquaplaningObjectSettingsBinder
    {
        /// <summary>
        /// Cached class instance; it is built only on the first read of Class.
        /// </summary>
        private static ModelLightweightClass s_class;
        private const string CLASS_AquaplaningObjectSettings = "AquaplaningObjectSettings";
        private enum PropertyIndex
        {
            FormulaOption,
        }
        private const string PROP_FlowLineSettingsFormulaOption = "FlowLineSettingsFormulaOption";

        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // The third argument is the factory that creates AquaplaningObjectSettings
                    // instances for this class.
                    s_class = ModelLightweightClass.Create (CLASS_AquaplaningObjectSettings, ECApplicationObjectSettingsBinder.Class, AquaplaningObjectSettings.Create);

                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    s_class.Add (new LightweightProperty (
                                        PROP_FlowLineSettingsFormulaOption,
                                        optionType,
                                        PropertyIndex.FormulaOption));
                }
                return s_class;
            }
        }

        /// <summary>
        /// Both delegates are public, unlike the private delegates of the alignment binder.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
        {
            // The out parameter must be assigned on every path, so a wrong instance type or an
            // unknown index yields a null handle.
            optionEntryHandle = null;

            var aquaplaningObjectSettings = instanceData as AquaplaningObjectSettings;
            if (aquaplaningObjectSettings != null)
            {
                switch ((int) propertyData)
                {
                    case (int) PropertyIndex.FormulaOption:
                        var option = aquaplaningObjectSettings.FormulaOption;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    default:
                        break;
                }
            }
        }

        public static void SetOptionDelegate (object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            var aquaplaningObjectSettings = instanceData as AquaplaningObjectSettings;
            if (aquaplaningObjectSettings != null)
            {
                switch ((int) propertyData)
                {
                    case (int) PropertyIndex.FormulaOption:
                        // A new OptionEntry is built from the handle on each set; no existing
                        // option object is changed in place.
                        aquaplaningObjectSettings.FormulaOption = new OptionEntry<FlowLineWaterDepthFormulaOption> (value);
                        break;
                    default:
                        break;
                }
            }
        }

    }
    #endregion ECAquaplaningObjectSettingsBinder
}
