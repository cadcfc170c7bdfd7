/*
 * Wraps a native TwelvedXML importer: the constructor stores the typed pointer after passing it to
 * the TerrainImporter base, and Options reads or replaces the native import options through
 * Module1, converting between native and managed TwelvedXMLOptions.
 */
using System;
using Bentley.Geometry.SwigWrapper;
using Bentley.GeoCoordinates;
using Bentley.TerrainModel.TerrainModelSwigWrapper;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
{
    public partial class TwelvedXMLImporter : TerrainImporter
    {
        unsafe Bentley.TerrainModel.TwelvedXMLImporter* m_importer;
        internal unsafe TwelvedXMLImporter(Bentley.TerrainModel.TwelvedXMLImporter* importer)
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

        public unsafe TwelvedXMLOptions Options
        {
            get
            {
                Bentley.TerrainModel.TwelvedXMLOptions importOptions = Module1.GetTwelvedXMLImporterOptions(m_importer);
                // Keeps this wrapper reachable until the native read has returned, so its cleanup
                // cannot run while m_importer is in use.
                GC.KeepAlive(this);
                return (TwelvedXMLOptions)importOptions;
            }
            set
            {
                Module1.SetTwelvedXMLImporterOptions(m_importer, (Bentley.TerrainModel.TwelvedXMLOptions)value);
                GC.KeepAlive(this);
            }
        }
    }
}
