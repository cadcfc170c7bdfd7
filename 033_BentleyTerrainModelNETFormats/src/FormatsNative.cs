/*
 * Connects the terrain importers, the exporters and the raster converter to native code. Each
 * wrapper owns a native block from _InteropMethods.New built by a construct call, or a native
 * object from a Module1 factory, and passes that pointer on every query. Importers come from
 * static Create methods, which pin the file name and return null when the native factory does.
 * Exporters run WriteTerrains: startExport, then per terrain StartTerrain, addTerrain and
 * EndTerrain, then endExport. GC.KeepAlive follows the native calls because the finalizers call
 * Dispose(false), and the object must stay reachable while native code uses its pointer.
 */
using System;
using System.Collections.Generic;
using Bentley.Exceptions;

namespace Bentley.TerrainModelNET.Formats
    {
    // The parts of the importers and exporters that reach the native readers and writers.
    public abstract unsafe partial class TerrainImporter
        {
        /// <summary>
        /// A null importer is refused before anything is allocated. The 16-byte block from New is
        /// built in place by constructTerrainImporter around the native importer, and Terrains, GCS
        /// and ImportTerrain all go through it.
        /// </summary>
        internal TerrainImporter (Bentley.TerrainModel.TerrainImporter* importer)
            {
            if (importer == null)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("importer"));
            m_unmanaged = (_TerrainImporter_Unmanaged*)_InteropMethods.New (16ul);
            _InteropMethods.constructTerrainImporter (m_unmanaged, importer);
            }

        /// <summary>
        /// Runs only when the object is collected without being disposed. The GC.KeepAlive calls
        /// below keep that from happening while a native call still holds m_unmanaged.
        /// </summary>
        ~TerrainImporter ()
            {
            Dispose (false);
            }

        /// <summary>
        /// The terrains the file holds, in file order.
        /// </summary>
        public IList<TerrainInfo> Terrains
            {
            // Builds a new list on every read, with one getTerrainInfo call per index from 0 to
            // count - 1; a file with no terrains gives an empty list. new string(char*) copies up
            // to the first null character, so the list keeps no native pointers.
            get
                {
                var terrains = new List<TerrainInfo> ();
                int count = _InteropMethods.getTerrainCount (m_unmanaged);
                for (int i = 0; i < count; i++)
                    {
                    char* name;
                    char* description;
                    bool hasDefinition;
                    _InteropMethods.getTerrainInfo (m_unmanaged, i, &name, &description, &hasDefinition);
                    terrains.Add (new TerrainInfo (null == name ? null : new string (name), null == description ? null : new string (description), hasDefinition));
                    }
                GC.KeepAlive (this);
                return terrains;
                }
            }

        /// <summary>
        /// The coordinate system the file names; null when it names none.
        /// </summary>
        public Bentley.GeoCoordinatesNET.BaseGCS GCS
            {
            get
                {
                Bentley.GeoCoordinates.BaseGCS* gcs = _InteropMethods.getGCS (m_unmanaged);
                GC.KeepAlive (this);
                // Each read makes a fresh managed wrapper, and a null native pointer gives null.
                return null == gcs ? null : new Bentley.GeoCoordinatesNET.BaseGCS (new IntPtr (gcs));
                }
            }

        /// <summary>
        /// Reads the terrain of that name (the file's first when null), telling the callback of its
        /// features; null when the file has no such terrain.
        /// </summary>
        public ImportedTerrain ImportTerrain (string name)
            {
            Bentley.TerrainModel.BcDTM* dtm;
            char* description;
            bool hasDefinition;
            // Pinning a null string gives a null pointer, which is how a null name reaches
            // importTerrain to ask for the first terrain.
            fixed (char* pName = name)
                {
                dtm = _InteropMethods.importTerrain (m_unmanaged, pName, m_callback, &description, &hasDefinition);
                }
            GC.KeepAlive (this);
            // The no-such-terrain case returns null rather than throwing.
            if (null == dtm)
                return null;
            // The stored name is the one passed in, so importing with null leaves the result's
            // name null even though a terrain was found.
            return new ImportedTerrain (DTM.FromHandle (new IntPtr (dtm)), name, null == description ? null : new string (description), hasDefinition);
            }
        }

    public abstract unsafe partial class TerrainExporter
        {
        protected TerrainExporter ()
            {
            // Uses the same 16-byte block as the importer side, but it is constructed with no
            // native exporter; the concrete exporters below hand theirs over through
            // SetTerrainExporter.
            m_unmanaged = (_TerrainExporter_Unmanaged*)_InteropMethods.New (16ul);
            _InteropMethods.constructTerrainExporter (m_unmanaged);
            }

        ~TerrainExporter ()
            {
            Dispose (false);
            }

        internal static void WriteTerrains (_TerrainExporter_Unmanaged* exporter, string fileName, IList<NamedTerrain> terrains, IFeatureInfoCallback callback)
            {
            // Both arguments are checked before startExport, so a null one throws with nothing
            // started.
            if (fileName == null)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("fileName"));
            if (terrains == null)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("terrains"));
            fixed (char* pFile = fileName)
                {
                _InteropMethods.startExport (exporter, pFile, callback);
                foreach (NamedTerrain terrain in terrains)
                    {
                    // The callback is optional; with null, only the native calls run.
                    if (callback != null)
                        callback.StartTerrain (terrain);
                    // A null Name or Description pins to a null pointer and reaches addTerrain as
                    // null.
                    fixed (char* pName = terrain.Name)
                    fixed (char* pDescription = terrain.Description)
                        {
                        _InteropMethods.addTerrain (exporter, (Bentley.TerrainModel.BcDTM*)terrain.Terrain.ExternalHandle.ToPointer (), pName, pDescription);
                        }
                    // Keeps the DTM reachable until addTerrain returns, because only its raw
                    // handle was passed and the collector does not track that.
                    GC.KeepAlive (terrain.Terrain);
                    if (callback != null)
                        callback.EndTerrain ();
                    }
                int status = _InteropMethods.endExport (exporter);
                // Zero is success. Any other status becomes a DTMException carrying it, raised
                // after every terrain was added.
                if (status != 0)
                    throw ThrowingPolicy.Apply (new DTMException (status));
                }
            }
        }

    public unsafe partial class InroadsImporter
        {
        /// <summary>
        /// The file name is pinned only for the factory call, and a null factory result becomes a
        /// null return, not an exception. The other Create methods below follow the same pattern
        /// with their own factories.
        /// </summary>
        public static InroadsImporter Create (string fileName)
            {
            Bentley.TerrainModel.InroadsImporter* importer;
            fixed (char* pFile = fileName)
                {
                importer = Module1.CreateInroadsImporter (pFile);
                }
            return null == importer ? null : new InroadsImporter (importer);
            }
        }

    public unsafe partial class LandXMLImporter
        {
        public static LandXMLImporter Create (string fileName)
            {
            Bentley.TerrainModel.LandXMLImporter* importer;
            fixed (char* pFile = fileName)
                {
                importer = Module1.CreateLandXMLImporter (pFile);
                }
            return null == importer ? null : new LandXMLImporter (importer);
            }
        }

    public unsafe partial class MXFilImporter
        {
        public static MXFilImporter Create (string fileName)
            {
            Bentley.TerrainModel.MXFilImporter* importer;
            fixed (char* pFile = fileName)
                {
                importer = Module1.CreateMXFilImporter (pFile);
                }
            return null == importer ? null : new MXFilImporter (importer);
            }
        }

    public unsafe partial class TwelvedXMLImporter
        {
        public static TwelvedXMLImporter Create (string fileName)
            {
            Bentley.TerrainModel.TwelvedXMLImporter* importer;
            fixed (char* pFile = fileName)
                {
                importer = Module1.CreateTwelvedXMLImporter (pFile);
                }
            return null == importer ? null : new TwelvedXMLImporter (importer);
            }
        }

    public unsafe partial class LidarImporter
        {
        public static LidarImporter Create (string fileName)
            {
            Bentley.TerrainModel.LidarImporter* importer;
            fixed (char* pFile = fileName)
                {
                importer = Module1.CreateLidarImporter (pFile);
                }
            return null == importer ? null : new LidarImporter (importer);
            }

        /// <summary>
        /// The point count of each classification the file holds.
        /// </summary>
        public IList<ClassificationInfo> GetClassificationInfo ()
            {
            var infos = new List<ClassificationInfo> ();
            // Asks for every classification value from 0 to 255, one native call each, and keeps
            // only those with points, in ascending order. Example: a file with 1000 points of
            // class 2 and 50 of class 6 gives two entries, 2 then 6.
            for (int i = 0; i < 256; i++)
                {
                ulong count = Module1.GetLidarClassificationCount (m_importer, i);
                if (count > 0)
                    infos.Add (new ClassificationInfo { Classification = (Classification)i, Count = count });
                }
            GC.KeepAlive (this);
            return infos;
            }

        /// <summary>
        /// A terrain of the points of the given classifications.
        /// </summary>
        public DTM ImportTerrain (Classification[] classifications)
            {
            if (classifications == null)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("classifications"));
            // The enum values are copied to ints because the native call takes int*. An empty
            // array pins to a null pointer and is passed with length 0.
            int[] values = Array.ConvertAll (classifications, c => (int)c);
            Bentley.TerrainModel.BcDTM* dtm;
            fixed (int* pValues = values)
                {
                dtm = Module1.ImportLidarClassifications (m_importer, pValues, values.Length);
                }
            GC.KeepAlive (this);
            return null == dtm ? null : DTM.FromHandle (new IntPtr (dtm));
            }
        }

    public unsafe partial class InroadsExporter
        {
        private InroadsExporter ()
            {
            m_exporter = Module1.CreateInroadsExporter ();
            // The factory's exporter is cast to the base TerrainExporter* to fit
            // SetTerrainExporter; the LandXML and MX exporters below do the same.
            SetTerrainExporter ((Bentley.TerrainModel.TerrainExporter*)m_exporter);
            }

        /// <summary>
        /// Writes the terrain to a DTM file.
        /// </summary>
        public void CreateDTM (string fileName, NamedTerrain terrain)
            {
            // A single terrain goes through WriteTerrains as a one-item list, so it gets the same
            // start, callback and end sequence as a multi-terrain export.
            WriteTerrains (m_unmanaged, fileName, new List<NamedTerrain> { terrain }, m_callback);
            GC.KeepAlive (this);
            }
        }

    public unsafe partial class LandXMLExporter
        {
        private LandXMLExporter ()
            {
            m_exporter = Module1.CreateLandXMLExporter ();
            SetTerrainExporter ((Bentley.TerrainModel.TerrainExporter*)m_exporter);
            }

        /// <summary>
        /// Writes the terrains to a LandXML file.
        /// </summary>
        public void CreateXML (string fileName, IList<NamedTerrain> terrains)
            {
            WriteTerrains (m_unmanaged, fileName, terrains, m_callback);
            GC.KeepAlive (this);
            }
        }

    public unsafe partial class MXFilExporter
        {
        private MXFilExporter ()
            {
            m_exporter = Module1.CreateMXFilExporter ();
            SetTerrainExporter ((Bentley.TerrainModel.TerrainExporter*)m_exporter);
            }

        /// <summary>
        /// Writes the terrain as a string of a model in an MX file; an existing string is replaced only when
        /// allowed.
        /// </summary>
        public MXExportError Export (string fileName, string modelName, string stringName, NamedTerrain terrain, bool allowOverwrite)
            {
            // Only the terrain is checked. Null file, model or string names pin to null pointers
            // and go to the native call as they are, and the native result is cast straight to
            // MXExportError.
            if (terrain == null)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("terrain"));
            MXExportError result;
            fixed (char* pFile = fileName)
            fixed (char* pModel = modelName)
            fixed (char* pString = stringName)
                {
                result = (MXExportError)Module1.ExportMXFilString (m_exporter, pFile, pModel, pString, (Bentley.TerrainModel.BcDTM*)terrain.Terrain.ExternalHandle.ToPointer (), allowOverwrite);
                }
            GC.KeepAlive (terrain.Terrain);
            GC.KeepAlive (this);
            return result;
            }
        }

    public unsafe partial class ImagePPConverter
        {
        private ImagePPConverter (string fileName)
            {
            if (fileName == null)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("fileName"));
            // Only 8 bytes here. The block is typed as NativeValue8B*, the pointer type that
            // constructImagePPConverter, getStreamConverter and destructImagePPConverter take.
            m_unmanaged = (_ImagePPConverter_Unmanaged*)_InteropMethods.New (8ul);
            fixed (char* pFile = fileName)
                {
                _InteropMethods.constructImagePPConverter ((Bentley.NativeValue8B*)m_unmanaged, pFile);
                }
            }

        ~ImagePPConverter ()
            {
            Dispose (false);
            }

        /// <summary>
        /// The coordinate system the raster names; null when it names none.
        /// </summary>
        public Bentley.GeoCoordinatesNET.BaseGCS GCS
            {
            get
                {
                // getStreamConverter is called afresh on each read rather than cached.
                Bentley.GeoCoordinates.BaseGCS* gcs = _InteropMethods.getGCS3 (_InteropMethods.getStreamConverter ((Bentley.NativeValue8B*)m_unmanaged));
                GC.KeepAlive (this);
                return null == gcs ? null : new Bentley.GeoCoordinatesNET.BaseGCS (new IntPtr (gcs));
                }
            }

        /// <summary>
        /// The name of the raster's units (for example "meter", "US survey foot").
        /// </summary>
        public string Units
            {
            get
                {
                char* units = _InteropMethods.getUnits3 (_InteropMethods.getStreamConverter ((Bentley.NativeValue8B*)m_unmanaged));
                GC.KeepAlive (this);
                return null == units ? null : new string (units);
                }
            }

        /// <summary>
        /// A terrain of the raster's elevations, thinned to at most the given number of points.
        /// </summary>
        public DTM ImportDTM (ulong maxNumberOfPoints)
            {
            Bentley.TerrainModel.BcDTM* dtm = _InteropMethods.importDTM3 (_InteropMethods.getStreamConverter ((Bentley.NativeValue8B*)m_unmanaged), maxNumberOfPoints);
            GC.KeepAlive (this);
            // Unlike the importers, which return null, a failed raster import throws a
            // DTMException with status 1.
            if (null == dtm)
                throw ThrowingPolicy.Apply (new DTMException (1));
            return DTM.FromHandle (new IntPtr (dtm));
            }
        }
    }
