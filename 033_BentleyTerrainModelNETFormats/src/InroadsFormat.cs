/*
 * Wraps native Inroads importer and exporter objects. The importer passes an existing native
 * pointer to the TerrainImporter base as a general importer and keeps the typed pointer for
 * itself; the exporter comes from Create.
 */
using Bentley.Geometry.SwigWrapper;
using Bentley.GeoCoordinates;
using Bentley.TerrainModel.TerrainModelSwigWrapper;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
{
    public partial class InroadsImporter : TerrainImporter
    {
        unsafe Bentley.TerrainModel.InroadsImporter* m_importer;
        internal unsafe InroadsImporter(Bentley.TerrainModel.InroadsImporter* importer)
            : base((Bentley.TerrainModel.TerrainImporter*)importer)
        {
            // Set only once the pointer is stored; the finally block reads it to undo the base if
            // construction fails.
            bool success = false;
            try
            {
                m_importer = importer;
                success = true;
            }
            finally
            {
                if (!success)
                {
                    base.Dispose(true);
                }
            }
        }

    }

    public partial class InroadsExporter : TerrainExporter
        {
        unsafe Bentley.TerrainModel.InroadsExporter* m_exporter;

        public static InroadsExporter Create()
        {
            return new InroadsExporter();
        }
    }
}
