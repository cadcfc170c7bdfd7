/*
 * Wraps native MXFil importer and exporter objects; the importer stores the typed native pointer
 * after handing it to the TerrainImporter base, and the exporter is obtained through Create.
 */
using Bentley.Geometry.SwigWrapper;
using Bentley.GeoCoordinates;
using Bentley.TerrainModel.TerrainModelSwigWrapper;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
{
    public partial class MXFilImporter : TerrainImporter
    {
        unsafe Bentley.TerrainModel.MXFilImporter* m_importer;
        internal unsafe MXFilImporter(Bentley.TerrainModel.MXFilImporter* importer)
            : base((Bentley.TerrainModel.TerrainImporter*)importer)
        {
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

    public partial class MXFilExporter : TerrainExporter
    {
        unsafe Bentley.TerrainModel.MXFilExporter* m_exporter;

        public static MXFilExporter Create()
        {
            return new MXFilExporter();
        }
        
        /// <summary>
        /// Result codes for MX export, with Success as 0 and three failure cases: the file could
        /// not be opened, a string already exists, or a general error.
        /// </summary>
        public enum MXExportError
        {
            Success = 0,
            CantOpenFile = 1,
            StringExists = 2,
            Error = 3
        }
    }
}
