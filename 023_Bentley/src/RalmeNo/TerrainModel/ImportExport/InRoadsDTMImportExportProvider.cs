/*
 * Adapts several terrain file formats to the common DTMImportExportProvider contract. InRoads DTM
 * and GEOPAK TIN files can be read and written, while GEOPAK DAT, XYZ and LAS files are only read.
 * Each provider reports its support flags, lists the surfaces a file holds through GetDTMNames,
 * and builds a DTM in ImportDTM from the chosen description. The InRoads provider also serves as
 * the callback for the library's importer and exporter. On import it relays each feature to
 * FeatureCallback; on export it answers feature-name queries from a map that SetExportFeatureNames
 * must fill before ExportDTM runs. The InRoads and TIN exports first convert the DTM from the
 * source unit to the file unit.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;
using Bentley.GeometryNET;
using Bentley.GeoCoordinatesNET;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    /// <summary>
    /// Besides acting as a provider, it passes itself to InroadsImporter and InroadsExporter as
    /// their callback, so the interface methods below run while the library reads or writes a file.
    /// m_featureMap is the state shared between SetExportFeatureNames, GetFeatureInfo and
    /// ExportDTM.
    /// </summary>
    class InRoadsDTMImportExportProvider : DTMImportExportProvider, IImporterCallback, IFeatureInfoCallback
    {
        public InRoadsDTMImportExportProvider()
            : base("InRoadsDTM", "InRoads DTM", "*.dtm")
        { }

        #region IImporterCallback Members

        /// <summary>
        /// Returns true for every terrain without looking at its name or description.
        /// </summary>
        bool IImporterCallback.StartTerrain(string name, string description)
        {
            // no reactio needed
            return true;
        }

        /// <summary>
        /// Runs for each feature while ImportDTM reads a file, and only if ImportDTM attached this
        /// object as the callback. It forwards the numeric id, definition, name, description, the
        /// type cast to int, the points and their count. dtmAttribute is not passed on.
        /// </summary>
        void IImporterCallback.AddFeature(DTMFeatureId featureID, string dtmAttribute, string featureDefinition, string name,
            string description, DTMFeatureType type, DPoint3d[] points)
        {
            // With no delegate set, the feature is dropped without notice.
            if (FeatureCallback != null)
            {
                // The count is always points.Length, so the receiver gets the whole array; for
                // example, a five-point feature arrives as (points, 5).
                FeatureCallback(
                    featureID.Id,
                    featureDefinition,
                    name,
                    description,
                    (int)type,
                    points,
                    points.Length);
            }
        }

        /// <summary>
        /// Returns true without inspecting the finished DTM.
        /// </summary>
        bool IImporterCallback.EndTerrain(string name, DTM dtm)
        {
            // no reactio needed
            return true;
        }

        #endregion

        #region IFeatureInfoCallback Members

        void IFeatureInfoCallback.EndTerrain()
        {
            //no implementation needed
        }

        // Dictionary for retrieval of export feature names and definitions
        private Dictionary<DTMFeatureId, DTMExportFeatureInfo> m_featureMap;

        /// <summary>
        /// Called by the exporter while ExportDTM writes, and only when a feature map existed at
        /// that point. On a hit it supplies the stored name, uses the stored definition as the
        /// feature style, sets the description to null and returns true. On a miss, or with no map,
        /// it returns false and leaves all three ref arguments untouched. Only the id is used for
        /// the lookup; type and userTag are ignored.
        /// </summary>
        bool IFeatureInfoCallback.GetFeatureInfo(ref string name, ref string description, ref string featureStyle,
                    DTMFeatureType type, DTMFeatureId id, long userTag)
        {
            DTMExportFeatureInfo featureInfo;
            if ((m_featureMap != null) && m_featureMap.TryGetValue(id, out featureInfo))
            {
                name = featureInfo.FeatureName;
                featureStyle = featureInfo.FeatureDefinition;
                description = null;  // not supported by this exporter
                return true;
            }
            return false;
        }

        void IFeatureInfoCallback.StartTerrain(NamedTerrain terrain)
        {
        }

        #endregion

        /// <summary>
        /// A file passes only if the base check accepts it and InroadsImporter.Create also returns
        /// an importer, so passing the base check alone is not enough.
        /// </summary>
        public override bool IsFileSupported(string filename)
        {
            if (!base.IsFileSupported(filename))
                return false;

            InroadsImporter importer = InroadsImporter.Create(filename);
            return (importer != null);
        }

        /// <summary>
        /// Opens the file again and returns one description per terrain the importer lists, in the
        /// importer's order, each named after its terrain. It returns null if the file cannot be
        /// opened and an empty list if the file holds no terrains.
        /// </summary>
        public override IEnumerable<DTMImportExportDescription> GetDTMNames(string filename)
        {
            InroadsImporter importer = InroadsImporter.Create(filename);
            if (null == importer)
                return null;

            List<DTMImportExportDescription> names = new List<DTMImportExportDescription>();
            foreach (TerrainInfo info in importer.Terrains)
            {
                names.Add(new DTMImportExportDescription(info.Name, filename, this));
            }
            return names;
        }

        public override bool CanImport
        {
            get { return true; }
        }

        public override bool CanExport
        {
            get { return true; }
        }

        public override bool CanApplyPointFiltering
        {
            get { return false; }
        }

        public override bool CanProvideFeatureCallback
        {
            get { return true; }
        }

        public override bool ExportSupportsFeatureNames
        {
            get { return true; }
        }

        /// <summary>
        /// Builds the id-to-info map that GetFeatureInfo reads during the next ExportDTM. Entries
        /// accumulate across calls until ExportDTM clears the map, and for a repeated id the first
        /// entry wins: infos with ids 5, 5 and 7 leave two entries, the first 5 and the 7. A null
        /// argument discards the map.
        /// </summary>
        public override void SetExportFeatureNames(IEnumerable<DTMExportFeatureInfo> featureInfo)
        {
            if (featureInfo != null)
            {
                foreach (DTMExportFeatureInfo info in featureInfo)
                {
                    // Created lazily inside the loop, so an empty sequence leaves the map as it
                    // was, still null if it did not exist yet.
                    if (m_featureMap == null)
                    {
                        m_featureMap = new Dictionary<DTMFeatureId, DTMExportFeatureInfo>();
                    }
                    // FromId turns the stored numeric id into the DTMFeatureId key that
                    // GetFeatureInfo looks up with, so both sides must use the same id.
                    if (!m_featureMap.ContainsKey(DTMFeatureId.FromId(info.DTMFeatureID)))
                    {
                        m_featureMap.Add(DTMFeatureId.FromId(info.DTMFeatureID), info);
                    }
                }
            }
            else
            {
                m_featureMap = null;
            }
        }

        /// <summary>
        /// Opens the file named in the description, imports the terrain whose name matches
        /// description.Name and returns its Terrain. It returns null when the file cannot be
        /// opened.
        /// </summary>
        public override Bentley.TerrainModelNET.DTM ImportDTM(DTMImportExportDescription description)
        {
            InroadsImporter importer = InroadsImporter.Create(description.Filename);
            if (importer == null)
                return null;
            // The callback is attached only when there is a FeatureCallback to receive what
            // AddFeature relays.
            if (this.FeatureCallback != null)
            {
                importer.Callback = this;
            }
            return importer.ImportTerrain(description.Name).Terrain;
        }

        /// <summary>
        /// Converts the DTM from sourceUnit to FileUnit, then writes it under surfaceName. The
        /// exporter gets this object as its callback only when a feature map exists, so feature
        /// names come from GetFeatureInfo; otherwise it writes without them. isMetric is not read.
        /// </summary>
        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit)
        {
            DTM tempDTM = GetConvertedDTM(exportedDtm, sourceUnit, FileUnit);
            InroadsExporter exporter = InroadsExporter.Create();
            if (m_featureMap != null)
            {
                exporter.Callback = this;
            }
            exporter.CreateDTM(fileName, new NamedTerrain(tempDTM, surfaceName));
            // The map is cleared once CreateDTM returns, so names set for one export do not carry
            // over. SetExportFeatureNames has to be called again before each export that needs
            // them.
            m_featureMap = null;
        }
    }

    /// <summary>
    /// Reads and writes GEOPAK TIN files through the DTM class's own load and save methods, with no
    /// feature callback.
    /// </summary>
    class GeopakTinImportExportProvider : DTMImportExportProvider
    {
        public GeopakTinImportExportProvider()
            : base("GeopakTin", "GEOPAK TIN", "*.tin")
        { }

        public override bool CanImport
        {
            get { return true; }
        }

        public override bool CanExport
        {
            get { return true; }
        }

        public override bool CanApplyPointFiltering
        {
            get { return false; }
        }

        public override Bentley.TerrainModelNET.DTM ImportDTM(DTMImportExportDescription description)
        {
            return DTM.CreateFromGeopakTinFile(description.Filename);
        }

        /// <summary>
        /// Converts the DTM from sourceUnit to FileUnit before saving, like the InRoads export.
        /// surfaceName and isMetric are not used.
        /// </summary>
        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit)
        {
            DTM tempDTM = GetConvertedDTM(exportedDtm, sourceUnit, FileUnit);
            tempDTM.SaveAsGeopakTinFile(fileName);
        }
    }

    /// <summary>
    /// Imports GEOPAK DAT files only, as CanExport reports false.
    /// </summary>
    class GeopakDatImportExportProvider : DTMImportExportProvider
    {
        public GeopakDatImportExportProvider()
            : base("GeopakDat", "GEOPAK DAT", "*.dat")
        { }

        public override bool CanImport
        {
            get { return true; }
        }

        public override bool CanExport
        {
            get { return false; }
        }

        public override bool CanApplyPointFiltering
        {
            get { return false; }
        }

        public override Bentley.TerrainModelNET.DTM ImportDTM(DTMImportExportDescription description)
        {
            return DTM.CreateFromGeopakDatFile(description.Filename);
        }

        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Takes the base class's descriptions for the file and marks each one as source data
        /// before returning the same sequence.
        /// </summary>
        public override IEnumerable<DTMImportExportDescription> GetDTMNames(string filename)
        {
            IEnumerable<DTMImportExportDescription> names = base.GetDTMNames(filename);
            foreach( DTMImportExportDescription description in names)
            {
                // force data state to SOURCE because this is now different on import than export
                description.DataState = DTMImportExportDescription.DTMDataState.SourceData;
            }
            return (names);
        }
    }

    /// <summary>
    /// Imports plain XYZ point files as a single surface per file.
    /// </summary>
    class XYZDTMImportExportProvider : DTMImportExportProvider
    {
        public XYZDTMImportExportProvider()
            : base("XYZ", "XYZ", "*.xyz")
        { }

        /// <summary>
        /// Returns null when the file is not supported. Otherwise it returns a one-item list whose
        /// surface is named after the file without its extension, so C:\survey\site.xyz gives site.
        /// The nested description type fixes the data state to source data.
        /// </summary>
        public override IEnumerable<DTMImportExportDescription> GetDTMNames(string filename)
        {
            if (!IsFileSupported(filename))
                return null;
            else
                return new List<DTMImportExportDescription>() { new XYZDTMImportExportDescription(System.IO.Path.GetFileNameWithoutExtension(filename), filename, this) };
        }

        public override bool CanImport
        {
            get { return true; }
        }

        public override Bentley.TerrainModelNET.DTM ImportDTM(DTMImportExportDescription description)
        {
            return DTM.CreateFromXyzFile(description.Filename);
        }

        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        internal class XYZDTMImportExportDescription : DTMImportExportDescription
        {
            /// <summary>
            /// Initializes a new instance of the XYZDTMImportExportDescription class.
            /// </summary>
            /// <param name="name">Name of the DTM/Surface.</param>
            /// <param name="filename">Full path and name of the file containing this surface.</param>
            /// <param name="provider">Provider responsible for importing this file.</param>
            public XYZDTMImportExportDescription(string name, string fileName, DTMImportExportProvider provider) : base(name, fileName, provider) { }

            /// <summary>
            /// Gets the data state of the DTM associated with this import surface.
            /// </summary>
            public override DTMDataState DataState
            {
                get
                {
                    return DTMDataState.SourceData;
                }
            }
        }
    }

    /// <summary>
    /// Imports LAS point clouds. Each point classification found in the file is offered as a
    /// category the caller can choose, and the file's unit and coordinate system are read through
    /// LidarImporter.
    /// </summary>
    class LidarDTMImportExportProvider : DTMImportExportProvider
    {
        /// <summary>
        /// Returns its argument unchanged, so the category names GetDTMNames produces and the ones
        /// ImportDTM compares against are identical strings.
        /// </summary>
        string GetString(string value)
        {
            return value;
        }

        public LidarDTMImportExportProvider()
            : base("Lidar", "Lidar", "*.las")
        { }

        /// <summary>
        /// Any unit value that is not a defined FileUnit member, such as a raw number no member
        /// carries, is replaced by Undefined, so callers only ever see known units.
        /// </summary>
        public override FileUnit GetFileUnit(string fileName)
        {
            // Use file unit setting in LIDAR format when available. Default to undefined when unavailable.
            LidarImporter importer = LidarImporter.Create(fileName);
            FileUnit sourceUnits = importer.FileUnit;
            if (!Enum.IsDefined(typeof(FileUnit), sourceUnits))
            {
                sourceUnits = FileUnit.TERRAIN_MODEL_FILE_UNIT_Undefined;
            }
            return sourceUnits;
        }

        /// <summary>
        /// Returns the coordinate system the importer reads from the file.
        /// </summary>
        public override BaseGCS GetFileGCS(string fileName)
        {
            LidarImporter importer = LidarImporter.Create(fileName);
            return importer.GCS;
        }

        public override bool CanImport
        {
            get { return true; }
        }

        /// <summary>
        /// A file qualifies only if its name does not start with PW_WORKDIR:, the base check
        /// accepts it, and its first four characters read as ASCII are LASF, the LAS signature. A
        /// file shorter than four characters, or an IOException, yields false; other exceptions
        /// reach the caller. The finally block closes the reader whenever it was opened.
        /// </summary>
        public override bool IsFileSupported(string filename)
        {
            // Rejected before the base check and before any file access.
            if (filename.StartsWith("PW_WORKDIR:"))
                return false;
            if (!base.IsFileSupported(filename))
                return false;

            StreamReader reader = null;
            try
            {
                reader = new StreamReader(filename, System.Text.Encoding.ASCII);
                char[] buffer = new char[4];
                if (reader.Read(buffer, 0, 4) == 4)
                {
                    string hdr = buffer[0].ToString() + buffer[1] + buffer[2] + buffer[3];
                    if (hdr == "LASF")
                        return true;
                }
            }
            catch (IOException)
            {
            }
            finally
            {
                if (reader != null)
                    reader.Close();
            }
            return false;
        }

        /// <summary>
        /// Returns one description named after the file that carries the classifications the
        /// importer reports, in the importer's order. Any classification not covered by the chain
        /// below is left out. The same list is passed for both category arguments.
        /// </summary>
        public override IEnumerable<DTMImportExportDescription> GetDTMNames(string filename)
        {
            if (!IsFileSupported(filename))
                return null;

            LidarImporter importer = LidarImporter.Create(filename);
            List<string> classifications2 = new List<string>();
            foreach (LidarImporter.ClassificationInfo info in importer.GetClassificationInfo())
            {
                LidarImporter.Classification classIndex = info.Classification;
                // Each name added here must match one compared in ImportDTM, because ImportDTM
                // turns the chosen names back into enum values by string comparison.
                if (classIndex == LidarImporter.Classification.Created) classifications2.Add(GetString("Created"));
                else if (classIndex == LidarImporter.Classification.UnClassified) classifications2.Add(GetString("UnClassified"));
                else if (classIndex == LidarImporter.Classification.Ground) classifications2.Add(GetString("Ground"));
                else if (classIndex == LidarImporter.Classification.LowVegetation) classifications2.Add(GetString("LowVegetation"));
                else if (classIndex == LidarImporter.Classification.MediumVegetation) classifications2.Add(GetString("MediumVegetation"));
                else if (classIndex == LidarImporter.Classification.HighVegetation) classifications2.Add(GetString("HighVegetation"));
                else if (classIndex == LidarImporter.Classification.Building) classifications2.Add(GetString("Building"));
                else if (classIndex == LidarImporter.Classification.LowPoint) classifications2.Add(GetString("LowPoint"));
                else if (classIndex == LidarImporter.Classification.Water) classifications2.Add(GetString("Water"));
                else if (classIndex == LidarImporter.Classification.Rail) classifications2.Add(GetString("Rail"));
                else if (classIndex == LidarImporter.Classification.RoadSurface) classifications2.Add(GetString("RoadSurface"));
                else if (classIndex == LidarImporter.Classification.WireGuard) classifications2.Add(GetString("WireGuard"));
                else if (classIndex == LidarImporter.Classification.WireConductor) classifications2.Add(GetString("WireConductor"));
                else if (classIndex == LidarImporter.Classification.TransmissionTower) classifications2.Add(GetString("TransmissionTower"));
                else if (classIndex == LidarImporter.Classification.WireStructureConnector) classifications2.Add(GetString("WireStructureConnector"));
                else if (classIndex == LidarImporter.Classification.BridgeDeck) classifications2.Add(GetString("BridgeDeck"));
                else if (classIndex == LidarImporter.Classification.HighNoise) classifications2.Add(GetString("HighNoise"));
            }
            List<DTMImportExportDescription> names = new List<DTMImportExportDescription> { new DTMImportExportDescription(Path.GetFileNameWithoutExtension(filename), classifications2, classifications2, filename, this) };
            return names;
        }

        /// <summary>
        /// Turns the chosen category names back into classifications and imports only points of
        /// those classes. For example, UseCategories [Ground, Water] loads Ground and Water, and
        /// any unrecognised name is skipped. An empty UseCategories returns null without importing,
        /// while a non-empty list with no recognised names still calls ImportTerrain with an empty
        /// array.
        /// </summary>
        public override DTM ImportDTM(DTMImportExportDescription description)
        {
            LidarImporter importer = LidarImporter.Create(description.Filename);
            if (importer == null)
                return null;
            // Sized to the number of chosen categories, which is the most it can hold.
            List<LidarImporter.Classification> classificationsToLoad = new List<LidarImporter.Classification>(description.UseCategories.Count);
            foreach (string category in description.UseCategories)
            {
                if (category == GetString("Created")) classificationsToLoad.Add(LidarImporter.Classification.Created);
                else if (category == GetString("UnClassified")) classificationsToLoad.Add(LidarImporter.Classification.UnClassified);
                else if (category == GetString("Ground")) classificationsToLoad.Add(LidarImporter.Classification.Ground);
                else if (category == GetString("LowVegetation")) classificationsToLoad.Add(LidarImporter.Classification.LowVegetation);
                else if (category == GetString("MediumVegetation")) classificationsToLoad.Add(LidarImporter.Classification.MediumVegetation);
                else if (category == GetString("HighVegetation")) classificationsToLoad.Add(LidarImporter.Classification.HighVegetation);
                else if (category == GetString("Building")) classificationsToLoad.Add(LidarImporter.Classification.Building);
                else if (category == GetString("LowPoint")) classificationsToLoad.Add(LidarImporter.Classification.LowPoint);
                else if (category == GetString("Water")) classificationsToLoad.Add(LidarImporter.Classification.Water);
                else if (category == GetString("Rail")) classificationsToLoad.Add(LidarImporter.Classification.Rail);
                else if (category == GetString("RoadSurface")) classificationsToLoad.Add(LidarImporter.Classification.RoadSurface);
                else if (category == GetString("WireGuard")) classificationsToLoad.Add(LidarImporter.Classification.WireGuard);
                else if (category == GetString("WireConductor")) classificationsToLoad.Add(LidarImporter.Classification.WireConductor);
                else if (category == GetString("TransmissionTower")) classificationsToLoad.Add(LidarImporter.Classification.TransmissionTower);
                else if (category == GetString("WireStructureConnector")) classificationsToLoad.Add(LidarImporter.Classification.WireStructureConnector);
                else if (category == GetString("BridgeDeck")) classificationsToLoad.Add(LidarImporter.Classification.BridgeDeck);
                else if (category == GetString("HighNoise")) classificationsToLoad.Add(LidarImporter.Classification.HighNoise);
            }
            if (description.UseCategories.Count > 0) return importer.ImportTerrain(classificationsToLoad.ToArray());
            return null;
        }

        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
