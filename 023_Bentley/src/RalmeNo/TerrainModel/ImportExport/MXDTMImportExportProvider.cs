/*
 * Lets MX .fil files be listed, imported and exported as terrain models through the shared
 * provider base class. Listing goes through Initialize, which scans the file with MXFilImporter
 * and caches one description per terrain until the file name or its last write time changes.
 * Import opens a fresh importer for the named terrain and, when a feature callback is set, routes
 * each feature through this object to that callback. Export settings live in an in-memory
 * MXSettings object wrapped as a lightweight ECInstance whose property getters and setters are the
 * delegates below. ExportDTM reads those settings only after GetExportProperties or
 * SetExportPropertyDefaults has built them; otherwise it uses fixed defaults.
 */
using System;
using System.IO;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.UI;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
    {
    class MXDTMImportExportProvider : DTMImportExportProvider, IImporterCallback
        {
        /// <summary>
        /// Descriptions from the last scan of m_filename. Initialize replaces this with a new list
        /// on every rescan, and GetDTMNames returns this same list object.
        /// </summary>
        private List<DTMImportExportDescription>    m_descriptions;
        private string  m_filename;
        /// <summary>
        /// Last write time seen at the last scan; a different value on the next call forces a
        /// rescan of the same name.
        /// </summary>
        private DateTime m_fileTime;
        /// <summary>
        /// Export settings instance built by GetExportProperties. It is null until then, and
        /// ExportDTM then falls back to its defaults.
        /// </summary>
        private IECInstance m_settings;
        private const string CLASS_MXExport = "CLASS_MXExport";
        /// <summary>
        /// These property names are also the access strings that ExportDTM reads and that
        /// ValidateExportProperties compares against.
        /// </summary>
        private const string PROP_MX_ModelName = "ModelName";
        private const string PROP_MX_StringName = "StringName";
        private const string PROP_MX_IsMetric = "IsMetric";
        private const string PROP_MX_AllowOverwrite = "AllowOverwrite";

        /// <summary>
        /// Passes "MX" twice and the *.fil mask to the base constructor.
        /// </summary>
        public MXDTMImportExportProvider()
            : base("MX", "MX", "*.fil")
            {
            }

        public override FileUnit GetFileUnit(string fileName)
            {
            // No unit is read from the file; Unknown is returned for every name.
            return FileUnit.Unknown;
            }
            
        public override DTMImportExportProvider.ValidUnitsForImport GetValidFileUnits(string fileName)
            {
            FileUnit subUnit = GetFileUnit(fileName);

            // GetFileUnit in this class always returns Unknown, so this branch is skipped and the
            // three-way choice below is offered unless a subclass overrides GetFileUnit.
            if (subUnit != FileUnit.Unknown)
                {
                FileUnit [] validUnits = new FileUnit [1] {subUnit};
                string [] validDescription = new string [] {GetUnitDescription (subUnit)};

                return new ValidUnitsForImport(validUnits, validDescription);
                }

            // Unknown, metre and US survey foot are offered, each paired with the description from
            // GetUnitDescription at the same index.
            FileUnit[] units = new FileUnit[] { FileUnit.Unknown, FileUnit.Meter, FileUnit.USsurveyFoot };
            string [] description = new string [units.Length];

            for (int i = 0; i < description.Length; i++)
                {
                description [i] = GetUnitDescription (units[i]);
                }

            return new ValidUnitsForImport(units, description);
            }

        /// <summary>
        /// Is capable of importing a file of this type
        /// </summary>
        public override bool CanImport
            {
            get
                {
                return true;
                }
            }

        /// <summary>
        /// Is capable of exporting a file of this type
        /// </summary>
        public override bool CanExport
            {
            get
                {
                return true;
                }
            }

        /// <summary>
        /// Is capable of dealing with a percentage of points in a surface when importing or exporting.
        /// </summary>
        public override bool CanApplyPointFiltering
            {
            get
                {
                return false;
                }
            }

        /// <summary>
        /// Is capable of providing feature information
        /// </summary>
        public override bool CanProvideFeatureCallback
            {
            get
                {
                return true;
                }
            }

        /// <summary>
        /// Returns true if the file is an MX file and can be imported by this provider.
        /// </summary>
        public override bool IsFileSupported(string filename)
            {
            // Names with the PW_WORKDIR prefix are refused before any file access, and the base
            // check runs before the scan in Initialize.
            if (    filename.StartsWith(DTMImportExportDescription.PW_WORKDIR) ||
                    !base.IsFileSupported (filename))
                return false;

            if (!Initialize(filename))
                return false;

            return true;
            }

        /// <summary>
        /// Returns the descriptions of all available DTMs from the specified file.
        /// </summary>
        public override IEnumerable<DTMImportExportDescription> GetDTMNames(string filename)
            {
            // Unlike IsFileSupported, this method makes no PW_WORKDIR test. A null result means
            // the base check or the scan failed, which differs from an empty sequence.
            if (!base.IsFileSupported (filename))
                return null;

            if (!Initialize(filename))
                return null;

            return m_descriptions;
            }

        /// <summary>
        /// Rescans only when the name or last write time changes. Returns false for a missing file or
        /// a file with no terrains.
        /// </summary>
        private bool Initialize (string filename)
            {
            // Cache hit: if the name is the same, the file still exists and its write time is
            // unchanged, the cached answer is returned without reopening the file. Example: two
            // IsFileSupported calls on an unchanged file scan it once.
            if (m_filename == filename)
                {
                if (!File.Exists(filename))
                    return false;

                if (m_fileTime == File.GetLastWriteTime (filename))
                    return m_descriptions.Count != 0;
                }

            // The fields are updated before the existence check. A missing file therefore leaves
            // an empty list cached under this name, and later calls return false until the file
            // appears.
            m_fileTime = File.GetLastWriteTime(filename);
            m_filename = filename;
            m_descriptions = new List<DTMImportExportDescription>();

            if (!File.Exists(filename))
                return false;

            MXFilImporter importer = MXFilImporter.Create(filename);
            // A null importer leaves the list empty, so the method returns false.
            if (importer != null)
                {
                foreach (TerrainInfo info in importer.Terrains)
                    {
                    // A terrain with a definition is described as Triangulation, otherwise as
                    // SourceData. The state is fixed in the description when it is created.
                    m_descriptions.Add(new MXDTMImportExportDescription(info.Name, filename, this, info.HasDefinition ? DTMImportExportDescription.DTMDataState.Triangulation : DTMImportExportDescription.DTMDataState.SourceData));
                    }
                }

            return m_descriptions.Count != 0;
            }

        /// <summary>
        /// Import the DTM for the given description.
        /// </summary>
        public override DTM ImportDTM(DTMImportExportDescription description)
            {
            // A new importer is opened for each import instead of reusing the Initialize scan.
            // This lets any description's file be imported even if another file was scanned since.
            MXFilImporter importer = MXFilImporter.Create(description.Filename);
            if (importer == null)
                return null;
            // The importer gets this object as its callback only when FeatureCallback is set;
            // otherwise features are not routed anywhere.
            if (FeatureCallback != null)
                importer.Callback = this;

            return importer.ImportTerrain(description.Name).Terrain;
            }

        #region IImporterCallback Members

        bool IImporterCallback.StartTerrain(string name, string description)
            {
            return true;
            }

        void IImporterCallback.AddFeature(DTMFeatureId featureID, string dtmAttribute, string featureDefinition, string name, string description, DTMFeatureType type, Bentley.GeometryNET.DPoint3d[] points)
            {
            // Forwards each feature with its numeric id, definition, name, description, its type
            // as an int, and the points with their count.
            if (FeatureCallback != null)
                FeatureCallback(featureID.Id, featureDefinition, name, description, (int)type, points, points.Length);
            }

        bool IImporterCallback.EndTerrain(string name, DTM dtm)
            {
            return true;
            }
        #endregion

        /// <summary>
        /// Backing store for the export ECInstance. The delegates below read and write these fields
        /// according to PropertyIndex.
        /// </summary>
        private class MXSettings
            {
            public string ModelName;
            public string StringName;
            public bool IsMetric;
            public bool AllowOverwrite;

            public MXSettings()
                {
                // Metric is the default, which matches ExportDTM's fallback when no settings
                // exist.
                IsMetric = true;
                }
            }

        /// <summary>
        /// Each value is given as the property data of a LightweightProperty and comes back as
        /// propertyData in the delegates; the cast in each switch relies on that.
        /// </summary>
        enum PropertyIndex
            {
            ModelName = 1,
            StringName = 2,
            IsMetric = 3,
            AllowOverwrite = 4
            };

        #region Export Support

        void SetBoolDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            MXSettings settings = instanceData as MXSettings;

            // instanceData is the MXSettings given to CreateInstance. Any other object makes the
            // set a no-op.
            if (settings == null)
                return;

            // Only the two boolean properties are handled; any other index is ignored.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsMetric:
                    settings.IsMetric = value;
                    break;

                case PropertyIndex.AllowOverwrite:
                    settings.AllowOverwrite = value;
                    break;
                }
            }

        bool GetBoolDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            MXSettings settings = instanceData as MXSettings;

            // Returns false for a foreign instance or for an index that is not boolean.
            if (settings == null)
                return false;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsMetric:
                    return settings.IsMetric;

                case PropertyIndex.AllowOverwrite:
                    return settings.AllowOverwrite;

                default:
                    return false;
                }
            }

        void SetStringDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
            {
            MXSettings settings = instanceData as MXSettings;

            if (settings == null)
                return;

            // Only ModelName and StringName are stored; other indexes are ignored.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ModelName:
                    settings.ModelName = value;
                    break;

                case PropertyIndex.StringName:
                    settings.StringName = value;
                    break;
                }
            }

        string GetStringDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            MXSettings settings = instanceData as MXSettings;

            // Returns null for a foreign instance or for an index that is not a string property.
            if (settings == null)
                return null;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ModelName:
                    return settings.ModelName;

                case PropertyIndex.StringName:
                    return settings.StringName;

                default:
                    return null;
                }
            }


        public override void SetExportPropertyDefaults(bool useQAToolsDefaults)
            {
            // Without QA defaults nothing changes. With them, the settings instance is created
            // only if none exists, so settings already built are left in place.
            if (!useQAToolsDefaults)
                return;

            if (m_settings == null)
                m_settings = GetExportProperties(string.Empty);
            }

        /// <summary>
        /// Returns the ECInstance that defines additional properties used to control the export
        /// </summary>
        public override IECInstance GetExportProperties(string fileName)
            {
            // Create a simple in memory lightweight class object that we can associate with an in-memory lightweight ECInstance
            ECSchema schema = new ECSchema("Bentley_Civil_MXExport", 1, 0, "bcx");
            // A fresh schema, class and MXSettings are built on every call. Each call therefore
            // resets the settings to defaults and replaces m_settings.
            LightweightClass exportClass = new LightweightClass(CLASS_MXExport);
            schema.AddClass (exportClass);

            // Both string properties share one type whose delegates dispatch on PropertyIndex; the
            // boolean type works the same way.
            LightweightStringType.ValueDelegate getStringDelegate = new LightweightStringType.ValueDelegate(GetStringDelegate);
            LightweightStringType.SetDelegate setStringDelegate = new LightweightStringType.SetDelegate(SetStringDelegate);
            LightweightStringType stringType = new LightweightStringType(getStringDelegate, setStringDelegate);

            LightweightBooleanType.ValueDelegate getBoolDelegate = new LightweightBooleanType.ValueDelegate(GetBoolDelegate);
            LightweightBooleanType.SetDelegate setBoolDelegate = new LightweightBooleanType.SetDelegate(SetBoolDelegate);
            LightweightBooleanType boolType = new LightweightBooleanType(getBoolDelegate, setBoolDelegate);

            // Create a category to hold properties
            string localizedCategoryLabel = StringLocalizer.Instance.GetLocalizedString ("ExportDTM");
            string localizedCategoryDescription = StringLocalizer.Instance.GetLocalizedString ("ExportDTMProperties");

            // The category uses priority 299995. The properties use lower values: 299960 for
            // ModelName and 299950 for the others.
            IECInstance category = ECPropertyPane.CreateCategory ("Properties", localizedCategoryLabel, localizedCategoryDescription, 299995, true);

            LightweightProperty li = new LightweightProperty(PROP_MX_ModelName, stringType, PropertyIndex.ModelName );
            ECPropertyPane.SetPriority((IECProperty)li, 299960);
            li.DisplayLabel = PROP_MX_ModelName;
            IECInstance extendedType = ECPropertyPane.CreateExtendedType (PROP_MX_ModelName);
            ECPropertyPane.SetExtendedType((IECProperty)li, extendedType);
            // Only the two string properties are flagged as requiring a reload.
            ECPropertyPane.SetRequiresReload ((IECProperty)li);
            ECPropertyPane.SetCategory (li, category);
            exportClass.Add(li);

            li = new LightweightProperty(PROP_MX_StringName, stringType, PropertyIndex.StringName);
            ECPropertyPane.SetPriority((IECProperty)li, 299950);
            li.DisplayLabel = PROP_MX_StringName;
            extendedType = ECPropertyPane.CreateExtendedType (PROP_MX_StringName);
            ECPropertyPane.SetExtendedType((IECProperty)li, extendedType);
            ECPropertyPane.SetRequiresReload ((IECProperty)li);
            ECPropertyPane.SetCategory (li, category);
            exportClass.Add(li);

            li = new LightweightProperty(PROP_MX_IsMetric, boolType, PropertyIndex.IsMetric);
            ECPropertyPane.SetPriority((IECProperty)li, 299950);
            // The display label differs from the property name, while ExportDTM reads the value by
            // the name IsMetric.
            li.DisplayLabel = "IsProjectMetric";
            ECPropertyPane.SetCategory (li, category);
            exportClass.Add(li);

            li = new LightweightProperty(PROP_MX_AllowOverwrite, boolType, PropertyIndex.AllowOverwrite);
            ECPropertyPane.SetPriority ((IECProperty)li, 299950);
            li.DisplayLabel = PROP_MX_AllowOverwrite;
            ECPropertyPane.SetCategory(li, category);
            exportClass.Add(li);

            // This MXSettings object becomes the instance data passed to every delegate.
            m_settings = exportClass.CreateInstance(new MXSettings());

            return m_settings;
            }

        /// <summary>
        /// Validate the Instance property.
        /// This function is only needed if you need to used validation approach.
        /// There is no need to implement this function if you used minimum and maximum validation approach.
        /// </summary>
        /// <param name="prop">The property that needs to be validated</param>
        /// <exception cref="ArgumentException">Throws ArgumentException if the property is not validated.</exception>
        public override void ValidateExportProperties(IECPropertyValue prop)
            {
            // Only StringName has a rule here: it must be exactly four characters. Example: "ABCD"
            // passes, while "ABC", empty or null throw ArgumentException. Every property then goes
            // through base validation.
            if( prop.AccessString == PROP_MX_StringName )
                {
                if( string.IsNullOrEmpty(prop.StringValue) || prop.StringValue.Length != 4 )
                    throw new System.ArgumentException("MXStringLengthError");
                }
            base.ValidateExportProperties(prop);
            }

        /// <summary>
        /// Export the DTM.
        /// </summary>
        /// <param name="exportedDtm">DTM to export</param>
        /// <param name="fileName">Output file full path.</param>
        /// <param name="surfaceName">Surface name to use.</param>
        /// <param name="isMetric">True if the project units are metric.</param>
        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit)
            {
            MXFilExporter exporter = MXFilExporter.Create();
            string modelName = null;
            string stringName = null;
            bool allowOverwrite = false;
            bool isMetricInternal = true;

            // With no settings instance, both names stay null, overwrite is off and the output is
            // metric.
            if (m_settings != null)
                {
                IECPropertyValue val = m_settings.GetPropertyValue (PROP_MX_ModelName);

                // An empty string is treated like a missing one and leaves the name null.
                if (val != null && !string.IsNullOrEmpty (val.StringValue))
                    modelName = val.StringValue;

                val = m_settings.GetPropertyValue(PROP_MX_StringName);

                if (val != null && !string.IsNullOrEmpty (val.StringValue))
                    stringName = val.StringValue;

                val = m_settings.GetPropertyValue(PROP_MX_AllowOverwrite);
                // Booleans are read through IntValue, so any nonzero value counts as true.
                if (val != null)
                    allowOverwrite = Convert.ToBoolean (val.IntValue);

                val = m_settings.GetPropertyValue(PROP_MX_IsMetric);
                if (val != null)
                    isMetricInternal = Convert.ToBoolean(val.IntValue);
                }

            // The terrain is converted from sourceUnit to metres when the IsMetric setting is
            // true, and to US survey feet otherwise.
            DTM dtmConverted = GetConvertedDTM (exportedDtm, sourceUnit, isMetricInternal ? FileUnit.Meter : FileUnit.USsurveyFoot);

            // The exported terrain name joins the model and string names with an underscore.
            // Example: model "DTM1" and string "ABCD" give "DTM1_ABCD"; if both are null the name
            // is "_".
            exporter.Export (fileName, modelName, stringName, new NamedTerrain(dtmConverted, modelName + "_" + stringName, string.Empty), allowOverwrite);
            }

        /// <summary>
        /// Exports the surface feature names. May not be supported by all providers.
        /// </summary>
        public override bool ExportSupportsFeatureNames
            {
            get
                {
                return false;
                }
            }

        /// <summary>
        /// The list is ignored, consistent with ExportSupportsFeatureNames returning false.
        /// </summary>
        public override void SetExportFeatureNames(IEnumerable<DTMExportFeatureInfo> featureInfo)
            {
            }

        #endregion

        /// <summary>
        /// Stores the description for the MX DTM import.
        /// </summary>
        internal class MXDTMImportExportDescription : DTMImportExportDescription
            {
            /// <summary>
            /// This class has its own state field, and the DataState override below reads it
            /// instead of the base field.
            /// </summary>
            DTMDataState m_dataState = DTMDataState.SourceData;

            public MXDTMImportExportDescription(string name, string fileName, DTMImportExportProvider provider, DTMDataState dataState)
                : base (name, fileName, provider)
                {
                m_dataState = dataState;
                }

            /// <summary>
            /// Reports the state passed to the constructor.
            /// </summary>
            public override DTMDataState DataState
                {
                get
                    {
                    return m_dataState;
                    }
                }
            }
        }
    }
