/*
 * Gives a native importer of any concrete type a managed TerrainImporter wrapper with no
 * format-specific members.
 */
using Bentley.Geometry.SwigWrapper;
using Bentley.GeoCoordinates;
using Bentley.TerrainModel.TerrainModelSwigWrapper;
using Bentley.GeometryNET;


namespace Bentley.TerrainModelNET.Formats
{
    class UnknownImporter : TerrainImporter
    {
        unsafe public UnknownImporter(Bentley.TerrainModel.TerrainImporter* importer) : base( importer ) 
        {
        }
    }

    
}
