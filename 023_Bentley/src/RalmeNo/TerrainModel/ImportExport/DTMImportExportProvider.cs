using System;
using System.IO;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.UI;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;
using Bentley.GeoCoordinatesNET;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
    {
    /// <summary>
    /// Stores the description found in a file for a DTM that can be imported.
    /// </summary>
    public class DTMImportExportDescription
        {
        /// <summary>
        /// Identifies whether a terrain contains triangles/features or just source data.
        /// </summary>
        public enum DTMDataState { Triangulation, SourceData, BothDataAndDefinition }

        /// <summary>
        /// Identifies the local pw_workdir for a file.
        /// </summary>
        public const string PW_WORKDIR = "PW_WORKDIR:";

        /// <summary>
        /// Categories stay null when the short constructor is used; the documented meaning of null
        /// is "no categories".
        /// </summary>
        string m_name;
        List<string> m_categories;
        List<string> m_useCategories;

        /// <summary>
        /// The provider that is storing the description.
        /// </summary>
        DTMImportExportProvider m_provider;

        /// <summary>
        /// This can be a CIFBATCH style identifier. In the case of PWBatch the file name passed is in the 
        /// form PW_WORKDIR: {GUID}  for storing a temporary file in the PWBatch file for import or export
        /// </summary>
        string m_filename;


        /// <summary>
        /// This name is simply the PW_WORKDIR and is used for DISPLAY ONLY. The m_filename is always used 
        /// for DTM calculation and where file operations are needed.
        /// </summary>
        string m_displayedFileName;

        /// <summary>
        /// Defaults to Triangulation, the first enum member, when no value is set.
        /// </summary>
        DTMDataState m_dataState;
        System.Guid m_pwFileGuid = System.Guid.Empty;

        /// <summary>
        /// Construct a DTM description.
        /// </summary>
        /// <param name="name">The name of the dtm to import</param>
        /// <param name="filename">The file name that contains the DTM.</param>
        /// <param name="provider">The provider that supplies the description.</param>
        public DTMImportExportDescription (string name, string filename, DTMImportExportProvider provider)
            {
            m_name = name;
            m_filename = filename;
            m_displayedFileName = filename;
            m_provider = provider;
            }

        /// <summary>
        /// Construct a DTM description.
        /// </summary>
        /// <param name="name">The name of the dtm to import</param>
        /// <param name="categories">The set of named feature definition categories in the dtm.</param>
        /// <param name="useCategories">The current set of categories actually being used.</param>
        /// <param name="filename">The file name that contains the DTM.</param>
        /// <param name="provider">The provider that supplies the description.</param>
        public DTMImportExportDescription(string name, List<string> categories, List<string> useCategories, string filename, DTMImportExportProvider provider)
            {
            m_name = name;
            m_categories = categories;
            m_useCategories = useCategories;
            m_filename = filename;
            m_displayedFileName = filename;
            m_provider = provider;
            }

        /// <summary>
        /// The name of the DTM.
        /// </summary>
        public string Name
            {
            get { return m_name; }
            set { m_name = value; }
            }

        /// <summary>
        /// The DTM data state.
        /// </summary>
        public virtual DTMDataState DataState
            {
            get
                {
                return m_dataState;
                }
            set
                {
                m_dataState = value;
                }
            }

        /// <summary>
        /// The list of feature definition categories, null if there are no categories.
        /// </summary>
        public List<string> Categories
            {
            get { return m_categories; }
            }

        /// <summary>
        /// The list of feature definition categories to use when importing, null if there are no categories.
        /// </summary>
        public List<string> UseCategories
            {
            get { return m_useCategories; }
            set { m_useCategories = value; }
            }

        /// <summary>
        /// The DTMImportExportProvider that provided this description.
        /// </summary>
        public DTMImportExportProvider Provider
            {
            get { return m_provider; }
            }

        /// <summary>
        /// The FileName from which this DTM came.
        /// </summary>
        public string Filename
            {
            get { return m_filename; }
            }

        /// <summary>
        /// The Displayed FileName from which this DTM came.
        /// </summary>
        public string DisplayedFileName
            {
            get { return m_displayedFileName; }
            set { m_displayedFileName = value; }
            }

        /// <summary>
        /// Get/Set The Identified guid in the PW_WORKDIR if used
        /// </summary>
        public System.Guid PWGuid
            {
            get
                {
                return m_pwFileGuid;
                }

            set
                {
                m_pwFileGuid = value;
                }
            }
        }

    /// <summary>
    /// Provides by plugin classes to extend the import and export capabilities of this plugin. This allow DTM's
    /// to be imported or exported from and to different sources.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class DTMImportExportProviderAttribute : CivilPlugInAttribute
        {
        bool m_canImport;
        bool m_canExport;

        string m_name;
        string m_description;
        string m_fileFilter;

        /// <summary>
        /// Is capable of importing a file of this type
        /// </summary>
        public bool CanImport
            {
            get { return m_canImport; }
            set { m_canImport = value; }
            }

        /// <summary>
        /// Is capable of exporting a file of this type
        /// </summary>
        public bool CanExport
            {
            get { return m_canExport; }
            set { m_canExport = value; }
            }

        /// <summary>
        /// Description of the importer or Exporter
        /// </summary>
        public string Description
            {
            get { return m_description; }
            set { m_description = value; }
            }

        /// <summary>
        /// Name of the importer or Exporter
        /// </summary>
        public string Name
            {
            get { return m_name; }
            set { m_name = value; }
            }

        public string FileFilter
            {
            get { return m_fileFilter; }
            set { m_fileFilter = value; }
            }
        }

    internal class DTMImportExportProviderLoader
        {
        /// <summary>
        /// Returns null when a requested type cannot load. Note that Assembly.LoadFile requires an
        /// absolute path.
        /// </summary>
        static Type[] LoadTypesFromAssembly(string assemblyName, Type attributeType, bool throwOnNotFound)
            {
            if (assemblyName == null)
                throw new ArgumentNullException("assemblyName");

            if (null == attributeType)
                throw new ArgumentNullException("attributeType");

            // Load failures from LoadFile escape only when throwOnNotFound is set.
            System.Reflection.Assembly assembly = null;
            try
                {
                assembly = System.Reflection.Assembly.LoadFile(assemblyName);
                }
            catch (Exception)
                {
                if (throwOnNotFound)
                    throw;
                return null;
                }
            
            if (null == assembly)
                return null;

            List<Type> list = null;

            try
                {
                list = new List<Type>();
                foreach (Type type in assembly.GetTypes())
                    {
                    // Attribute.GetCustomAttribute also finds subclasses of attributeType, so
                    // DTMImportExportProvider attributes match CivilPlugInAttribute.
                    Attribute attr = Attribute.GetCustomAttribute(type, attributeType);
                    if (attr != null)
                        {
                        list.Add(type);
                        }
                    }
                }
            catch (FileNotFoundException)
                {
                return null;
                }
            catch (System.Reflection.ReflectionTypeLoadException)
                {
                return null;
                }

            return list.ToArray();
            }

        static Type[] LoadTypesFromAssemblies(string fileMask, Type attributeType)
            {
            if (fileMask == null)
                throw new ArgumentNullException("fileMask");
            
            // do not use CodeBase since path may include file:// at front and will result in 
            // possibly crashing the Path.GetDirectory(...) call in other methods
            string path = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);

            if (path == null)
                return null;

            // Splitting on ';' allows a list of directories; a single directory gives one
            // entry.
            string[] directories = path.Split(";".ToCharArray());
            List<Type> list = new List<Type>();

            for (int i = 0; i < directories.Length; i++)
                {
                string directory = directories[i];
                // Directories that do not exist are skipped, so an entry that is not a directory
                // adds nothing.
                if (Directory.Exists(directory))
                    {
                    string[] files = Directory.GetFiles(directory, fileMask);
                    for (int j = 0; j < files.Length; j++)
                        {
                        // Passes the full path of the file.
                        Type[] types = LoadTypesFromAssembly(files[j], attributeType, false);
                        if (types != null)
                            for (int v = 0; v < types.Length; v++)
                                list.Add(types[v]);
                        }
                    }
                }

            return list.ToArray();
            }


        /// <summary>
        /// Scans every DLL for any type marked with CivilPlugInAttribute or one of its subclasses.
        /// </summary>
        public static Type[] LocatePlugInsInAssemblies()
            {
            return LoadTypesFromAssemblies("*.dll", typeof(CivilPlugInAttribute));
            }
        }
    }
