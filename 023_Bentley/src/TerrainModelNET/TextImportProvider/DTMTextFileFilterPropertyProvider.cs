/*
 * Presents the two editable settings of a text-file import filter, the wizard settings file and
 * the geometry name, as an ECObjects lightweight class shown under one localized property pane
 * category. Both properties share a single string type. Its get, set and is-null delegates receive
 * the filter object as instance data and the PropertyIndex value as property data, and switch on
 * that index to reach the matching IDTMTextFileFilter member.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.TerrainModel.ImportExport;

namespace Bentley.TerrainModelNET.TextImportProvider
{
    public class DTMTextFileFilterPropertyProvider
    {
        const string CLASS_File = "TextFileFilter";
        const string PROP_PREFIX = "TextFileFilter_";

        public const string PROP_Filter_WizardSettingsFileName = PROP_PREFIX + "WizardSettingsFileName";
        public const string PROP_Filter_GeometryName = PROP_PREFIX + "GeometryName";
        
        enum PropertyIndex
        {
            WizardSettingsFileName = 20,
            GeometryName = 30,
        }
        private static LightweightClass m_class;
        private const string LOCALIZABLE_STRINGS_RESOURCES_ROOT = "Bentley.TerrainModelNET.TextImportProvider.LocalizableStrings";

        /// <summary>
        /// Builds a fresh class on every call and stores it in m_class, replacing any earlier one.
        /// Both properties get priorities below the category's and are marked as needing a reload
        /// when changed.
        /// </summary>
        public static LightweightClass GetClass()
        {
            LightweightProperty prop;
            LightweightType type;

            IsNullDelegate isNullDelegate = new IsNullDelegate(PropertyNullDelegate);

            m_class = new LightweightClass(CLASS_File);

            // One type instance serves both properties; the PropertyIndex passed to each
            // LightweightProperty is what tells the delegates apart.
            type = new LightweightStringType(new LightweightStringType.ValueDelegate(GetStringDelegate), new LightweightStringType.SetDelegate(SetStringDelegate));
            type.IsNullDelegate = isNullDelegate;

            IECInstance categoryInstance = ECPropertyPane.CreateCategory("WizardProperties",
                StringLocalizer.Instance.GetLocalizedString("TextImportWizard"), StringLocalizer.Instance.GetLocalizedString("TextImportWizardProperties"),
                299990, true);

            prop = new LightweightProperty(PROP_Filter_WizardSettingsFileName, type, PropertyIndex.WizardSettingsFileName);
            ECPropertyPane.SetPriority(prop, 299980);
            prop.DisplayLabel = StringLocalizer.Instance.GetLocalizedString("WizardSettingsFile");
            ECPropertyPane.SetCategory(prop, categoryInstance);
            ECPropertyPane.SetRequiresReload(prop);
            m_class.Add(prop);

            prop = new LightweightProperty(PROP_Filter_GeometryName, type, PropertyIndex.GeometryName);
            ECPropertyPane.SetPriority(prop, 299970);
            prop.DisplayLabel = StringLocalizer.Instance.GetLocalizedString("GeometryName");
            ECPropertyPane.SetCategory(prop, categoryInstance);
            ECPropertyPane.SetRequiresReload(prop);
            m_class.Add(prop);
            return m_class;
        }

        /// <summary>
        /// Shows the wizard settings file as ..\ followed by the file name only, so
        /// C:\cfg\wizard.txt shows as ..\wizard.txt. The geometry name is returned as stored.
        /// Instance data that is not a filter, or an unknown index, yields an empty string.
        /// </summary>
        static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            IDTMTextFileFilter textFilter = instanceData as IDTMTextFileFilter;
            if (textFilter != null)
            {
                switch ((PropertyIndex)propertyData)
                {
                    case PropertyIndex.WizardSettingsFileName:
                        return "..\\" + System.IO.Path.GetFileName(textFilter.WizardSettingsFileName);
                    case PropertyIndex.GeometryName:
                        return textFilter.GeometryName;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Writes the entered text straight back to the filter. The wizard file shown in shortened
        /// form is therefore replaced by whatever the user types. Instance data that is not a
        /// filter is ignored.
        /// </summary>
        static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            IDTMTextFileFilter textFilter = instanceData as IDTMTextFileFilter;
            if (textFilter != null)
            {
                switch ((PropertyIndex)propertyData)
                {
                    case PropertyIndex.WizardSettingsFileName:
                        textFilter.WizardSettingsFileName = value;
                        break;
                    case PropertyIndex.GeometryName:
                        textFilter.GeometryName = value;
                        break;
                }
            }
        }

        /// <summary>
        /// Reports GeometryName as null when the filter does not use station offset.
        /// WizardSettingsFileName is never reported as null.
        /// </summary>
        static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.GeometryName:
                    if (!(instanceData as IDTMTextFileFilter).UsesStationOffset)
                    {
                        return LWIsNullReturnValue.yes;
                    }
                    break;
            }
            return LWIsNullReturnValue.no;
        }
    }
}
