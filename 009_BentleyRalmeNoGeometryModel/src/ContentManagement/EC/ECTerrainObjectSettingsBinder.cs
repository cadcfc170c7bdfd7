/*
 * Exposes TerrainObjectSettings to EC through a lightweight class that is built on the first read
 * of Class and cached in s_class. The class derives from ECApplicationObjectSettingsBinder's class
 * and is given an earlier class name and schema name through ECHelpers.SetPreviousClassName. It
 * carries one option-typed property whose tag is PropertyIndex.VolumeOption. GetOptionDelegate and
 * SetOptionDelegate convert between the OptionEntryHandle used on the EC side and the
 * OptionEntry<TerrainVolumeOption> held on the settings object. No relationship holder delegates
 * are set on this class.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// Provides EC binding for <see cref="TerrainObjectSettings"/>.
    /// </summary>
    public class ECTerrainObjectSettingsBinder
    {
        /// <summary>
        /// Cached class, null until the first read of Class.
        /// </summary>
        private static ModelLightweightClass s_class;

        private const string CLASS_TerrainObjectSettings = "TerrainObjectSettings";
        private const string PROP_TerrainObjectSettingsVolumeOption = "TerrainObjectSettingsVolumeOption";

        private enum PropertyIndex
        {
            VolumeOption
        }
        
        /// <summary>
        /// Returns a lightweight (EC-based) class description for this binder.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (ECTerrainObjectSettingsBinder.s_class == null)
                {
                    ECTerrainObjectSettingsBinder.s_class = ModelLightweightClass.Create
                    (
                        ECTerrainObjectSettingsBinder.CLASS_TerrainObjectSettings,
                        ECClassBinder<ECApplicationObjectSettingsBinder>.Class,
                        TerrainObjectSettings.Create
                    );

                    ECHelpers.SetPreviousClassName(ECTerrainObjectSettingsBinder.s_class, "SurfaceFeatureDefinition", "Bentley_Civil__Model_Geometry_ContentManagement.03.01");

                    // One option type whose delegate pair handles the property. The PropertyIndex
                    // passed below selects the case in each delegate.
                    LightweightOptionType optionType = new LightweightOptionType(
                                     new LightweightOptionType.ValueDelegate(GetOptionDelegate),
                                     new LightweightOptionType.SetDelegate(SetOptionDelegate));

                    ECTerrainObjectSettingsBinder.s_class.Add(
                        new LightweightProperty(
                            ECTerrainObjectSettingsBinder.PROP_TerrainObjectSettingsVolumeOption,
                            optionType,
                            ECTerrainObjectSettingsBinder.PropertyIndex.VolumeOption));
                }

                return ECTerrainObjectSettingsBinder.s_class;
            }
        }

        /// <summary>
        /// The out handle is set to null first because C# requires every path to assign it. It
        /// stays null for an instance of another type or an unknown tag; otherwise the current
        /// VolumeOption entry is read and its OptionEntryHandle is returned.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            optionEntryHandle = null;

            TerrainObjectSettings tos = instanceData as TerrainObjectSettings;
            if (null != tos)
            {
                PropertyIndex index = (PropertyIndex)propertyData;

                switch (index)
                {
                    case PropertyIndex.VolumeOption:
                        OptionEntry<TerrainVolumeOption> vo = tos.VolumeOption;
                        optionEntryHandle = vo.OptionEntryHandle;
                        break;
                }
            }
        }

        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry&lt;TerrainVolumeOption&gt; and assigns it
        /// to VolumeOption. An instance of another type or an unknown tag leaves the settings
        /// unchanged.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            TerrainObjectSettings tos = instanceData as TerrainObjectSettings;
            if (null != tos)
            {
                PropertyIndex index = (PropertyIndex)propertyData;

                switch (index)
                {
                    case PropertyIndex.VolumeOption:
                        tos.VolumeOption = new OptionEntry<TerrainVolumeOption>(value);
                        break;
                }
            }
        }
    }
}
