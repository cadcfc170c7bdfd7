/*
 * Lazily created singleton that gives manipulators their sprites and appearance preferences.
 * Sprites are kept in pairs of normal and hot native pointers. An integer switch picks one by the
 * numeric value of ManipulatorSprite, and the public GetSprite chooses the normal or hot set from
 * the select state, wrapping a non-null result in an MstnSprite. Preferences live in an ECObjects
 * lightweight instance: LoadPreferences reads it from an XML file in the session's preferences
 * directory or falls back to a default instance, and SavePreferences writes one back to that file.
 * The color, font and size getters all read through Preferences, so an instance must be loaded
 * before they are used.
 */
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.Presentation;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using System;
using System.IO;
using System.Security;
using System.Security.Permissions;
using System.Xml;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Dgn
{
    public partial class MstnManipulatorUtils : IManipulatorUtils, IPreferencesProvider
    {
        /// <summary>
        /// Created on the first read of Instance and then reused for all later reads.
        /// </summary>
        private static MstnManipulatorUtils s_instance;
        /// <summary>
        /// Each sprite field has a hot partner below; GetSprite(int) returns the plain ones and
        /// GetHotSprite returns the hot ones.
        /// </summary>
        private unsafe Bentley.DgnPlatform.ISprite* m_padLockOpenSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_padLockOpenHotSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_padLockCloseSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_padLockCloseHotSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_menuSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_menuHotSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_handDirectionClockWiseSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_handDirectionClockWiseHotSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_handDirectionCounterClockWiseSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_handDirectionCounterClockWiseHotSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_positionUnlockSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_positionUnlockHotSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_positionLockSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_positionLockHotSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_starSprite;
        private unsafe Bentley.DgnPlatform.ISprite* m_starHotSprite;
        /// <summary>
        /// Schema handed to the XML reader when the preferences file is deserialized.
        /// </summary>
        private ECSchema m_schema;
        /// <summary>
        /// Class used for the fallback instance in LoadSettings, for GetDefaultPreferences and as
        /// the Class property.
        /// </summary>
        private LightweightClass m_preferencesClass;
        /// <summary>
        /// Current preferences read by every appearance getter; LoadSettings sets it, and
        /// SavePreferences does not change it.
        /// </summary>
        private LightweightInstance m_preferencesInstance;
        /// <summary>
        /// Combined with the session's preferences directory in both SavePreferences and
        /// LoadSettings, so both work on the same file.
        /// </summary>
        private static string PREFERENCE_FILE_NAME = "CivilManipulatorPreferences.xml";

        public static MstnManipulatorUtils Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new MstnManipulatorUtils();
                }
                return s_instance;
            }
        }

        /// <summary>
        /// Registers this object as a workspace preferences provider.
        /// </summary>
        public void Initialize()
        {
            // Adds this object to the workspace preferences providers so PreferencesManager can
            // reach its class and instances.
            PreferencesManager.Instance.AddWorkspacePreferencesProvider(this);
        }

		/// <summary>
		/// Maps the numeric value of a ManipulatorSprite to its normal sprite field. For example, 8
		/// returns m_positionLockSprite and 9 returns m_positionUnlockSprite. The value 0, the
		/// values 4 and 5, and any number not listed return null.
		/// </summary>
		private unsafe Bentley.DgnPlatform.ISprite* GetSprite(int sprite)
		{
			Bentley.DgnPlatform.ISprite* result;
			switch (sprite)
			{
				// Zero is listed explicitly, but it ends the same way as the default case.
				case 0:
					result = null;
					break;
				case 1:
					result = this.m_padLockOpenSprite;
					break;
				case 2:
					result = this.m_padLockCloseSprite;
					break;
				case 3:
					result = this.m_menuSprite;
					break;
				case 6:
					result = this.m_handDirectionClockWiseSprite;
					break;
				case 7:
					result = this.m_handDirectionCounterClockWiseSprite;
					break;
				case 8:
					result = this.m_positionLockSprite;
					break;
				case 9:
					result = this.m_positionUnlockSprite;
					break;
				case 10:
					result = this.m_starSprite;
					break;
				default:
					result = null;
					break;
			}
			return result;
		}

        /// <summary>
        /// This function returns the mstn manipulator sprite for a given ManipulatorSprite type. The caller does NOT own the Microstation ISprite.
        /// </summary>
        /// <param name="sprite">The identifier for the required sprite type.</param>
        /// <returns>The sprite for the given identifier.</returns>
        public virtual ISprite GetSprite(ManipulatorControlsSelectState selectedState, ManipulatorSprite sprite)
		{
			// The integer cast means the ManipulatorSprite values must match the case numbers in
			// both GetSprite(int) and GetHotSprite.
			unsafe
			{
				Bentley.DgnPlatform.ISprite* nativeSprite;
				// Only the unselected state (None) uses the normal sprite; every other select state gets the hot
				// variant.
				if (selectedState == ManipulatorControlsSelectState.None)
				{
					nativeSprite = this.GetSprite((int)sprite);
				}
				else
				{
					nativeSprite = this.GetHotSprite((int)sprite);
				}
				MstnSprite result;
				// A null native pointer gives a null result rather than an empty wrapper, so
				// callers must check for null before drawing.
				if (nativeSprite != null)
				{
					result = new MstnSprite(nativeSprite, false);
				}
				else
				{
					result = null;
				}
				return result;
			}
		}

        /// <summary>
        /// Normal Manipulator color based on the Application's default color selection
        /// </summary>
        public virtual TransparentColor NormalManipulatorColor
        {
            get
            {
                // Like every appearance getter below, this reads through Preferences, so it throws
                // NullReferenceException when no preferences instance is loaded or its data is not
                // MstnManipulatorPreferences.
                return Preferences.NormalManipulatorColor;
            }
        }

        /// <summary>
        /// The color for manipulators in the ReadOnly state
        /// </summary>
        public virtual TransparentColor ReadOnlyManipulatorColor
        {
            get
            {
                return Preferences.ReadOnlyManipulatorColor;
            }
        }

        /// <summary>
        ///The default color for selected manipulators in the property pane.
        /// </summary>
        public virtual TransparentColor SelectedInPropertyPaneManipulatorColor
        {
            get
            {
                return Preferences.SelectedInPropertyPaneManipulatorColor;
            }
        }

        /// <summary>
        /// The default color for selected manipulators. 
        /// </summary>
        public virtual TransparentColor SelectedManipulatorColor
        {
            get
            {
                return Preferences.SelectedManipulatorColor;
            }
        }

        /// <summary>
        /// The default color for passive manipulators. 
        /// </summary>
        public virtual TransparentColor PassiveManipulatorColor
        {
            get
            {
                return Preferences.PassiveManipulatorColor;
            }
        }

        /// <summary>
        /// The Default font for ManipulatorText.
        /// </summary>

        public virtual string ManipulatorFont
        {
            get
            {
                // Reads the font name stored in the loaded preferences instance.
                return Preferences.ManipulatorFont;
            }
        }

        /// <summary>
        /// The Default size for Manipulator's text sprites.
        /// </summary>
        public virtual double ManipulatorFontSize
        {
            get
            {
                return Preferences.ManipulatorFontSize;
            }
        }

        /// <summary>
        /// The Default Manipulator size.
        /// </summary>
        public virtual double ManipulatorSize
        {
            get
            {
                // Reads the size stored in the loaded preferences instance; nothing here scales or
                // clamps it.
                return Preferences.ManipulatorSize;
            }
        }

        /// <summary>
        ///  Set to TRUE if we are to use the shaded versions of the manipulators.
        /// </summary>
        public virtual bool UseShadedManipulators
        {
            get
            {
                return Preferences.UseShadedManipulators;
            }
        }

        /// <summary>
        /// The Default Manipulator Transparency
        /// </summary>
        public virtual double ManipulatorTransparency
        {
            get
            {
                return Preferences.ManipulatorTransparency;
            }
        }

        /// <summary>
        /// Gets the schema class for the manipulator utility preferences.
        /// </summary>
        public virtual IECClass Class
        {
            get
            {
                // This is the same class that GetDefaultPreferences and the LoadSettings fallback
                // create instances from.
                return m_preferencesClass;
            }
        }

        /// <summary>
        /// Gets an instance whose property values will be used when calculating Manipulator placement and Appearance.
        /// </summary>
        /// <returns>The set instance.</returns>
        public virtual IECInstance GetPreferences()
        {
            // Returns the object the appearance getters read from; before LoadPreferences has run,
            // this is whatever the field already holds.
            return m_preferencesInstance;
        }

        /// <summary>
        /// Gets an instance whose property values will be a default.
        /// </summary>
        /// <returns>The default instance.</returns>
        public virtual IECInstance GetDefaultPreferences()
        {
            // Creates a new instance with the class defaults on each call and leaves the current
            // preferences untouched.
            return m_preferencesClass.CreateInstance();
        }

        /// <summary>
        /// Save an new instance of values as the values to be used when calculating Manipulator placement and appearance.
        /// </summary>
        /// <param name="instance">The preferences.</param>
        public virtual void SavePreferences(IECInstance instance)
        {
            // Writes a CIVIL_PREFERENCES root element with a section attribute of CivilPrompt and
            // the serialized instance inside it. The loaded preferences are not updated, so the
            // saved values only take effect after LoadPreferences reads the file back.
            XmlWriter xmlStream = null;
            FileStream fs = null;
            ECInstanceXmlWriter writer = null;
            String fileName = null;
            fs = null;
            xmlStream = null;
            writer = null;
            try
            {
                // Builds the same path LoadSettings reads. A null dereference here or later in the
                // block is caught below, so the save ends silently; other exceptions, such as I/O
                // errors, reach the caller.
                fileName = Path.Combine(((IPreferencesPathProvider)ServiceManager.Instance.GetService<ISessionManager>()).PreferencesDirectoryPath, PREFERENCE_FILE_NAME);
                // FileMode.Create replaces an existing preferences file or creates a new one.
                fs = new FileStream(fileName, FileMode.Create);
                xmlStream = XmlWriter.Create(fs);
                xmlStream.WriteStartDocument();
                xmlStream.WriteStartElement("CIVIL_PREFERENCES");
                xmlStream.WriteAttributeString("section", "CivilPrompt");
                writer = new ECInstanceXmlWriter();
                writer.Serialize(xmlStream, instance);
                xmlStream.WriteEndElement();
                xmlStream.WriteEndDocument();
                // Closing the XmlWriter flushes its buffered output; the FileStream is then closed
                // on its own line.
                xmlStream.Close();
                fs.Close();
                using (FileStream fileStream = fs) ;
            }
            catch (NullReferenceException)
            {
            }
        }

        /// <summary>
        /// Load the preferences from the preferences file.
        /// </summary>
        public virtual void LoadPreferences()
        {
            // Load all settings.
            LoadSettings();
        }

        /// <summary>
        /// Same keys as GetSprite(int), but it returns the hot variant of each sprite. The two
        /// switches must be kept in step when a sprite is added.
        /// </summary>
        private unsafe Bentley.DgnPlatform.ISprite* GetHotSprite(int sprite)
        {
            Bentley.DgnPlatform.ISprite* result;
            switch (sprite)
            {
                case 0:
                    result = null;
                    break;
                case 1:
                    result = this.m_padLockOpenHotSprite;
                    break;
                case 2:
                    result = this.m_padLockCloseHotSprite;
                    break;
                case 3:
                    result = this.m_menuHotSprite;
                    break;
                case 6:
                    result = this.m_handDirectionClockWiseHotSprite;
                    break;
                case 7:
                    result = this.m_handDirectionCounterClockWiseHotSprite;
                    break;
                case 8:
                    result = this.m_positionLockHotSprite;
                    break;
                case 9:
                    result = this.m_positionUnlockHotSprite;
                    break;
                case 10:
                    result = this.m_starHotSprite;
                    break;
                default:
                    result = null;
                    break;
            }
            return result;
        }

        /// <summary>
        /// Reads the preferences file only if it exists. It expects a CIVIL_PREFERENCES root and
        /// deserializes the first element inside it against m_schema. A missing file, malformed
        /// XML, a failed EC deserialization or a caught I/O or permission error all leave instance
        /// null, and the class defaults are then used.
        /// </summary>
        private void LoadSettings()
        {
            XmlReader xmlStream = null;
            FileStream fs = null;
            IECInstance instance = null;
            String fileName = null;
            String xmlString = null;
            ECInstanceXmlReader reader = null;
            fs = null;
            xmlStream = null;
            xmlString = null;
            instance = null;
            try
            {
                fileName = Path.Combine(((IPreferencesPathProvider)ServiceManager.Instance.GetService<ISessionManager>()).PreferencesDirectoryPath, PREFERENCE_FILE_NAME);
                // When the file is absent, nothing is read and the fallback below supplies a
                // default instance.
                if (File.Exists(fileName))
                {
                    fs = new FileStream(fileName, FileMode.Open);
                    xmlStream = null;
                    try
                    {
                        xmlStream = XmlReader.Create(fs);
                        // Throws XmlException if the root element is not CIVIL_PREFERENCES; the
                        // outer catch handles that.
                        xmlStream.ReadStartElement("CIVIL_PREFERENCES");
                        reader = new ECInstanceXmlReader(m_schema);
                        try
                        {
                            // Reads the whole first child element as text; the section attribute
                            // written by SavePreferences is not checked.
                            xmlString = xmlStream.ReadOuterXml();
                            try
                            {
                                // A deserialization failure is swallowed, which leaves instance
                                // null so that the defaults are used.
                                instance = reader.Deserialize(xmlString);
                            }
                            catch (ECObjectsException)
                            {
                            }
                        }
                        catch (XmlException)
                        {
                            xmlStream.Close();
                        }
                        finally
                        {
                            xmlStream.Close();
                        }
                    }
                    catch (XmlException)
                    {
                        xmlStream.Close();
                    }
                    catch (InvalidOperationException)
                    {
                    }
                    finally
                    {
                        // The file stream is closed on every path once it has been opened.
                        if (fs != null)
                        {
                            fs.Close();
                            using (FileStream fileStream = fs) ;
                        }
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (SecurityException)
            {
            }
            // Any failure above ends here with a fresh instance of the preferences class.
            if (instance == null)
            {
                instance = m_preferencesClass.CreateInstance();
            }
            // Only a LightweightInstance is kept; any other IECInstance type makes the field null.
            m_preferencesInstance = instance as LightweightInstance;
        }

        private MstnManipulatorPreferences Preferences
        {
            get
            {
                // The as cast returns null if the instance data is not MstnManipulatorPreferences,
                // and every getter then throws when it reads through the null result.
                return m_preferencesInstance.InstanceData as MstnManipulatorPreferences;
            }
        }
    }
}
