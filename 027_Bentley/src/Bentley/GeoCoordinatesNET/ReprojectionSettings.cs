/*
 * Defines the reprojection settings data model and the UI that edits it.
 * ReprojectionSettingsECObjects lazily builds one EC schema with a single Settings class and
 * registers itself as a schema locater, so lookups of GeoReprojectSettings resolve to it. It also
 * reads and writes settings instances as binary streams chosen by a configuration variable and a
 * file name. ReprojectionSettingsPanel shows a set of such instances in a property pane that fills
 * the panel, and ReprojectionSettingsForm wraps that panel with OK and Cancel buttons as a modal
 * dialog. Default instances for reference attachments and for reprojection are kept apart, and
 * each is replaced only when the new one differs.
 */
namespace Bentley.GeoCoordinatesNET {
  using System;
  using System.Runtime.InteropServices;

// Reproj Settings
public class ReprojectionSettingsPanel : System.Windows.Forms.Panel {

	/// <summary>
	/// The panel's only child control; Initialize creates it, so it is null until a constructor has
	/// run.
	/// </summary>
	private Bentley.ECObjects.UI.ECPropertyPane		m_propertyPane;

	/// <summary>
	/// Wraps the single instance in a list and that list in a list set, the shape the property pane
	/// takes, then shares Initialize with the other constructor; on failure the panel is disposed
	/// before the exception propagates.
	/// </summary>
	public ReprojectionSettingsPanel (Bentley.ECObjects.Instance.IECInstance settings)
        {
            bool success = false;
            try
            {
                Bentley.ECObjects.Instance.ECInstanceListSet settingsListSet;
                Bentley.ECObjects.Instance.ECInstanceList settingsList = new Bentley.ECObjects.Instance.ECInstanceList();
                settingsListSet = new Bentley.ECObjects.Instance.ECInstanceListSet();
                settingsList.Add(settings);
                settingsListSet.Add(settingsList);
                Initialize(settingsListSet);
                success = true;
            }
            finally
            {
                if (!success)
                    base.Dispose(true);
            }

	}
	public ReprojectionSettingsPanel (Bentley.ECObjects.Instance.ECInstanceListSet settings)
        {
            bool success = false;
            try
            {
                Initialize(settings);
                success = true;
            }
            finally
            {
                if (!success)
                    base.Dispose(true);
            }

	}

	private void Initialize (Bentley.ECObjects.Instance.ECInstanceListSet settings) {

		m_propertyPane = new Bentley.ECObjects.UI.ECPropertyPane(null, null, null, "RepSettings", false, false, false, null, 1000);

		m_propertyPane.Dock = System.Windows.Forms.DockStyle.Fill;
		m_propertyPane.SetInstanceListSet(settings); 

		// Layout is suspended while the pane is added, so its fill docking is applied once when
		// ResumeLayout runs.
		this.SuspendLayout();
		this.Controls.Add(m_propertyPane);
		this.ResumeLayout();
	}
}

[Bentley.UI.Attributes.DialogInformationAttribute (
	OpenKeyin="NEEDSWORK_OPENKEYIN",
	CloseKeyin="",
	EnglishTitle="Reprojection Settings",
	FeatureTrackingId						= "d35dbd04-3aa8-11e4-983b-6894231a2840",
	SourceFile										= "$Source: DgnGeoCoord/ReprojectionSettings.cpp $"
)]

public class ReprojectionSettingsForm : System.Windows.Forms.Form {

        private System.Windows.Forms.Button m_okButton;
        private System.Windows.Forms.Button m_cancelButton;
        private System.Windows.Forms.Panel m_bottomPanel;

        private ReprojectionSettingsPanel m_reprojectionSettingsPanel;

        /// <summary>
        /// FeatureTrackOpen is reached only after the controls are built; if building or tracking
        /// throws, the form is disposed before the exception escapes.
        /// </summary>
        public ReprojectionSettingsForm(Bentley.ECObjects.Instance.ECInstanceListSet settings, string nameKey)
        {
            bool success = false;
            try
            {
                InitializeComponent(settings, nameKey);
                Bentley.UI.Attributes.DialogInformation.FeatureTrackOpen(this);
                success = true;
            }
            finally
            {
                if (!success)
                    base.Dispose(true);
            }

        }

        /// <summary>
        /// nameKey is both the form's Name and the lookup key for its localized title. The
        /// fill-docked settings panel is added before the bottom-docked button panel; WinForms
        /// docks the last-added control first, so the button strip claims the bottom and the
        /// settings panel fills the rest.
        /// </summary>
        public void InitializeComponent(Bentley.ECObjects.Instance.ECInstanceListSet settings, string nameKey) {


		Name = nameKey;
                Text = GeoCoordinateLocalization.GetLocalizedString(nameKey);

                m_reprojectionSettingsPanel = new ReprojectionSettingsPanel(settings);
                m_reprojectionSettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill;

        	System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager
                    (typeof(ReprojectionSettingsForm));

		// okButton
		m_okButton = new System.Windows.Forms.Button();
		resources.ApplyResources(m_okButton, "OkButton");
        m_okButton.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
        m_okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
        m_okButton.TabIndex = 10;
        m_okButton.Text = GeoCoordinateLocalization.GetLocalizedString("Ok");

		// cancelButton
		m_cancelButton = new System.Windows.Forms.Button();
		resources.ApplyResources(m_cancelButton, "CancelButton");
        m_cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
        m_cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        m_cancelButton.TabIndex = 11;
        m_cancelButton.Text = GeoCoordinateLocalization.GetLocalizedString("Cancel");

		// bottomPanel
		m_bottomPanel = new System.Windows.Forms.Panel();
		resources.ApplyResources(m_bottomPanel, "BottomPanel");
        m_bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom;

		m_bottomPanel.SuspendLayout();
		m_bottomPanel.Controls.Add(m_okButton);
		m_bottomPanel.Controls.Add(m_cancelButton);
		m_bottomPanel.ResumeLayout();

		// ReprojectionSettingsDialog
		SuspendLayout();

		Controls.Add(m_reprojectionSettingsPanel);
		Controls.Add(m_bottomPanel);

		Size = new System.Drawing.Size(400, 310);

		ResumeLayout();
	}

	/// <summary>
	/// Shows the form modally and returns OK or Cancel from the buttons' DialogResult values;
	/// closing the window another way yields Cancel.
	/// </summary>
	public System.Windows.Forms.DialogResult ShowSettingsDialog () {
		return ShowDialog();
	}
}

public partial class ReprojectionSettingsECObjects :
	Bentley.ECObjects.Schema.IECSchemaLocater {

	/// <summary>
	/// Each settings kind pairs a configuration variable with a fallback file name, and the
	/// matching Set method passes both to WriteSettings as a pair.
	/// </summary>
	private		static string	s_ReferenceConfigVar    = "MS_GEOCOORDINATE_REFSETTINGS";
	private		static string	s_ReferenceFileName	= "refReprojectionSettings.ecxml";

	private		static string	s_ReprojectionConfigVar = "MS_GEOCOORDINATE_REPROJECTIONSETTINGS";
	private		static string	s_ReprojectionFileName	= "reprojectSettings.ecxml";

	private Bentley.ECObjects.Schema.IECSchema	m_schema;
	private Bentley.ECObjects.Schema.IECClass	m_ecClass;
        /// <summary>
        /// Cached default instances; each Set method replaces its field only when the new instance
        /// differs from the current default.
        /// </summary>
        private Bentley.ECObjects.Instance.IECInstance m_defaultRefSettingsInstance;
        private Bentley.ECObjects.Instance.IECInstance m_defaultReprojectionSettingsInstance;
        private static ReprojectionSettingsECObjects s_instance;

        /// <summary>
        /// Created on first access and registered as a schema locater at the same moment, so
        /// LocateSchema can answer for GeoReprojectSettings from then on.
        /// </summary>
        public static ReprojectionSettingsECObjects Instance
        {
            get
            {
                if (null == s_instance)
                {
                    s_instance = new ReprojectionSettingsECObjects();

                    Bentley.ECObjects.ECObjects.AddSchemaLocater(s_instance);
                }

                return s_instance;
            }
        }

        /// <summary>
        /// Labels each property with the localized text for its own name and gives it a pane
        /// priority; a display attribute, such as the Yes/No or Never/Always/IfLarge strings, is
        /// attached only when one is passed, while StrokeTolerance passes null.
        /// </summary>
        private Bentley.ECObjects.Schema.ECProperty CreateProperty (string propertyName, Bentley.ECObjects.Schema.IECType propertyType, int priority, Bentley.ECObjects.Instance.IECInstance displayAttribute)
        {
		Bentley.ECObjects.Schema.ECProperty property;

		property = new Bentley.ECObjects.Schema.ECProperty (propertyName, propertyType);
		property.DisplayLabel = GeoCoordinateLocalization.GetLocalizedString(propertyName);
		Bentley.ECObjects.UI.ECPropertyPane.SetPriority (property, priority);
		if (null != displayAttribute) 
			property.SetCustomAttribute (displayAttribute);
		return property;
	}

        private static string SETTINGS_SCHEMA_NAME = "GeoReprojectSettings";

        public Bentley.ECObjects.Schema.IECClass ECClass
        {
            get
            {
                // m_ecClass is set only inside the Schema getter, so reading Schema is what builds
                // it.
                if (null == m_ecClass)
                    _ = Schema; // just to make sure its initialized

                return m_ecClass;
            }
        }

        public Bentley.ECObjects.Schema.IECSchema Schema
        {
            get
            {
                // Built once: the category, the Yes/No boolean labels and the integer labels are
                // made first, then the schema, one Settings class and the twelve properties added
                // to that class.
                if (null == m_schema)
                {
                    Bentley.ECObjects.Instance.IECInstance categoryDisplay;
                    Bentley.ECObjects.Instance.IECInstance boolStrings;
                    Bentley.ECObjects.Instance.IECInstance intStrings;
                    categoryDisplay = Bentley.ECObjects.UI.ECPropertyPane.CreateCategory("ReprojectionSettings", GeoCoordinateLocalization.GetLocalizedString("ReprojectionSettings"), null, 200000, true);

                    boolStrings = Bentley.ECObjects.UI.ECPropertyPane.CreateBooleanDisplayStringsAttribute(GeoCoordinateLocalization.GetLocalizedString("Yes"), GeoCoordinateLocalization.GetLocalizedString("No"));

                    // Integer settings use three stored values mapped by position to labels: 0
                    // shows as Never, 1 as Always, 2 as IfLarge.
                    int[] intValues = { 0, 1, 2 };
                    string[] intDisplayStrings = { 
                        GeoCoordinateLocalization.GetLocalizedString("Never"),
                        GeoCoordinateLocalization.GetLocalizedString("Always"),
                        GeoCoordinateLocalization.GetLocalizedString("IfLarge") 
                    };     
                    intStrings = Bentley.ECObjects.UI.ECPropertyPane.CreateStandardIntValuesAttribute(true, intDisplayStrings, intValues);

                    // Create the Schema 
                    m_schema = new Bentley.ECObjects.Schema.ECSchema(SETTINGS_SCHEMA_NAME, 1, 0, "GeoReproj");

                    // Create the ECClasses
                    m_ecClass = new Bentley.ECObjects.Schema.ECClass("Settings");
                    Bentley.ECObjects.UI.ECPropertyPane.SetCategory(m_ecClass, categoryDisplay);
                    Bentley.ECObjects.UI.ECPropertyPane.SetCategory(m_ecClass, categoryDisplay);

                    // add the classes to the schema
                    m_schema.AddClass(m_ecClass);

                    Bentley.ECObjects.Schema.IECProperty property;
                    // Priorities fall from 2000 to 600 in the order the properties are added,
                    // except ReprojectElevation, added last with 800, between StrokeCurves at 900
                    // and PostStrokeLinear at 600.
                    property = CreateProperty("StrokeTolerance", Bentley.ECObjects.ECObjects.DoubleType, 2000, null);
                    m_ecClass.Add(property);

                    property = CreateProperty("CellElements", Bentley.ECObjects.ECObjects.IntegerType, 1900, intStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("MultilineTextElements", Bentley.ECObjects.ECObjects.IntegerType, 1700, intStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("RotateCells", Bentley.ECObjects.ECObjects.BooleanType, 1600, boolStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("ScaleCells", Bentley.ECObjects.ECObjects.BooleanType, 1500, boolStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("RotateText", Bentley.ECObjects.ECObjects.BooleanType, 1300, boolStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("ScaleText", Bentley.ECObjects.ECObjects.BooleanType, 1200, boolStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("StrokeArcs", Bentley.ECObjects.ECObjects.IntegerType, 1100, intStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("StrokeEllipses", Bentley.ECObjects.ECObjects.IntegerType, 1000, intStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("StrokeCurves", Bentley.ECObjects.ECObjects.IntegerType, 900, intStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("PostStrokeLinear", Bentley.ECObjects.ECObjects.BooleanType, 600, boolStrings);
                    m_ecClass.Add(property);

                    property = CreateProperty("ReprojectElevation", Bentley.ECObjects.ECObjects.BooleanType, 800, boolStrings);
                    m_ecClass.Add(property);
                }

                return m_schema;
            }
        }

        public virtual Bentley.ECObjects.Schema.IECSchema LocateSchema (string schemaName, int versionMajor, int versionMinor, Bentley.ECObjects.Schema.SchemaMatchType matchType, Bentley.ECObjects.Schema.IECSchema parentSchema, object context)
        {
            // Only the exact, case-sensitive name GeoReprojectSettings resolves; the requested
            // version, match type and context are ignored, so any version request gets this 1.0
            // schema.
            return schemaName.Equals(SETTINGS_SCHEMA_NAME) ? Schema : null;
        }

	// Set low priority - so Microstation application will take precedence if it is hosting this dll. 
	// (if both use the same AppData config variable, we want to go with the Microstation one)
        public virtual int GetPriority (object context)
        {
            return 100;
        }

        /// <summary>
        /// Carries a match out of a traversal callback: FindECXAttribute stores the Settings
        /// instance it accepts in m_foundInstance.
        /// </summary>
        public class ECXATraverseArg
        {
            public Bentley.ECObjects.Instance.IECInstance m_foundInstance;

            public ECXATraverseArg()
            {
                m_foundInstance = null;
            }
        }

        public bool FindECXAttribute(Bentley.ECObjects.Instance.IECInstance ecInstance, IntPtr xAttrHandle, object userObj)
        {
            // Matches by reference to the cached class object, so only instances built from this
            // schema's Settings class are accepted; userObj must be an ECXATraverseArg or the cast
            // throws.
            if (ecInstance.ClassDefinition == m_ecClass)
            {
                ((ECXATraverseArg)userObj).m_foundInstance = ecInstance;
                UpgradeInstance(ecInstance);
                return true;
            }

            return false;
        }

        // save the incoming ReprojectionSettings as the default. If we're saving to disk, also write it out.
        public void SetDefaultReferenceSettingsInstance(Bentley.ECObjects.Instance.IECInstance newSettings, bool saveToDisk)
        {
            // A null argument leaves the default unchanged. When no default exists yet, or
            // GetInstanceDifferences reports any change, the new instance is stored and, if
            // requested, written; an identical instance is neither stored nor written.
            if (null != newSettings)
            {
                Bentley.ECObjects.Instance.IECInstance oldSettings = GetDefaultReferenceSettingsInstance();
                if ((null == oldSettings) || (!Bentley.ECObjects.Instance.ECInstanceDifferences.GetInstanceDifferences(oldSettings, newSettings).IsEmpty))
                {
                    // The new settings are different than the current ones. That's a change.
		    m_defaultRefSettingsInstance = newSettings;

                    if (saveToDisk)
                        WriteSettings(m_defaultRefSettingsInstance, s_ReferenceConfigVar, s_ReferenceFileName);
                }
            }
        }

        // save the incoming ReprojectionSettings as the default. If we're saving to disk, also write it out.
        public void SetDefaultReprojectionSettingsInstance(Bentley.ECObjects.Instance.IECInstance newSettings, bool saveToDisk)
        {
            // Same rules as SetDefaultReferenceSettingsInstance, using the reprojection field,
            // configuration variable and file name.
            if (null != newSettings)
            {
                Bentley.ECObjects.Instance.IECInstance oldSettings = GetDefaultReprojectionSettingsInstance();
                if ((null == oldSettings) || (!Bentley.ECObjects.Instance.ECInstanceDifferences.GetInstanceDifferences(oldSettings, newSettings).IsEmpty))
                {
                    // The new settings are different than the current ones. That's a change.
                    m_defaultReprojectionSettingsInstance = newSettings;

                    if (saveToDisk)
                        WriteSettings(m_defaultReprojectionSettingsInstance, s_ReprojectionConfigVar, s_ReprojectionFileName);
                }
            }
        }
 
        public void UpgradeInstance (Bentley.ECObjects.Instance.IECInstance ecSettings)
        {
            // An instance without a ReprojectElevation value gets 0 written to it, so every
            // instance read or found here has that property set; existing values are left alone.
            Bentley.ECObjects.Instance.IECPropertyValue v = ecSettings.GetPropertyValue("ReprojectElevation");
            if (null == v || v.IsNull)
                ecSettings["ReprojectElevation"].IntValue = 0; 
        }

        public Bentley.ECObjects.Instance.IECInstance ReadSettings (string configVarName, string defaultFileName)
        {
            Bentley.ECObjects.Instance.IECInstance newInstance;
            // A null stream makes the method return null; otherwise the instance is deserialized
            // against this schema and upgraded, and the stream is closed even if deserializing
            // throws, in which case the exception propagates.
            System.IO.Stream inStream = OpenSettingsStream (configVarName, defaultFileName, false);
            if (null != inStream) {
                // Going through Instance builds the singleton and registers the locater if needed
                // before deserializing.
                Bentley.ECObjects.Schema.IECSchema schema = ReprojectionSettingsECObjects.Instance.Schema;
                newInstance = null;

                try {
                    Bentley.ECObjects.Instance.ECInstanceBinaryReader binaryReader = new Bentley.ECObjects.Instance.ECInstanceBinaryReader();
                    newInstance = binaryReader.DeserializeInstance (inStream, schema);
                    UpgradeInstance (newInstance);
                }
                finally {
                    inStream.Close();
                }

                return newInstance;
            }

            return null;
        }

        public void WriteSettings (Bentley.ECObjects.Instance.IECInstance instance, string configVarName, string defaultFileName)
        {
            // The true argument asks OpenSettingsStream for a stream to write; a null stream skips
            // writing silently, and the stream is closed even if serializing throws.
            System.IO.Stream outStream = OpenSettingsStream (configVarName, defaultFileName, true);

            if (null != outStream) {
                try {
                    Bentley.ECObjects.Instance.ECInstanceBinaryWriter binaryWriter = new Bentley.ECObjects.Instance.ECInstanceBinaryWriter();
                    binaryWriter.SerializeInstance (outStream, instance);
                }
                finally {
                    outStream.Close();
                }
            }
        }

        // return true if we should "put settings on model". Two conditions for that:
        // 1) the model does not have settings on it yet
        // 2) OR the DgnModel already has settings on it, and they are different than the new ones.
        public unsafe bool HasDifferences(Bentley.DgnPlatform.DgnModelRef* modelRef, Bentley.ECObjects.Instance.IECInstance newSettings)
        {
            // Compares property values with GetInstanceDifferences; an empty difference set means
            // the model already holds equal settings, and false is returned.
            Bentley.ECObjects.Instance.IECInstance oldSettings = GetReprojectionSettingsInstance (modelRef);
            if (null == oldSettings)
                return true;

            return (!Bentley.ECObjects.Instance.ECInstanceDifferences.GetInstanceDifferences(oldSettings, newSettings).IsEmpty);
        }

        public unsafe int SaveDefaultSettingsToReference(Bentley.DgnPlatform.DgnModelRef* modelRef)
        {
            // Passes the current default reference settings to PutSettingsOnAttachment and returns
            // its status unchanged.
            return PutSettingsOnAttachment(modelRef, GetDefaultReferenceSettingsInstance());
        }
    }
}
