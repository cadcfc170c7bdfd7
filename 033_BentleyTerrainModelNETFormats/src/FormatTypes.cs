using System;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
{
    /// <summary>
    /// Units of the coordinates in a terrain file. Cast to and from the native FileUnit, so both keep
    /// the same names and values (several names share a value: None, Unknown, NullSubUnit, TERRAIN_MODEL_FILE_UNIT_Undefined and Unspecified; Meters and
    /// Meter; SurveyFeet and USsurveyFoot).
    /// </summary>
    public enum FileUnit
    {
        None = 0,
        Unknown = None,
        NullSubUnit = None,
        TERRAIN_MODEL_FILE_UNIT_Undefined = None,
        Unspecified = None,
        Millimeters = 1,
        Centimeters = 2,
        Meters = 3,
        Meter = Meters,
        Kilometers = 4,
        Inches = 5,
        Feet = 6,
        SurveyFeet = 7,
        USsurveyFoot = SurveyFeet,
        Miles = 8,
    }

    /// <summary>
    /// What a LandXML file brings: its triangles, its features or both. Cast to and from the native
    /// options, so both keep the same values.
    /// </summary>
    [Flags]
    public enum LandXMLOptions
    {
        Triangles = 1,
        Features = 2,
        Both = Triangles | Features,
    }

    /// <summary>
    /// What a 12d XML file brings: its triangles, its features or both. Cast to and from the native
    /// options, so both keep the same values.
    /// </summary>
    [Flags]
    public enum TwelvedXMLOptions
    {
        Triangles = 1,
        Features = 2,
        Both = Triangles | Features,
    }

    /// <summary>
    /// Told of each terrain an importer reads: its start, its features and its end with the DTM built.
    /// Returning false from StartTerrain skips the terrain; from EndTerrain stops the import.
    /// </summary>
    public interface IImporterCallback
    {
        bool StartTerrain(string name, string description);

        void AddFeature(DTMFeatureId featureID, string dtmAttribute, string featureDefinition, string name,
            string description, DTMFeatureType type, Bentley.GeometryNET.DPoint3d[] points);

        bool EndTerrain(string name, DTM dtm);
    }

    /// <summary>
    /// Told by an exporter of each terrain it starts to write, asked for the name, description and style
    /// of each feature it writes (false keeps the exporter's own), and told when the terrain is written.
    /// </summary>
    public interface IFeatureInfoCallback
    {
        void StartTerrain(NamedTerrain terrain);

        bool GetFeatureInfo(ref string name, ref string description, ref string featureStyle,
            DTMFeatureType type, DTMFeatureId id, long userTag);

        void EndTerrain();
    }
}
