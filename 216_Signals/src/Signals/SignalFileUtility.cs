/*
 * Models two XML files and loads each as a lazily created shared instance. SignalCellMapping lists
 * the cells that can be placed for each pay item type name. It is read from the standards data
 * location or, failing that, from a file the user picks, and GetSignalCells and GetLibrary answer
 * lookups from it. SignalPatternDatabase holds named SignalPattern entries, each a saved set of
 * placement settings and pay items. It finds its file through a saved user setting, then the
 * standards location, then a save dialog, and SaveSignalPattern writes the whole list back to that
 * file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.IO;
using System.Windows.Forms;

// "SignalCellMapping.xml"
// "SignalPayItemDatabase.mdb"
// "SignalPatternDatabase.xml"

namespace Signals
{
	/// <summary>
	/// One placeable cell, stored as an attribute-only XML element; the dimension values stay
	/// strings exactly as written in the file.
	/// </summary>
	public class SignalCell
	{
		public override string ToString()
		{
			return Name;
		}

		[XmlAttribute]
		public String Name { get; set; }

		[XmlAttribute]
		public String Description { get; set; }

		[XmlAttribute]
		public String PipeRadius { get; set; }

		[XmlAttribute]
		public String ArmLengthY { get; set; }

		[XmlAttribute]
		public String ArmLengthX { get; set; }

		[XmlAttribute]
		public String ColWidth { get; set; }

		[XmlAttribute]
		public String ArmRadiusX { get; set; }

		[XmlAttribute]
		public String ArmRadiusY { get; set; }
	} // class SignalCell

	/// <summary>
	/// Groups cells under a name that GetSignalCells matches against a pay item type's display
	/// name; each SignalCell child element becomes one list entry.
	/// </summary>
	public class SignalCellType
	{
		public override string ToString()
		{
			return Name;
		}

		[XmlAttribute]
		public String Name { get; set; }

		[XmlElement("SignalCell")]
		public List<SignalCell> SignalCells { get; set; }
	} // class SignalCellType

	[Serializable()]
	[XmlRoot("SignalCellMapping")]
	public class SignalCellMapping
	{
		[XmlElement("SignalCellType")]
		public List<SignalCellType> SignalCells { get; set; }

        /// <summary>
        /// Stays null until the first successful read, and Instance retries the load on every
        /// access while it is null.
        /// </summary>
        private static SignalCellMapping _instance;
        private SignalCellMapping()
		{
			
		}

        /// <summary>
        /// GetDatabaseLocation returns an empty string when nothing is found, and File.Exists on
        /// that is false, so the dialog is shown. If the user cancels or picks a missing file, the
        /// method returns with _instance still null.
        /// </summary>
        private static void InitializeInstance()
        {
            string fullPath = PayItemDBUtility.GetDatabaseLocation("SignalCellMapping.xml");
            if (File.Exists(fullPath)) {
                ReadInstance(fullPath);
                return;
            }

            if (!File.Exists(fullPath))
            {
                fullPath = BrowseForPath();
                if (!File.Exists(fullPath))
                {
                    return;
                }
            }
             
            ReadInstance(fullPath);
        }
        /// <summary>
        /// A malformed file makes Deserialize throw, and the exception leaves this method with
        /// _instance unchanged.
        /// </summary>
        private static void ReadInstance(string fullPath)
        {
            using (TextReader reader = new StreamReader(fullPath))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(SignalCellMapping));
                _instance = (SignalCellMapping)serializer.Deserialize(reader);
            }
        }
        private static string BrowseForPath()
		{
			OpenFileDialog pOpenFileDialog = new OpenFileDialog();
			pOpenFileDialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
			pOpenFileDialog.Multiselect = false;
			pOpenFileDialog.Title = "Signal Cell Mapping";
			DialogResult result = pOpenFileDialog.ShowDialog();
			if (result == DialogResult.OK)
				return pOpenFileDialog.FileName;
			else
				return string.Empty;
		}
		/// <summary>
		/// Can return null when no mapping file was found and the user cancelled the dialog, so
		/// callers reaching GetSignalCells through it must allow for that.
		/// </summary>
		static public SignalCellMapping Instance
		{
			get
            {
                if (_instance == null) InitializeInstance();
                return _instance;
			}
		}
		public List<SignalCell> GetSignalCells(PayItemType payItemType)
		{
			// Matching is by substring of the display name. For Conduit the filter is "Conduit",
			// which a type named "Light Pole Conduit" also contains, so whichever comes first in
			// the file wins.
			string filter = Constants.PayItemTypes[(int)payItemType];
			SignalCellType signalCellType = this.SignalCells.Find(delegate(SignalCellType x)
				{
					return x.Name.Contains(filter) == true;
				});
			// An unmatched type yields a fresh empty list. A match returns the mapping's own list,
			// so any change a caller makes to it alters the shared instance.
			if (signalCellType == null) return new List<SignalCell>();
			return signalCellType.SignalCells;
		}
        public string GetLibrary(PayItemType payItemType)
        {
            // Chosen from the pay item type alone, without reading the mapping: mast arms use one
            // library, the three pole types another, and every other type the default.
            string filter = "Signalization.cel";

            if (payItemType == PayItemType.MastArms)
                filter = "Mastarms.cel";
            else if (payItemType == PayItemType.CCTVPoles)
                filter = "SignalPoles.cel";
            else if (payItemType == PayItemType.StrainPoles)
                filter = "SignalPoles.cel";
            else if (payItemType == PayItemType.PrestressedConcretePoles)
                filter = "SignalPoles.cel";


            return filter;
        }
	}
	/// <summary>
	/// One saved pattern. Every string starts empty and both angles start at zero, so elements
	/// missing from the file leave those defaults. Each pay item is written as its own PayItems
	/// element directly under the pattern.
	/// </summary>
	public class SignalPattern
	{
		public override string ToString()
		{
			return Name;
		}

        [XmlElement("Name")]
		public String Name { get; set; } = string.Empty;

		[XmlElement("PayItems")]
		public List<SignalPayItem> PayItems = new List<SignalPayItem>();

		[XmlElement("Type")]
		public String PayItemType { get; set; } = string.Empty;

		[XmlElement("Category")]
		public String Category { get; set; } = string.Empty;

		[XmlElement("SubCategory")]
		public String SubCategory { get; set; } = string.Empty;

		[XmlElement("CellName")]
		public String CellName { get; set; } = string.Empty;

		[XmlElement("RotationAngle")]
		public Double RotationAngle { get; set; } = 0.0;

        [XmlElement("RotationBetweenArms")]
        public Double RotationBetweenArms { get; set; } = 0.0;

        [XmlElement("Alignment")]
		public String Alignment { get; set; } = string.Empty;

		[XmlElement("ExtraLength")]
		public String ExtraLength { get; set; } = string.Empty;
	} // class SignalPattern

    [Serializable()]
    [XmlRoot("SignalPatternDatabase")]
    public class SignalPatternDatabase
    {
        /// <summary>
        /// Private, so XmlSerializer neither writes nor reads it. ReadInstance and CreateInstance
        /// set it so WriteInstance knows where to save.
        /// </summary>
        private string FileName { get; set; }

        [XmlElement("SignalPatterns")]
        public List<SignalPattern> SignalPatterns { get; set; } = new List<SignalPattern>();

        private static SignalPatternDatabase _instance;
        private SignalPatternDatabase()
        {

        }

        /// <summary>
        /// Answering No returns Cancel without touching the database. Otherwise the fields from
        /// signalItemType are copied onto the existing pattern or a new one, and the whole database
        /// is rewritten. Write errors are shown by WriteInstance, so OK means only that the pattern
        /// was stored in memory.
        /// </summary>
        internal DialogResult SaveSignalPattern(string patternName, SignalItemType signalItemType)
        {
            // GetPattern matches the whole name, so only a pattern with exactly this name is
            // overwritten.
            SignalPattern pSignalPattern = GetPattern(patternName);

            if (pSignalPattern != null)
            {
                if (DialogResult.No == MessageBox.Show("A pattern by that name already exists.  Overwrite?","Save Pattern",MessageBoxButtons.YesNo,MessageBoxIcon.Question))
                    return DialogResult.Cancel;

                pSignalPattern.Name = patternName;
                pSignalPattern.PayItemType = signalItemType.Type;
                pSignalPattern.Category = signalItemType.Category;
                pSignalPattern.SubCategory = signalItemType.SubCategory;
                pSignalPattern.CellName = signalItemType.CellName;
                pSignalPattern.RotationAngle = signalItemType.RotationAngle;
                pSignalPattern.RotationBetweenArms = signalItemType.RotationBetweenArms;
                pSignalPattern.Alignment = signalItemType.Alignment;
                // Cleared first so that the overwrite replaces the old pay items instead of
                // appending to them.
                pSignalPattern.PayItems.Clear();
                pSignalPattern.PayItems.AddRange(signalItemType.GetPayItems());
                SignalPatternDatabase.Instance.WriteInstance();
                return DialogResult.OK;
            }

            pSignalPattern = new SignalPattern();
            pSignalPattern.Name = patternName;
            pSignalPattern.PayItemType = signalItemType.Type;
            pSignalPattern.Category = signalItemType.Category;
            pSignalPattern.SubCategory = signalItemType.SubCategory;
            pSignalPattern.CellName = signalItemType.CellName;
            pSignalPattern.RotationAngle = signalItemType.RotationAngle;
            pSignalPattern.RotationBetweenArms = signalItemType.RotationBetweenArms ;
            pSignalPattern.Alignment = signalItemType.Alignment;
            pSignalPattern.PayItems.AddRange(signalItemType.GetPayItems());
            SignalPatternDatabase.Instance.SignalPatterns.Add(pSignalPattern);
            SignalPatternDatabase.Instance.WriteInstance();
            return DialogResult.OK;
        }
        public SignalPattern GetPattern(string patternName)
        {
            if (string.IsNullOrEmpty(patternName)) return null;
            return SignalPatterns.Find(delegate (SignalPattern x)
            {
                // A stored pattern with a null Name, for example a deserialized entry with no
                // Name element, never matches.
                return string.Equals(x.Name, patternName);
            }); 
        }
       
        /// <summary>
        /// Tries three sources in turn. A saved path that no longer exists is cleared from settings
        /// before falling back, so a stale location is not retried next time. Once the standards
        /// copy is found, its path is remembered in settings. If it is absent too, CreateDatabase
        /// prompts, and cancelling leaves _instance null.
        /// </summary>
        private static void InitializeInstance()
        {
            string fullPath = Signals.Properties.Settings.Default.SignalDatabaseLocation;
            if (File.Exists(fullPath))
            {
                ReadInstance(fullPath);
                return;
            }

            Signals.Properties.Settings.Default.SignalDatabaseLocation = string.Empty;
            Signals.Properties.Settings.Default.Save();

            fullPath = PayItemDBUtility.GetDatabaseLocation("SignalDatabase.xml");
            if (File.Exists(fullPath))
            {
                Signals.Properties.Settings.Default.SignalDatabaseLocation = fullPath;
                Signals.Properties.Settings.Default.Save();
                ReadInstance(fullPath);
            }
            else
                CreateDatabase();
        }
        private static void ReadInstance(string fileName)
        {
            using (TextReader reader = new StreamReader(fileName))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(SignalPatternDatabase));
                _instance = (SignalPatternDatabase)serializer.Deserialize(reader);
                _instance.FileName = fileName;
            }
        }
        /// <summary>
        /// Rewrites the entire file from the in-memory list. A failure is shown in a message box
        /// and swallowed, so callers never see it.
        /// </summary>
        private void WriteInstance()
        {
            try
            {

                using (TextWriter writer = new StreamWriter(FileName))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(SignalPatternDatabase));
                    serializer.Serialize(writer, this);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }
        /// <summary>
        /// Writes an empty database to the chosen path and makes it the current instance, so the
        /// file exists before any pattern is saved.
        /// </summary>
        private static void CreateInstance(string fileName)
        {
            using (TextWriter writer = new StreamWriter(fileName))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(SignalPatternDatabase));
                _instance = new SignalPatternDatabase();
                _instance.FileName = fileName;
                serializer.Serialize(writer, _instance);
            }
        }
        /// <summary>
        /// With OverwritePrompt off, picking an existing file opens it instead of replacing it, and
        /// a new name creates an empty file. The path is saved to settings only when an instance
        /// exists afterwards. Calling this while a database is loaded replaces it with the chosen
        /// one.
        /// </summary>
        public static void CreateDatabase()
        {
            SaveFileDialog sfd = new SaveFileDialog();
            sfd.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            sfd.Title = "Signal Database";
            sfd.OverwritePrompt = false;
            if (DialogResult.OK == sfd.ShowDialog())
            {
                if (!string.IsNullOrEmpty(sfd.FileName))
                {
                    if (File.Exists(sfd.FileName))
                        ReadInstance(sfd.FileName);
                    else
                        CreateInstance(sfd.FileName);

                    if (_instance != null)
                    {
                        Signals.Properties.Settings.Default.SignalDatabaseLocation = sfd.FileName;
                        Signals.Properties.Settings.Default.Save();
                    }
                }
            }
        }
        static public SignalPatternDatabase Instance
        {
            get
            {
                if (_instance == null) InitializeInstance();
                return _instance;
            }
        }
        /// <summary>
        /// Lets callers check for a loaded database without going through Instance, which may open
        /// dialogs.
        /// </summary>
        public static bool IsInitialized
        {
            get
            {
                return _instance != null;
            }
        }

    } // class SignalPatternDatabase
} // namespace
