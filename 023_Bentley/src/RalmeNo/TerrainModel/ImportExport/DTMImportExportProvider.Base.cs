using System;
using System.Collections.Generic;
using Bentley.RalmeNo;
using Bentley.RalmeNo.TerrainModel;
using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;
using System.IO;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;
using Bentley.GeoCoordinatesNET;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    #region "Triangulation Settings"
    /// <summary>
    /// Represents settings used during import
    /// </summary>
    public class DTMImportExportTriangulationSettings
    {
        /// <summary>
        /// The point and line tolerances are both 0.0001 by default, and the shown code never
        /// checks or clamps any of the four values.
        /// </summary>
        private double m_pointTolerance = 0.0001;
        private double m_lineTolerance = 0.0001;
        /// <summary>
        /// By default no edge triangles are removed, so the maximum side length has no effect
        /// unless a caller picks another edge option.
        /// </summary>
        private DTMEdgeOption m_edgeOption = DTMEdgeOption.NoRemove;
        /// <summary>
        /// The default maximum side length of 100.0 carries no unit here, so it is read in whatever
        /// units the caller triangulates in.
        /// </summary>
        private double m_maxSideLength = 100.0;

        /// <summary>
        /// Constructs the settings with default values
        /// </summary>
        public DTMImportExportTriangulationSettings()
        {
        }

        /// <summary>
        ///  Constructor to initialize
        /// </summary>
        /// <param name="pointTolerance"></param>
        /// <param name="lineTolerance"></param>
        /// <param name="edgeOption"></param>
        /// <param name="maxSideLength"></param>
        public DTMImportExportTriangulationSettings(double pointTolerance, double lineTolerance, DTMEdgeOption edgeOption, double maxSideLength)
        {
            // The values are stored as given, with no range check, so zero or negative tolerances
            // reach the triangulation unchanged.
            m_pointTolerance = pointTolerance;
            m_lineTolerance = lineTolerance;
            m_edgeOption = edgeOption;
            m_maxSideLength = maxSideLength;
        }

        /// <summary>
        /// Point Tolerance
        /// </summary>
        public double PointTolerance
        {
            get { return m_pointTolerance; }
            set { m_pointTolerance = value; }
        }

        /// <summary>
        /// Line Tolerance
        /// </summary>
        public double LineTolerance
        {
            get { return m_lineTolerance; }
            set { m_lineTolerance = value; }
        }

        /// <summary>
        /// Edge Behaviors
        /// </summary>
        public DTMEdgeOption EdgeOption
        {
            get { return m_edgeOption; }
            set { m_edgeOption = value; }
        }

        /// <summary>
        /// Max Side Length
        /// </summary>
        public double MaxSideLength
        {
            get { return m_maxSideLength; }
            set { m_maxSideLength = value; }
        }
    }
    #endregion



    /// <summary>
    /// This is the base class that must be subclassed to provide import and export services for a terrain model file format.\n  
    /// This class, and all registered providers must be stateless. A single instance of each provider will created and shared by all threads using this mechanism.
    /// </summary>  
    public abstract class DTMImportExportProvider
    {
        #region "Private Fields"
        /// <summary>
        /// Name, description and filter are fixed at construction and have no setters, so a shared
        /// instance keeps them for its whole life.
        /// </summary>
        private string m_name;
        private string m_description;
        private string m_fileFilter;
        /// <summary>
        /// This delegate and the provider data are per-instance state, so a provider shared across
        /// threads will see the value last set by any caller.
        /// </summary>
        private DTMImportExportFeatureDelegate m_featureCallback;
        #endregion

        #region "Constructor"
        /// <summary>
        /// Constructs the object with  name, description, and a file name filter. Use semicolons to separate multiple filters.
        /// </summary>
        protected DTMImportExportProvider(string name, string description, string fileFilter)
        {
            m_name = name;
            m_description = description;
            m_fileFilter = fileFilter;
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Gets the display name of the Format import/export provider
        /// </summary>
        /// <value>A string of the display name.</value>
        public string Name
        {
            get
            {
                return m_name;
            }
        }

        /// <summary>
        /// Gets a description of the format import/export provider. This is shown in the 'Load As' dropsown of the QA Tools GUI.
        /// </summary>
        /// <value>A string of the description.</value>
        public string Description
        {
            get
            {
                return m_description;
            }
        }

        /// <summary>
        /// Gets the file filter (e.g. "*.txt;*.mjs") for this format.
        /// </summary>
        /// <value>A string of the filter for the format.</value>
        public string FileFilter
        {
            get { return m_fileFilter; }
        }

        /// <summary>
        /// Gets whether this format supports import
        /// </summary>
        public virtual bool CanImport { get { return false; } }
        /// <summary>
        /// Gets whether this format supports export
        /// </summary>
        public virtual bool CanExport { get { return false; } }

        /// <summary>
        /// Gets whether this format supports point masking
        /// </summary>
        public virtual bool CanApplyPointFiltering { get { return true; } }

        /// <summary>
        /// Gets whether this format supports dtm masking
        /// </summary>
        public virtual bool ShowMasking { get { return false; } }

        /// <summary>
        /// Abstract method for importing a DTM from the specified source file. This method must be overriden for each file format class.
        /// </summary>
        /// <param name="description">The description of the DTM to import</param>
        /// <returns>A DTM populated with the imported data</returns>
        public abstract DTM ImportDTM(DTMImportExportDescription description);

        /// <summary>
        /// The default is an empty string rather than null, so a provider that never sets it can
        /// read it without a null check.
        /// </summary>
        private string m_providerData = "";
        /// <summary>
        /// Use this to pass provider-specific format data during import/export processing to customize the formatting process.\n  For example, with the ISFT-2 and AEC-10 formats, it is not possible to\n accurately determine the format version by examining the file itself.  This\n allows the calling application to indicate what version of the format the\n file uses.
        /// </summary>
        public virtual string ProviderData
        {
            get { return m_providerData; }
            set { m_providerData = value; }
        }

        /// <summary>
        /// Set this to true of the export provider supports feature name specification
        /// </summary>
        public virtual bool ExportSupportsFeatureNames { get { return false; } }

        /// <summary>
        /// Gets whether this provider supports getting feature information and setting of names for imported features
        /// </summary>
        public virtual bool CanProvideFeatureCallback { get { return false; } }
        /// <summary>
        /// Returns the current delegate
        /// </summary>
        virtual public DTMImportExportFeatureDelegate FeatureCallback { get { return m_featureCallback; } }
        /// <summary>
        /// Sets the current delegate
        /// </summary>
        public virtual void SetFeatureCallback(DTMImportExportFeatureDelegate function)
        {
            // Passing null clears the callback, and the getter then returns null.
            m_featureCallback = function;
        }

        /// <summary>
        /// Called to ensure that provider properties are set to their default values.
        /// </summary>
        public virtual void SetExportPropertyDefaults(bool useQAToolsDefaults)
        {
            // do nothing, format provider does not support this
        }

        /// <summary>
        /// Called to check if a file name prompt is required at the begining of export workflow
        /// </summary>
        /// <returns>Boolean informing if a file name prompt is required</returns>
        public virtual bool IsFileNamePromptRequired()
        {
            return true;
        }
        /// <summary>
        /// Sets the properties of provider needed for bacth processing
        /// </summary>
        /// <param name="dictionary">dictionary of the provider properties. Provider properties and values shoud be added into this dictionary</param>
        public virtual void SetProviderSpecificPropertiesForBatchProcessing(IDictionary<string,string> dictionary)
        {
            // do nothing, format provider does not support this
        }
        
        /// <summary>
        /// Get value that indicates whether output is always in meters
        /// </summary>
        public virtual bool OutputAlwaysIsMeters
        {
            get { return false; }
        }
        
        /// <summary>
        /// To get the unit of the physical file
        /// </summary>
        /// <param name="fileName">The file</param>
        /// <returns> Unit of the DTM</returns>
        public virtual FileUnit GetFileUnit(string fileName)
        {
            return FileUnit.None;
        }

        /// <summary>
        /// To get the GCS of the physical file
        /// </summary>
        /// <param name="fileName">The file</param>
        /// <returns> GCS of the file</returns>
        public virtual BaseGCS GetFileGCS(string fileName)
        {
            return null;
        }

        /// <summary>
        /// Structure to hold the units and valid text based on which units can be selected for import.
        /// </summary>        
        public class ValidUnitsForImport
        {
            /// <summary>
            /// The text for valid units.
            /// </summary>
            public string[] ValidUnitText;
            /// <summary>
            /// An array of valid units.
            /// </summary>
            public FileUnit[] ValidUnits;
            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="FileUnit">File units.</param>
            /// <param name="unitText">Array of strings corresponding to units.</param>
            public ValidUnitsForImport(FileUnit[] FileUnit, string[] unitText)
            {
                ValidUnits = FileUnit;
                ValidUnitText = unitText;
            }
        }

        /// <summary>
        ///  Returns list of units supported by the TM during Import and are sorted for display from each format provider.
        /// </summary>
        /// <returns>An array of the the available units and the array of display text.</returns>
        public virtual ValidUnitsForImport GetValidFileUnits(string fileName)
        {
            // The order of this array is the display order, and entry i lines up with the text at
            // index i in the returned pair.
            FileUnit[] fileunitCodes = new FileUnit[]
            {
                FileUnit.None,
                FileUnit.Millimeters,
                FileUnit.Centimeters,
                FileUnit.Meters,
                FileUnit.Kilometers,
                FileUnit.Inches,
                FileUnit.Feet,
                FileUnit.SurveyFeet,
                FileUnit.Miles,
            };
            // The text array is built from the units array, so both always have the same length.
            string[] values = new string[fileunitCodes.Length];
            for (int i = 0; i < values.Length; i++)
            {
                values[i] = GetUnitDescription(fileunitCodes[i]);
            }

            // Instantiate the structure and return it. 
            return new ValidUnitsForImport(fileunitCodes, values);
        }

        /// <summary>
        /// Returns the units text.
        /// </summary>
        /// <param name="unit"></param>
        /// <returns></returns>
        public string GetUnitDescription(FileUnit unit)
        {
            // None and any value not listed both map to "Unknown", so this method never returns
            // null.
            switch (unit)
            {
                case FileUnit.None:
                    return "Unknown";
                case FileUnit.Millimeters:
                    return "Millimeters";
                case FileUnit.Centimeters:
                    return "Centimeters";
                case FileUnit.Meters:
                    return "Meters";
                case FileUnit.Kilometers:
                    return "Kilometers";
                case FileUnit.Inches:
                    return "Inches";
                case FileUnit.Feet:
                    return "Feet";
                case FileUnit.SurveyFeet:
                    return "SurveyFeet";
                case FileUnit.Miles:
                    return "Miles";
                default:
                    return "Unknown";
            }

        }

        /// <summary>
        /// Useful for defaulting to a certain type of units if the user is not expected to choose.
        /// </summary>
        /// <returns></returns>
        public virtual FileUnit GetFileUnitForExport()
        {
            return FileUnit.None;
        }

        /// <summary>
        /// Checks the validity of the file.
        /// </summary>
        /// <param name="filename">Name of the file.</param>
        /// <returns></returns>
        public virtual bool IsFileSupported(string filename)
        {
            // The base check looks only at the file extension and never opens the file.
            return IsFileSupportedInternal(filename);
        }

        /// <summary>
        /// Checks if a file is supported.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <returns></returns>
        public virtual bool IsFileSupportedForExport(string fileName)
        {
            return IsFileSupportedInternal(fileName);
        }

        private bool IsFileSupportedInternal(string fileName)
        {
            // Path.GetExtension returns an empty string when there is no extension, so such a name
            // matches only a filter that also has no extension.
            string ext = Path.GetExtension(fileName);
            // Filters are split on ';', so "*.txt;*.mjs" gives two entries and each is compared by
            // its extension only.
            string[] fileFilters = this.FileFilter.Split(';');

            foreach (string filter in fileFilters)
            {
                // The match ignores case, so "A.TIF" matches "*.tif". A filter such as "*catd.ddf"
                // reduces to ".ddf", so any .ddf file passes here.
                if (ext.Equals(Path.GetExtension(filter), StringComparison.InvariantCultureIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns a list of all available DTM names in the specified file
        /// </summary>
        /// <param name="filename">File to check</param>
        /// <returns>A list of all DTM descriptors in the file.  Can be null if none are found, or if the file is not supported in the first place</returns>
        public virtual IEnumerable<DTMImportExportDescription> GetDTMNames(string filename)
        {
            // This returns null rather than an empty list for files that are not supported, so
            // callers have to check for null.
            if (false == IsFileSupported(filename))
                return null;
            // A supported file gives exactly one description, named after the file without its
            // extension.
            return new List<DTMImportExportDescription>
            {
                new DTMImportExportDescription(Path.GetFileNameWithoutExtension(filename), filename, this)
            };
        }

        /// <summary>
        /// Lets the user choose the DTM or DTMs they want to load for the specified file
        /// </summary>
        /// <param name="filename">The file containing the data</param>
        /// <param name="DTMName">A specific dtm to import. The format provider can use this specific request to qualify the returned list of DTMs. For example, if the request is for "sub_01" a surface set provider can return only the surface names such as "sub_01_source", "sub_01_target"</param>
        /// <returns>The list of DTMImportExportDescriptors which should be used to load the desired DTMs</returns>
        public virtual IEnumerable<DTMImportExportDescription> SetDTMNames(string filename, string DTMName)
        {
            // This method does no support check, and it passes DTMName through unchanged, even if
            // that is null.
            return new List<DTMImportExportDescription>
            {
                new DTMImportExportDescription(DTMName, filename, this)
            };
        }

        /// <summary>
        /// Called on an export provider to export a surface to the specified file-format
        /// </summary>
        /// <param name="exportedDtm">The DTM to export</param>
        /// <param name="fileName">The name of the file to export into. This should include the full path as well as the filename</param>
        /// <param name="surfaceName">The name of the DTM being exported. This name shall embed within the written file.</param>
        /// <param name="isMetric">True if the source DTM is in Metric units. Outputs in English units if false, Metric units if true</param>
        /// <param name="FileUnit">The required unit for the exported DTM. Outputs in required units</param>
        public virtual void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit)
        {
            // Source units default to meters, so the scale factor comes only from the requested
            // output unit.
            ExportDTM(exportedDtm, fileName, surfaceName, isMetric, FileUnit, FileUnit.Meters);
        }

        /// <summary>
        /// Exports a DTM to a file specifying the intial units
        /// </summary>
        /// <param name="exportedDtm">The dtm to export</param>
        /// <param name="fileName">The file name</param>
        /// <param name="surfaceName">The surface name</param>
        /// <param name="isMetric">If analysis is in metric units</param>
        /// <param name="FileUnit">The output file units</param>
        /// <param name="sourceUnit">The initial units</param>
        public abstract void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit);

        /// <summary>
        /// Get the properties associated with displaying them in the calling applications property pane.
        /// </summary>
        /// <returns></returns>
        public virtual IECInstance GetFilterProperties(string fileName)
        {
            return null;
        }

        /// <summary>
        /// Returns the export properties of the specified file format.
        /// </summary>
        /// <param name="fileName">The file-name of the file. Used by some provider implementations to show a pre-filled value in the property pane.</param>
        /// <returns></returns>
        public virtual IECInstance GetExportProperties(string fileName)
        {
            return null;
        }

        /// <summary>
        /// Provide a hook for the export options to allow the provider to filter the properties which are visible to the user.
        /// </summary>
        /// <param name="property"></param>
        /// <returns>Return a value indicating whether the property should be included in the GUI or not.</returns>
        public virtual PresentationFilterReturnValue FilterExportProperties(IECPropertyValue property)
        {
            return PresentationFilterReturnValue.Include;
        }

        /// <summary>
        /// Provides a hook to validate any export properties after the GUI
        /// has completed.
        /// Throw an exception if there are any problems encountered during Validation.
        /// </summary>
        /// <param name="prop"></param>
        public virtual void ValidateExportProperties(IECPropertyValue prop)
        {
            
        }

        /// <summary>
        /// Gets provider-specific triangulation settings (such as the geometry tolerance values that work with the file format being analyzed).
        /// </summary>
        /// <returns>The triangulation settings that the provider would like the calling application to use for the DTM.</returns>
        public virtual DTMImportExportTriangulationSettings GetTriangulationSettings()
        {
            return new DTMImportExportTriangulationSettings();
        }
        /// <summary>
        /// Passes information on the features to export to the provider.
        /// </summary>
        public virtual void SetExportFeatureNames(IEnumerable<DTMExportFeatureInfo> featureInfo)
        {
        }

        /// <summary>
        /// Called by the calling application after it has completed importing DTM points from the file.
        /// </summary>
        public virtual void EndImport()
        {
        }

        /// <summary>
        /// Returns the factor that scales the given unit to meters.
        /// </summary>
        public static double GetScaleFactorToMeters(FileUnit unitCode)
        {
            // Meters, None and any unlisted unit all give 1.0, so an unknown unit leaves values
            // unscaled.
            double scale = 1.0; /* Unknown - default to none */
            switch (unitCode)
            {
                case FileUnit.Millimeters: scale = 1.0e-3; break;
                case FileUnit.Centimeters: scale = 1.0e-2; break;
                case FileUnit.Kilometers: scale = 1.0e+3; break;
                case FileUnit.Inches: scale = .0254; break;
                case FileUnit.Feet: scale = .3048; break;
                // US survey foot is 1200/3937 m. For example, 1000 ft is about 304.8006 m, against
                // 304.8 m for the international foot.
                case FileUnit.SurveyFeet: scale = .304800609601219; break;
                case FileUnit.Miles: scale = 1609.344; break;
            }
            return scale;
        }
        /// <summary>
        /// Returns the factor that scales meters to the given unit.
        /// </summary>
        public static double GetScaleFactorFromMeters(FileUnit unitCode)
        {
            double toMeters = GetScaleFactorToMeters(unitCode);
            // The zero guard never fires with the table above, because every unit maps to a
            // nonzero factor.
            return (toMeters == 0) ? 0 : 1.0 / toMeters;
        }

        /// <summary>
        /// Returns the DTM scaled from the source units to the output units.
        /// </summary>
        public static DTM GetConvertedDTM(DTM dtm, FileUnit sourceUnits, FileUnit outputUnits)
        {
            // When the units match, the same DTM instance comes back rather than a copy.
            if (sourceUnits == outputUnits)
                return dtm;

            double toMeters = GetScaleFactorToMeters(sourceUnits);
            double fromMeters = GetScaleFactorFromMeters(outputUnits);
            // This is a uniform scale about the origin, so x, y and z are all scaled. For example,
            // Feet to Meters gives 0.3048 × 1 = 0.3048, and Feet to Inches gives 0.3048 ×
            // (1/0.0254) = 12.
            return CivilDTM.GetTransformedDTM(dtm, DTransform3d.FromUniformScaleAndFixedPoint(DPoint3d.Zero, toMeters * fromMeters));
        }
        #endregion
    }
}
