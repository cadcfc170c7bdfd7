/*
 * Exposes the options and header strings of native LandXML importer and exporter objects as
 * managed properties. Each accessor calls a Module1 helper with the stored native pointer,
 * converts the result between native and managed types, and then calls GC.KeepAlive so the wrapper
 * stays reachable until the native call has returned. The importer is built from an existing
 * native pointer that also goes to the TerrainImporter base, while the exporter comes from Create.
 */
using System;
using Bentley.Geometry.SwigWrapper;
using Bentley.GeoCoordinates;
using Bentley.TerrainModel.TerrainModelSwigWrapper;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
{
    public partial class LandXMLImporter : TerrainImporter
    {
        unsafe Bentley.TerrainModel.LandXMLImporter* m_importer;
        internal unsafe LandXMLImporter(Bentley.TerrainModel.LandXMLImporter* importer)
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
                // If storing the pointer did not complete, the base wrapper is disposed here so a
                // half-built object is not left holding it.
                if (!success)
                {
                    base.Dispose(true);
                }
            }
        }

        public unsafe LandXMLOptions Options
        {
            get
            {
                // Reads the current options from the native importer; the explicit cast then turns
                // the native LandXMLOptions into the managed type.
                Bentley.TerrainModel.LandXMLOptions importOptions = Module1.GetLandXMLImporterOptions(m_importer);
                // Placed after the native call so the collector cannot treat this wrapper as
                // unreachable, and run its cleanup, while m_importer is still in use.
                GC.KeepAlive(this);
                return (LandXMLOptions)importOptions;
            }
            set
            {
                // The managed value is converted to the native options type, the form the Module1
                // setter takes.
                Module1.SetLandXMLImporterOptions(m_importer, (Bentley.TerrainModel.LandXMLOptions)value);
                GC.KeepAlive(this);
            }
        }


        }

    public partial class LandXMLExporter : TerrainExporter
    {
        unsafe Bentley.TerrainModel.LandXMLExporter* m_exporter;

        public static LandXMLExporter Create()
        {
            return new LandXMLExporter();
        }

        public unsafe LandXMLOptions Options
        {
            get
            {
                Bentley.TerrainModel.LandXMLOptions exportOptions = Module1.GetLandXMLExporterOptions(m_exporter);
                GC.KeepAlive(this);
                return (LandXMLOptions)exportOptions;
            }
            set
            {
                Module1.SetLandXMLExporterOptions(m_exporter, (Bentley.TerrainModel.LandXMLOptions)value);
                GC.KeepAlive(this);
            }
        }

        public unsafe string ApplicationName
        {
            get
            {
                string name;
                unsafe
                {
                    // Module1 returns the name as a native wide string, and GetWStringChars yields
                    // a pointer to its characters.
                    var nativeName = Module1.GetLandXMLExporterApplicationName(m_exporter);
                    char* pName = Module1.GetWStringChars(nativeName);
                    // new string(char*) copies characters up to the first null character; a null
                    // pointer gives a null name instead of throwing.
                    name = pName != null ? new string(pName) : null;
                }

                GC.KeepAlive(this);
                return name;
            }
            set
            {
                // fixed pins the managed string so its characters cannot move during the native
                // call; a null value gives a null pointer, which is passed on as is.
                fixed (char* pValue = value)
                {
                    Module1.SetLandXMLExporterApplicationName(m_exporter, pValue);
                }

                GC.KeepAlive(this);
            }
        }

        public unsafe string Version
        {
            get
            {
                string version;
                unsafe
                {
                    // Same pattern as ApplicationName: the native string becomes a character
                    // pointer and is copied, with null mapped to null.
                    var nativeVersion = Module1.GetLandXMLExporterVersion(m_exporter);
                    char* pVersion = Module1.GetWStringChars(nativeVersion);
                    version = pVersion != null ? new string(pVersion) : null;
                }

                GC.KeepAlive(this);
                return version;
            }
            set
            {
                fixed (char* pValue = value)
                {
                    Module1.SetLandXMLExporterVersion(m_exporter, pValue);
                }

                GC.KeepAlive(this);
            }
        }

        public unsafe string ProjectName
        {
            get
            {
                string name;
                unsafe
                {
                    var nativeName = Module1.GetLandXMLExporterProjectName(m_exporter);
                    char* pName = Module1.GetWStringChars(nativeName);
                    name = pName != null ? new string(pName) : null;
                }

                GC.KeepAlive(this);
                return name;
            }
            set
            {
                fixed (char* pValue = value)
                {
                    Module1.SetLandXMLExporterProjectName(m_exporter, pValue);
                }

                GC.KeepAlive(this);
            }
        }

        public unsafe string ProjectDescription
        {
            get
            {
                string description;
                unsafe
                {
                    var nativeDescription = Module1.GetLandXMLExporterProjectDescription(m_exporter);
                    char* pDescription = Module1.GetWStringChars(nativeDescription);
                    description = pDescription != null ? new string(pDescription) : null;
                }

                GC.KeepAlive(this);
                return description;
            }
            set
            {
                fixed (char* pValue = value)
                {
                    Module1.SetLandXMLExporterProjectDescription(m_exporter, pValue);
                }

                GC.KeepAlive(this);
            }
        }
    }
}
