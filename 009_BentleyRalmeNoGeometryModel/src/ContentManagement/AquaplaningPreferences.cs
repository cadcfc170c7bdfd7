/*
 * Keeps one shared preferences object that reads and writes an XML preferences file in the
 * session's preferences directory. Instance creates it on first use, and the constructor fetches
 * the session manager and builds the schema used for reading. LoadPreferences skips the root
 * element, deserializes the first inner element against that schema and stores the result, leaving
 * null on any handled failure. SavePreferences wraps a given instance in the same root element and
 * replaces the file. PreferencesData exposes the loaded instance's typed data.
 */
using System;
using System.IO;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.XML;
using System.Xml;
using Bentley.RalmeNo.CadSystem;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
	///----------------------------------------------------------------------------
	///<summary>
	///This class is the Aquaplaning Preferences class containing aquaplaning 
	///settings. 
	///</summary>
	///----------------------------------------------------------------------------
	public class AquaplaningPreferences
	{
        #region member Variables
        /// <summary>
        /// Created lazily by Instance and then reused for every later access.
        /// </summary>
        private static AquaplaningPreferences s_instance;
        /// <summary>
        /// Stays null until LoadPreferences reads a valid file or a caller sets
        /// PreferencesInstance.
        /// </summary>
        private LightweightInstance m_ecPreferences;
        private ISessionManager m_sessionManager;
        /// <summary>
        /// Passed to the XML reader in LoadPreferences; built once per shared object with version
        /// 1.0.
        /// </summary>
        private IECSchema m_schema;
        private const string PREFERENCES_SCHEMA_NAME = "AquaplaningWorkspacePreferences";
        private const string PREFERENCES_FILE_NAME = "AquaplaningWorkspacePreferences.xml";
        /// <summary>
        /// LoadPreferences expects this root element and SavePreferences writes it, so the two must
        /// agree.
        /// </summary>
        private const string XML_START_ELEMENT = "CIVIL_AQUAPLANING_PREFERENCES";

        #endregion
        private AquaplaningPreferences()
        {
            // Both load and save build their file path from this service's preferences directory.
            m_sessionManager = ServiceManager.Instance.GetService<ISessionManager>();
            m_schema = new ECSchema(PREFERENCES_SCHEMA_NAME, 1, 0, "bctdtmaq");
        }

        
        //-----------------------------------------------------------------------------------------
        ///<summary>
		/// Returns the Instance of a Preferences.
		///</summary>
		///<returns>An AquaplaningPreferences instance</returns>
        //-----------------------------------------------------------------------------------------
        public static AquaplaningPreferences Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new AquaplaningPreferences();
                }
                return s_instance;
            }
        }

        public AquaplaningPreferencesData PreferencesData 
        { 
            get 
            { 
                // Returns null when no preferences are loaded or the instance data is of another type.
                return m_ecPreferences == null ? null : m_ecPreferences.InstanceData as AquaplaningPreferencesData; 
            } 
        }
  
        public LightweightInstance PreferencesInstance 
        { 
            get 
            { 
                return m_ecPreferences; 
            } 
            set 
            { 
                m_ecPreferences = value; 
            } 
        }

        public IECSchema Schema 
        { 
            get 
            { 
                return m_schema; 
            } 
        }

        //-----------------------------------------------------------------------------------------
        ///<summary>
        /// Loads Aquaplaning preferences settings,
        ///</summary>
        //-----------------------------------------------------------------------------------------
        public void LoadPreferences()
        {
            IECInstance instance = null;
            try
            {
                string path = Path.Combine(m_sessionManager.PreferencesDirectoryPath, PREFERENCES_FILE_NAME);
                XmlSettings.CheckForSettingsSeed(path, "CIVIL_PREFS_CIVIL");
                if (File.Exists(path))
                {
                    FileStream fileStream = new FileStream(path, FileMode.Open);
                    XmlReader file = null;
                    try
                    {
                        file = XmlReader.Create(fileStream);
                        // Moves past the root element; a root with another name throws
                        // XmlException, which is caught below and leaves instance null.
                        file.ReadStartElement(XML_START_ELEMENT);
                        ECInstanceXmlReader deserializer = new ECInstanceXmlReader(m_schema);
                        // Returns the markup of the first child of the root, the serialized
                        // instance, as a string for the deserializer.
                        string prefs = file.ReadOuterXml();
                        try
                        {
                            // An ECObjectsException here is swallowed, so instance stays null.
                            instance = deserializer.Deserialize(prefs);
                        }
#pragma warning disable CA1031 // Do not catch general exception types
                        catch (Bentley.ECObjects.ECObjectsException) { }
#pragma warning restore CA1031 // Do not catch general exception types
                    }
                    catch (XmlException) { }
                    catch (InvalidOperationException) { }
                    finally
                    {
                        // The reader is null if XmlReader.Create threw before assigning it.
                        if (file != null)
                        {
                            file.Close();
                        }
                        // Runs in the finally block, so the stream is closed even when parsing
                        // fails.
                        fileStream.Close();
                    }
                }
            }
            catch (System.IO.IOException) { }
            catch (System.UnauthorizedAccessException) { }
            catch (System.Security.SecurityException) { }
            // Always overwrites the previous preferences: a missing or unreadable file, or an
            // instance that is not a LightweightInstance, results in null.
            m_ecPreferences = instance as LightweightInstance;
        }
        //-----------------------------------------------------------------------------------------
        ///<summary>
        /// Saves given Aquaplaning preferences settings,
        ///</summary>
        ///<param name="instance">Instance with Aquaplaning preferences settings</param>
        //-----------------------------------------------------------------------------------------
        public void SavePreferences(IECInstance instance)
        {
            try
            {
                // The instance is serialized to memory first, so the file's previous contents are
                // fully replaced only once serialization has completed.
                MemoryStream fileStream = new MemoryStream();
                // Writes into memory first; the file on disk is touched only after the whole
                // document is built.
                XmlWriter file = XmlWriter.Create(fileStream);
                file.WriteStartDocument();
                file.WriteStartElement(XML_START_ELEMENT);
                // This attribute is ignored when loading, because ReadStartElement checks only the
                // element name.
                file.WriteAttributeString("section", "AquaplaningPrefs");
                ECInstanceXmlWriter serializer = new ECInstanceXmlWriter();
                serializer.Serialize(file, instance);
                file.WriteEndElement();
                file.WriteEndDocument();
                // Closing flushes the writer into the memory stream; without this, ToArray could
                // return incomplete XML.
                file.Close();
                // Creates the file or fully overwrites the old one with the finished document.
                File.WriteAllBytes(Path.Combine(m_sessionManager.PreferencesDirectoryPath, PREFERENCES_FILE_NAME), fileStream.ToArray());
                fileStream.Close();
            }
            catch (System.NullReferenceException) { throw; }
        }
    }
}
