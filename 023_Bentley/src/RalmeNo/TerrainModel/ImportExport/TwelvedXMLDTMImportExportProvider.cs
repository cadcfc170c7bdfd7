/*
 * Lets 12dXML files be listed and imported as terrain models through the shared provider base
 * class. Initialize scans a file with TwelvedXMLImporter and caches one description per terrain,
 * along with the file's unit and coordinate system, until the file name or last write time
 * changes. GetFileUnit, GetFileGCS and GetValidFileUnits report those cached values, so they
 * describe the last scanned file whatever name they are given. ImportDTM opens a new importer,
 * applies the import option and forwards features to FeatureCallback when one is set. CanExport
 * reports false.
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
    internal class TwelvedXMLDTMImportExportProvider : DTMImportExportProvider, IImporterCallback, IFeatureInfoCallback
        {
        /// <summary>
        /// Exposes the option that ImportDTM maps onto the importer. This class only ever sets the
        /// field's initial value, Both.
        /// </summary>
        internal TwelvedXMLDTMOptions ImportOptions
            {
            get
                {
                return m_importOptions;
                }
            }

        /// <summary>
        /// Values start at 1. ImportDTM translates each value into the matching TwelvedXMLOptions
        /// member.
        /// </summary>
        internal enum TwelvedXMLDTMOptions
            { 
            Both = 1, Triangles = 2, Features = 3
            };
            
        /// <summary>
        /// Unit and coordinate system from the last scan of an existing file; m_gcs is null before
        /// any scan.
        /// </summary>
        FileUnit m_subUnit;
        Bentley.GeoCoordinatesNET.BaseGCS m_gcs;

        TwelvedXMLDTMOptions m_importOptions = TwelvedXMLDTMOptions.Both;
        List<DTMImportExportDescription> m_descriptions;
        string m_filename;
        DateTime m_fileTime;

        enum PropertyIndex
            {
            ProjectName = 1,
            ProjectDescription = 2,
            ExportOptions = 3
            };

        /// <summary>
        /// Stores the description for the 12DXML DTM import.
        /// </summary>
        internal class TwelvedXMLDTMImportExportDescription : DTMImportExportDescription
            {
            DTMDataState m_dataState = DTMDataState.SourceData;
            /// <summary>
            /// Comes from the constructor argument, and Initialize passes true for every terrain.
            /// </summary>
            bool m_hasBoth;

            public TwelvedXMLDTMImportExportDescription (string name, string fileName, DTMImportExportProvider provider, DTMDataState dataState, bool hasBoth)
                : base(name, fileName, provider)
                {
                m_dataState = dataState;
                m_hasBoth = hasBoth;
                }

            public override DTMDataState DataState
                {
                get
                    {
                    return m_dataState;
                    }
                }

            public bool HasBoth
                {
                get { return m_hasBoth; }
                }
            }

        public TwelvedXMLDTMImportExportProvider()
            : base ("12dXML", "12dXML", "*.12dxml")
            {
            }

        public override FileUnit GetFileUnit(string fileName)
            {
            // fileName is not consulted; the value comes from the last Initialize.
            return m_subUnit;
            }
            
        public override Bentley.GeoCoordinatesNET.BaseGCS GetFileGCS(string fileName)
            {
            return m_gcs;
            }

        public override DTMImportExportProvider.ValidUnitsForImport GetValidFileUnits(string fileName)
            {
            FileUnit subUnit = GetFileUnit(fileName);

            // When the file names its unit, only that unit is offered; otherwise the base class
            // choices apply.
            if (subUnit != FileUnit.Unknown)
                {
                FileUnit[] validUnits = new FileUnit[1] { subUnit };
                string[] validDescription = new string[] { GetUnitDescription(subUnit) };

                return new ValidUnitsForImport(validUnits, validDescription);
                }

            return base.GetValidFileUnits(fileName);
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
                return false;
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
        /// Returns true if the file is a XML file and and can be imported by this provider.
        /// </summary>
        public override bool IsFileSupported(string filename)
            {
            // Names with the PW_WORKDIR prefix are refused before any file access, and the base
            // check runs before the scan.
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
            // the base check or the scan failed.
            if (!base.IsFileSupported(filename))
                return null;

            if (!Initialize(filename))
                return null;

            return m_descriptions;
            }

        /// <summary>
        /// Uses the same name and last-write-time cache as the MX provider. Returns false for a
        /// missing file or a file with no terrains.
        /// </summary>
        private bool Initialize (string filename)
            {
            // Cache hit: if the name is the same, the file exists and its write time is unchanged,
            // the cached answer is returned without rescanning.
            if (m_filename == filename)
                {
                if (!File.Exists(filename))
                    return false;
            
                if (m_fileTime == File.GetLastWriteTime (filename))
                    return m_descriptions.Count != 0;
                }

            // The fields are updated before the existence check, so a missing file leaves an empty
            // list cached under its name.
            m_fileTime = File.GetLastWriteTime(filename);
            m_filename = filename;
            m_descriptions = new List<DTMImportExportDescription>();

            if (!File.Exists(filename))
                return false;
            
            TwelvedXMLImporter importer = TwelvedXMLImporter.Create(filename);

            // A terrain with a definition is described as Triangulation, otherwise as SourceData.
            foreach (TerrainInfo info in importer.Terrains)
                {
                bool hasBoth = true;
                m_descriptions.Add(new TwelvedXMLDTMImportExportDescription(info.Name, filename, this, info.HasDefinition ? DTMImportExportDescription.DTMDataState.Triangulation : DTMImportExportDescription.DTMDataState.SourceData, hasBoth));
                }

            // Unit and GCS are read only after an existing file is scanned. A missing file returns
            // earlier and leaves the previous scan's values in place.
            m_subUnit = importer.FileUnit;
            m_gcs = importer.GCS;

            return m_descriptions.Count != 0;
            }

        /// <summary>
        /// Import the DTM for the given description.
        /// </summary>
        public override DTM ImportDTM(DTMImportExportDescription description)
            {
            // A new importer is opened for each import, independent of the Initialize cache.
            TwelvedXMLImporter importer = TwelvedXMLImporter.Create(description.Filename);
            if (importer == null)
                return null;

            // This object receives features only when FeatureCallback is set.
            if (FeatureCallback != null)
                importer.Callback = this;

            // Maps the internal option onto the importer's own enum.
            switch (m_importOptions)
                {
                case TwelvedXMLDTMOptions.Both:
                    importer.Options = TwelvedXMLOptions.Both;
                    break;

                case TwelvedXMLDTMOptions.Features:
                    importer.Options = TwelvedXMLOptions.Features;
                    break;

                case TwelvedXMLDTMOptions.Triangles:
                    importer.Options = TwelvedXMLOptions.Triangles;
                    break;
                    }

            return importer.ImportTerrain(description.Name).Terrain;
            }

        /// <summary>
        /// Export the DTM.
        /// </summary>
        /// <param name="exportedDtm">DTM to export</param>
        /// <param name="fileName">Output file full path.</param>
        /// <param name="surfaceName">Surface name to use.</param>
        /// <param name="isMetric">True if the project units are metric.</param>
        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceFileUnit)
            {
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

        #region IFeatureInfoCallback Members

        void IFeatureInfoCallback.EndTerrain()
            {
            }

        /// <summary>
        /// Returns false for every feature. The other two members of this interface do nothing.
        /// </summary>
        bool IFeatureInfoCallback.GetFeatureInfo(ref string name, ref string description, ref string featureStyle, DTMFeatureType type, DTMFeatureId id, long userTag)
            {
            return false;
            }

        void IFeatureInfoCallback.StartTerrain(NamedTerrain terrain)
            {
            }

        #endregion
    }
    }
