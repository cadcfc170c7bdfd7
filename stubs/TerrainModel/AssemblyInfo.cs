// The terrain engine's global native names are internal to each mixed-mode assembly; the stand-in shows them only to
// the managed terrain assemblies that point at them, so they do not shadow the managed names of the same spelling
// (DTMFeatureType) in other parts.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Bentley.TerrainModelNET")]
[assembly: InternalsVisibleTo("Bentley.TerrainModelNET.Formats")]
[assembly: InternalsVisibleTo("Bentley.RalmeNo.TerrainModel")]
