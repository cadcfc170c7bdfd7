/*
 * Reads and writes terrain models as LandXML through the DTMImportExportProvider base. On import,
 * IsFileSupported and GetDTMNames go through Initialize, which parses a file once and caches its
 * terrain descriptions, file unit and GCS, keyed on file name and last write time. ImportDTM then
 * opens the file again, applies the chosen import option and, when a feature callback is set,
 * receives features back through IImporterCallback. On export, GetExportProperties builds a
 * lightweight EC instance backed by a LandXMLSettings object, and ExportDTM reads it unless batch
 * properties were supplied. SetExportFeatureNames fills a feature map that GetFeatureInfo consults
 * while the exporter writes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Bentley.RalmeNo.TerrainModel;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeoCoordinatesNET;
using Bentley.GeometryNET;
using Bentley.PowerPlatform;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    /// <summary>
    /// Implementation of the <see cref="DTMImportExportProvider"/> class for LandXML DTM import and export.
    /// </summary>
    internal class LandXMLDTMImportExportProvider : DTMImportExportProvider, IImporterCallback, IFeatureInfoCallback
    {
        /// <summary>
        /// Import choice used by ImportDTM; the filter-property delegates in
        /// ECLandXMLImportPropertyProvider write it through ImportOptions, so a value set in the
        /// property pane applies to the next import.
        /// </summary>
        private LandXMLDTMOptions m_importOptions = LandXMLDTMOptions.Both;

        internal LandXMLDTMOptions ImportOptions
        {
            get { return m_importOptions; }
            set { m_importOptions = value; }
        }

        /// <summary>
        /// Both are filled by Initialize from the file it last parsed, and are overwritten on every
        /// fresh parse.
        /// </summary>
        private FileUnit m_subUnit;
        private BaseGCS m_gcs;

        /// <summary>
        /// Cache for Initialize: the descriptions stay valid only while m_filename and m_fileTime
        /// still match the file on disk.
        /// </summary>
        private List<DTMImportExportDescription> m_descriptions;
        private string m_filename;
        private DateTime m_fileTime;

        /// <summary>
        /// EC instance last built by GetExportProperties; ExportDTM reads project name, description
        /// and option from it on non-batch exports.
        /// </summary>
        private IECInstance m_settings;
        /// <summary>
        /// Feature id to export info, filled by SetExportFeatureNames and read by GetFeatureInfo;
        /// null means no names were supplied, and ExportDTM then sets no exporter callback.
        /// </summary>
        private Dictionary<DTMFeatureId, DTMExportFeatureInfo> m_featureMap;

        private const string CLASS_LandXMLExport = "CLASS_LandXMLExport";
        private const string PROP_LandXMLExport_ProjectName = "PROP_LandXMLExport_ProjectName";
        private const string PROP_LandXMLExport_ProjectDescription = "PROP_LandXMLExport_ProjectDescription";
        private const string PROP_LandXMLExport_ExportOptions = "PROP_LandXMLExport_ExportOptions";

        /// <summary>
        /// Passed as property data to each LightweightProperty and cast back in the delegates to
        /// tell which setting is being read or written.
        /// </summary>
        private enum PropertyIndex
        {
            ProjectName = 1,
            ProjectDescription,
            ExportOptions,
        }

        /// <summary>
        /// Backing object for the export EC instance; the get and set delegates receive it as
        /// instanceData and read or write its fields.
        /// </summary>
        private class LandXMLSettings
        {
            private string m_projectName = String.Empty;
            private string m_projectDescription = String.Empty;
            private string m_versionNumber = String.Empty;
            private LandXMLOptions m_exportOptions = LandXMLOptions.Both;

            public String ProjectName { get { return m_projectName; } set { m_projectName = value; } }
            public String ProjectDescription { get { return m_projectDescription; } set { m_projectDescription = value; } }
            public String ProjectVersion { get { return m_versionNumber; } set { m_versionNumber = value; } }
            public LandXMLOptions ExportOptions { get { return m_exportOptions; } set { m_exportOptions = value; } }
        }

        /// <summary>
        /// Creates a new instance of the <see cref="LandXMLDTMImportExportProvider"/> class.
        /// </summary>
        public LandXMLDTMImportExportProvider()
            : base("LandXML", "LandXML", "*.xml")
        {
        }

        /// <summary>
        /// Returns the unit cached by the last Initialize call, whatever file name is passed in.
        /// </summary>
        public override FileUnit GetFileUnit(string fileName)
        {
            return m_subUnit;
        }

        public override BaseGCS GetFileGCS(string fileName)
        {
            return m_gcs;
        }

        public override ValidUnitsForImport GetValidFileUnits(string fileName)
        {
            FileUnit unit = GetFileUnit(fileName);
            // When the file declares a unit, that single unit is the only choice offered;
            // otherwise the base class list is used.
            if (unit != FileUnit.NullSubUnit)
            {
                var values = new FileUnit[] {unit};
                var names = new string[] {GetUnitDescription(unit)};
                return new ValidUnitsForImport(values, names);
            }
            return base.GetValidFileUnits(fileName);
        }

        /// <see cref="DTMImportExportProvider.CanImport"/>.
        public override bool CanImport { get { return true; } }
        /// <see cref="DTMImportExportProvider.CanExport"/>.
        public override bool CanExport { get { return true; } }
        /// <see cref="DTMImportExportProvider.CanApplyPointFiltering"/>.
        public override bool CanApplyPointFiltering { get { return false; } }
        /// <see cref="DTMImportExportProvider.CanProvideFeatureCallback"/>.
        public override bool CanProvideFeatureCallback { get { return true; } }

        /// <see cref="DTMImportExportProvider.IsFileSupported"/>.
        public override bool IsFileSupported(string filename)
        {
            // Paths with this prefix are rejected before the base check or any attempt to parse
            // the file.
            if (filename.StartsWith("PW_WORKDIR:")) return false;
            if (!base.IsFileSupported(filename))
                return false;
            // Initialize parses and caches the file, so a file is supported only if it holds at
            // least one terrain.
            if (!this.Initialize(filename))
                return false;
            return true;
        }

        /// <see cref="DTMImportExportProvider.GetDTMNames"/>.
        public override IEnumerable<DTMImportExportDescription> GetDTMNames(string filename)
        {
            // Returns null rather than an empty sequence when the file is unsupported or holds no
            // terrain; on success the cached list itself is handed out.
            if (!base.IsFileSupported(filename))
                return null;
            if (!Initialize(filename))
                return null;
            return m_descriptions;
        }

        /// <summary>
        /// Initializes the provider with filename
        /// </summary>
        private bool Initialize(string filename)
        {
            if (m_filename == filename)
            {
                // Same name but the file is gone: returns false and leaves the earlier cache
                // untouched.
                if (!File.Exists(filename))
                    return false;
                // A file counts as unchanged only when its name and last write time both match the
                // cached ones. Then the cached descriptions are reused without parsing again, and
                // the result still means "at least one terrain was found".
                if (m_fileTime == File.GetLastWriteTime(filename))
                    return m_descriptions.Count != 0;
            }

            // File.GetLastWriteTime does not throw for a missing file, so the cache key and an
            // empty list are stored before the existence check; a missing file therefore ends with
            // no descriptions and a false result.
            m_fileTime = File.GetLastWriteTime(filename);
            m_filename = filename;
            m_descriptions = new List<DTMImportExportDescription>();

            if (!File.Exists(filename))
                return false;

            // Each terrain becomes one description; a terrain with a definition is marked
            // BothDataAndDefinition, one without it SourceData. For example, a file with terrains
            // A (with definition) and B (without) yields two descriptions in that order.
            var importer = LandXMLImporter.Create(filename);
            foreach (var item in importer.Terrains)
            {
                // HasBoth is true for every description built here, whatever the terrain contains.
                bool hasBoth = true;
                m_descriptions.Add(new LandXMLDTMImportExportDescription(item.Name, filename, this, item.HasDefinition ? DTMImportExportDescription.DTMDataState.BothDataAndDefinition : DTMImportExportDescription.DTMDataState.SourceData, hasBoth));
            }
            // Unit and GCS come from the whole file, so GetFileUnit and GetFileGCS answer for the
            // file last parsed, not for a particular terrain.
            m_subUnit = importer.FileUnit;
            m_gcs = importer.GCS;

            return m_descriptions.Count != 0;
        }

        /// <see cref="DTMImportExportProvider.ImportDTM"/>.
        public override DTM ImportDTM(DTMImportExportDescription description)
        {
            // The file is parsed again here rather than reusing Initialize's importer; a null
            // importer makes the import return null.
            var importer = LandXMLImporter.Create(description.Filename);
            if (importer == null)
                return null;

            // This object becomes the importer callback only when a feature callback exists, so
            // AddFeature is reached only when it has somewhere to forward to.
            if (FeatureCallback != null)
            {
                importer.Callback = this;
            }

            // The mapping is by name, so it does not rely on the numeric values of the two enums
            // matching; a value outside the three cases leaves the importer's own option
            // unchanged.
            switch (m_importOptions)
            {
                case LandXMLDTMOptions.Both:
                    importer.Options = LandXMLOptions.Both;
                    break;
                case LandXMLDTMOptions.Features:
                    importer.Options = LandXMLOptions.Features;
                    break;
                case LandXMLDTMOptions.Triangles:
                    importer.Options = LandXMLOptions.Triangles;
                    break;
            }

            // Imports the terrain whose name was cached in the description.
            return importer.ImportTerrain(description.Name).Terrain;
        }

        /// <summary>
        /// Builds a fresh schema and class on every call and ignores fileName; each call also
        /// replaces m_settings with a new LandXMLSettings, so values edited on an earlier instance
        /// are not carried over.
        /// </summary>
        public override IECInstance GetExportProperties(string fileName)
        {
            ECSchema schema = new ECSchema("Bentley_Civil_LandXMLExport", 1, 0, "bcx");
            LightweightClass settingsClass = new LightweightClass(CLASS_LandXMLExport);

            // One string type serves both string properties; the delegates tell them apart by the
            // PropertyIndex passed as property data.
            LightweightStringType.ValueDelegate getStringDelegate = new LightweightStringType.ValueDelegate(GetStringDelegate);
            LightweightStringType.SetDelegate setStringDelegate = new LightweightStringType.SetDelegate(SetStringDelegate);
            LightweightStringType stringType = new LightweightStringType(getStringDelegate, setStringDelegate);

            LightweightInt32Type.ValueDelegate getInt32Delegate = new LightweightInt32Type.ValueDelegate(GetInt32Delegate);
            LightweightInt32Type.SetDelegate setInt32Delegate = new LightweightInt32Type.SetDelegate(SetInt32Delegate);
            LightweightInt32Type int32Type = new LightweightInt32Type(getInt32Delegate, setInt32Delegate);

            IECProperty newProp = new LightweightProperty(PROP_LandXMLExport_ProjectName, stringType, PropertyIndex.ProjectName);
            newProp.DisplayLabel = "ProjectName";
            settingsClass.Add(newProp);

            newProp = new LightweightProperty(PROP_LandXMLExport_ProjectDescription, stringType, PropertyIndex.ProjectDescription);
            newProp.DisplayLabel = "ProjectDescription";
            settingsClass.Add(newProp);

            newProp = new LightweightProperty(PROP_LandXMLExport_ExportOptions, int32Type, PropertyIndex.ExportOptions);
            newProp.DisplayLabel = "ExportOptions";

            // Choices and integers pair by position: ExportBoth is 3, ExportTrianglesOnly 2,
            // ExportFeaturesOnly 1. These integers reach LandXMLOptions by a plain cast in
            // SetInt32Delegate and ExportDTM.
            Bentley.ECObjects.UI.ECPropertyPane.SetStandardIntValues(newProp, true, new string[] { StringLocalizer.Instance.GetLocalizedString("ExportBoth"), StringLocalizer.Instance.GetLocalizedString("ExportTrianglesOnly"), StringLocalizer.Instance.GetLocalizedString("ExportFeaturesOnly") }, new int[] { 3, 2, 1 });

            settingsClass.Add(newProp);
            schema.AddClass(settingsClass);

            // The new LandXMLSettings is the instance data every delegate receives, so reads and
            // writes on the returned instance land in that object.
            m_settings = settingsClass.CreateInstance(new LandXMLSettings());
            return m_settings;
        }

        public override void SetExportPropertyDefaults(bool useQAToolsDefaults)
        {
            // Without QA defaults nothing changes; with them, settings are built on demand and the
            // option is set to 3, the value listed as ExportBoth.
            if (useQAToolsDefaults)
            {
                if (m_settings == null)
                {
                    m_settings = GetExportProperties(String.Empty);
                }

                m_settings[PROP_LandXMLExport_ProjectName].StringValue = "QATools Export Test";
                m_settings[PROP_LandXMLExport_ProjectDescription].StringValue = "QATools LandXML Export Test";
                m_settings[PROP_LandXMLExport_ExportOptions].IntValue = 3;
            }
        }

        private LWIsNullReturnValue NullDelegateHandler(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return (LWIsNullReturnValue)0;
        }
        /// <summary>
        /// Returns an empty string when the instance data is not a LandXMLSettings or the index is
        /// not one of the two string properties.
        /// </summary>
        private string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            LandXMLSettings settings = instanceData as LandXMLSettings;
            if (settings != null)
            {
                switch ((PropertyIndex)propertyData)
                {
                    case PropertyIndex.ProjectName:
                        return settings.ProjectName;

                    case PropertyIndex.ProjectDescription:
                        return settings.ProjectDescription;
                }
            }
            return String.Empty;
        }

        /// <summary>
        /// Writes are dropped for any instance data or index other than the two string settings.
        /// </summary>
        private void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            LandXMLSettings settings = instanceData as LandXMLSettings;
            if (settings != null)
            {
                switch ((PropertyIndex)propertyData)
                {
                    case PropertyIndex.ProjectName:
                        settings.ProjectName = value;
                        break;

                    case PropertyIndex.ProjectDescription:
                        settings.ProjectDescription = value;
                        break;
                }
            }
        }

        /// <summary>
        /// Returns 0 unless the call is for ExportOptions on a LandXMLSettings object.
        /// </summary>
        private int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            LandXMLSettings settings = instanceData as LandXMLSettings;

            if (settings != null && (PropertyIndex)propertyData == PropertyIndex.ExportOptions)
            {
                return (int)settings.ExportOptions;
            }
            return 0;
        }

        private void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, int value)
        {
            LandXMLSettings settings = instanceData as LandXMLSettings;

            if (settings != null && (PropertyIndex)propertyData == PropertyIndex.ExportOptions)
            {
                // The raw integer is cast directly, so a value picked in the pane, such as 2 for
                // ExportTrianglesOnly, is stored as that number of LandXMLOptions.
                settings.ExportOptions = (LandXMLOptions)value;
            }
        }

        /// <summary>
        /// Values used by ExportDTM; m_BatchJob is set only by
        /// SetProviderSpecificPropertiesForBatchProcessing and is never reset here, so after one
        /// batch call later exports ignore m_settings.
        /// </summary>
        private String m_ProjectName = String.Empty;
        private String m_ProjectDescription = String.Empty;
        private LandXMLOptions m_Option;
        private bool m_BatchJob;

        public override void SetProviderSpecificPropertiesForBatchProcessing(IDictionary<String, String> dictionary)
        {
            m_BatchJob = true;
            string value;

            // A missing PROJNAME or PROJDESCRIPTION key keeps whatever value the field already
            // held.
            if (dictionary.TryGetValue("PROJNAME", out value))
                m_ProjectName = value;

            if (dictionary.TryGetValue("PROJDESCRIPTION", out value))
                m_ProjectDescription = value;

            // A missing OPTION key resets the option to Both, but a present key with any other
            // text, such as "both" in lowercase, leaves the previous option unchanged.
            if (dictionary.TryGetValue("OPTION", out value))
            {
                switch (value)
                {
                    case "BOTH":
                        m_Option = LandXMLOptions.Both;
                        break;
                    case "TRIANGLES":
                        m_Option = LandXMLOptions.Triangles;
                        break;
                    case "FEATURES":
                        m_Option = LandXMLOptions.Features;
                        break;
                }
            }
            else
                m_Option = LandXMLOptions.Both;
        }

        /// <see cref="DTMImportExportProvider.ExportDTM(DTM, string, string, bool, FileUnit, FileUnit)."/>
        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceFileUnit)
        {
            // Interactive exports start from Both so that an option left by an earlier export does
            // not carry over when no settings exist.
            if (!m_BatchJob)
                m_Option = LandXMLOptions.Both;

            if (m_settings != null && !m_BatchJob)
            {
                IECPropertyValue settingsValue;

                settingsValue = m_settings.GetPropertyValue(PROP_LandXMLExport_ProjectName);
                // Empty strings in the settings do not overwrite, so a name from an earlier export
                // or batch call stays in use.
                if (settingsValue != null && !String.IsNullOrEmpty(settingsValue.StringValue))
                {
                    m_ProjectName = settingsValue.StringValue;
                }

                settingsValue = m_settings.GetPropertyValue(PROP_LandXMLExport_ProjectDescription);
                if (settingsValue != null && !String.IsNullOrEmpty(settingsValue.StringValue))
                {
                    m_ProjectDescription = settingsValue.StringValue;
                }

                settingsValue = m_settings.GetPropertyValue(PROP_LandXMLExport_ExportOptions);
                if (settingsValue != null)
                {
                    // Applied whenever the property value exists, by direct cast; for example 1,
                    // listed as ExportFeaturesOnly, becomes LandXMLOptions value 1.
                    m_Option = (LandXMLOptions)settingsValue.IntValue;
                }
            }

            var exporter = LandXMLExporter.Create();

            exporter.ApplicationName = Resx.ProductNames_ProductName;
            exporter.Version = Resx.ProductVersion;

            exporter.ProjectName = m_ProjectName;
            exporter.ProjectDescription = m_ProjectDescription;
            exporter.FileUnit = FileUnit;
            exporter.Options = m_Option;

            // Feature names are looked up through GetFeatureInfo only when SetExportFeatureNames
            // supplied some.
            if (m_featureMap != null)
            {
                exporter.Callback = this;
            }

            // The terrain is converted from the source unit to the target FileUnit before writing,
            // and only this one surface goes into the file.
            DTM convertedDTM = DTMImportExportProvider.GetConvertedDTM(exportedDtm, sourceFileUnit, FileUnit);
            exporter.CreateXML(fileName, new List<NamedTerrain>() { new NamedTerrain(convertedDTM, surfaceName) });

            // Clears the names so they apply only to this export; the next export needs a fresh
            // SetExportFeatureNames call.
            m_featureMap = null;
        }

        /// <see cref="DTMImportExportProvider.ExportSupportsFeatureNames"/>.
        public override bool ExportSupportsFeatureNames
        {
            get
            {
                return true;
            }
        }

        /// <see cref="DTMImportExportProvider.SetExportFeatureNames"/>.
        public override void SetExportFeatureNames(IEnumerable<DTMExportFeatureInfo> featureInfo)
        {
            // A null sequence clears the map; a non-null one merges into any existing map, with a
            // later entry for the same feature id replacing an earlier one. An empty sequence
            // leaves the map as it was.
            if (featureInfo != null)
            {
                foreach (var info in featureInfo)
                {
                    if (m_featureMap == null)
                    {
                        m_featureMap = new Dictionary<DTMFeatureId, DTMExportFeatureInfo>();
                    }
                    m_featureMap[DTMFeatureId.FromId(info.DTMFeatureID)] = info;
                }
            }
            else
            {
                m_featureMap = null;
            }
        }

        //------------------------- IImporterCallback -------------------------

        bool IImporterCallback.StartTerrain(String name, String description)
        {
            return true;
        }

        /// <summary>
        /// Forwards each imported feature with its id, definition, name, description, type as an
        /// integer and the point count; dtmAttribute is not passed on.
        /// </summary>
        void IImporterCallback.AddFeature(DTMFeatureId featureID, string dtmAttribute, string featureDefinition, string name, string description, DTMFeatureType type, DPoint3d[] points)
        {
            if (FeatureCallback != null)
                FeatureCallback(featureID.Id, featureDefinition, name, description, (int)type, points, points.Length);
        }

        bool IImporterCallback.EndTerrain(string name, DTM dtm)
        {
            return true;
        }

        //------------------------- IFeatureInfoCallback -------------------------

        void IFeatureInfoCallback.EndTerrain()
        {
        }

        /// <summary>
        /// When the feature id is in the map, the name and style come from the supplied info and
        /// the description is set to null, and true is returned; otherwise the ref arguments are
        /// left untouched and false is returned.
        /// </summary>
        bool IFeatureInfoCallback.GetFeatureInfo(ref string name, ref string description, ref string featureStyle, DTMFeatureType type, DTMFeatureId id, long userTag)
        {
            DTMExportFeatureInfo info;
            if (m_featureMap != null && m_featureMap.TryGetValue(id, out info))
            {
                name = info.FeatureName;
                featureStyle = info.FeatureDefinition;
                description = null;
                return true;
            }
            return false;
        }

        void IFeatureInfoCallback.StartTerrain(NamedTerrain terrain)
        {
        }

        /// <summary>
        /// Numbering matches the import pane choices in ECLandXMLImportPropertyProvider: 1
        /// SourceAndDefinition is Both, 2 Definition is Triangles, 3 SourceData is Features, and
        /// ImportDTM maps these by name onto LandXMLOptions.
        /// </summary>
        internal enum LandXMLDTMOptions
        {
            Both = 1,
            Triangles = 2,
            Features = 3
        }

        //--------------------------- ECLandXMLImportProperty ------------------------

        public class ECLandXMLImportPropertyProvider
        {
            private enum PropertyIndex
            {
                ImportOptions = 1
            }

            /// <summary>
            /// Built on first access to Instance and then shared by every provider, since the
            /// delegates take the provider from the instance data rather than from the class.
            /// </summary>
            private static LightweightClass s_classInstance;

            public static LightweightClass Instance
            {
                get
                {
                    if (s_classInstance == null)
                    {
                        s_classInstance = GetClass();
                    }

                    return s_classInstance;
                }
            }

            private static LightweightClass GetClass()
            {
                Assembly thisAssembly = Assembly.GetExecutingAssembly();
                System.Resources.ResourceManager resourceManager = new System.Resources.ResourceManager("Bentley.RalmeNo.TerrainModel.ImportExport.LocalizableStrings", thisAssembly);
                LightweightClass lwClass = new LightweightClass("LandXMLOptionsClass");
                LightweightInt32Type.SetDelegate setInt32Delegate = new LightweightInt32Type.SetDelegate(SetInt32DelegateHandler);
                LightweightInt32Type int32Type = new LightweightInt32Type(GetInt32DelegateHandler, setInt32Delegate);

                // One integer property whose get and set go straight to the provider's
                // ImportOptions through the handlers below.
                IECProperty newProp = new LightweightProperty("LandXML_BuildTerrainFrom", int32Type, PropertyIndex.ImportOptions);
                newProp.DisplayLabel = StringLocalizer.Instance.GetLocalizedString("BuildTerrainFrom");
                Bentley.ECObjects.UI.ECPropertyPane.SetStandardIntValues(newProp, true, new string[] { StringLocalizer.Instance.GetLocalizedString("SourceAndDefinition"), StringLocalizer.Instance.GetLocalizedString("Definition"), StringLocalizer.Instance.GetLocalizedString("SourceData") }, new int[] { 1, 2, 3 });

                String categoryLabel = StringLocalizer.Instance.GetLocalizedString("LandXML_Categorgy");
                var category = Bentley.ECObjects.UI.ECPropertyPane.CreateCategory("LandXML_Categorgy", categoryLabel, categoryLabel, 299990, false);
                Bentley.ECObjects.UI.ECPropertyPane.SetCategory(newProp, category);

                newProp.ExtendedDataValueSetter.Add("ImportExportDontPersist", true);
                lwClass.Add(newProp);

                return lwClass;
            }

            private static void SetInt32DelegateHandler(object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, Int32 value)
            {
                // instanceData is the provider itself, because GetFilterProperties creates the
                // instance with this; other data or indexes are ignored.
                LandXMLDTMImportExportProvider provider = instanceData as LandXMLDTMImportExportProvider;
                if (provider != null && (PropertyIndex)propertyData == PropertyIndex.ImportOptions)
                {
                    provider.ImportOptions = (LandXMLDTMImportExportProvider.LandXMLDTMOptions)value;
                }
            }

            private static int GetInt32DelegateHandler(object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
                // Returns 0 when the instance data is not a provider or the index does not match.
                LandXMLDTMImportExportProvider provider = instanceData as LandXMLDTMImportExportProvider;
                if (provider != null && (PropertyIndex)propertyData == PropertyIndex.ImportOptions)
                {
                    return (int)provider.ImportOptions;
                }
                return 0;
            }
        }

        /// <see cref="DTMImportExportProvider.GetFilterProperties(string)"/>.
        public override IECInstance GetFilterProperties(string fileName)
        {
            // Binds the shared class to this provider, so editing the returned instance changes
            // this provider's ImportOptions.
            return ECLandXMLImportPropertyProvider.Instance.CreateInstance(this);
        }

        /// <summary>
        /// Description that also carries the data state found by Initialize and the HasBoth flag.
        /// </summary>
        internal class LandXMLDTMImportExportDescription : DTMImportExportDescription
        {
            public LandXMLDTMImportExportDescription(string name, string fileName, DTMImportExportProvider provider, DTMDataState dataState, bool hasBoth) : base(name, fileName, provider)
            {
                m_dataState = dataState;
                m_hasBoth = hasBoth;
            }

            /// <summary>
            /// The initializer is always replaced by the constructor argument, since the
            /// constructor is the only way to build this type.
            /// </summary>
            private DTMDataState m_dataState = DTMDataState.SourceData;

            public override DTMDataState DataState { get { return m_dataState; } }

            private bool m_hasBoth;
            public bool HasBoth { get { return m_hasBoth; } }
        }
    }
}
