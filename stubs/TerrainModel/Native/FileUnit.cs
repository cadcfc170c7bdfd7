// Stand-in for the terrain engine's native file units (Bentley.TerrainModel.FileUnit). The managed
// Bentley.TerrainModelNET.Formats.FileUnit is cast to and from it, so both keep the same names and values.
namespace Bentley.TerrainModel
{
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
}
