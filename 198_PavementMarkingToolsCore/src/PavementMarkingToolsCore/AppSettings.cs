/*
 * Keeps the pay-item dialog size and nine pay-item history lists as one object, which
 * XmlSerializer writes to and reads from a per-user file. The file's folder is built from the
 * assembly's company, product and version, so each assembly version reads and writes its own file.
 * SaveSettings writes the whole object. LoadSettings reads a fresh copy, then copies each value
 * onto this instance, so references to this instance stay valid while its lists are replaced.
 */
using System.IO;
using System.Reflection;
using System.Xml.Serialization;

namespace PavementMarkingToolsCore
{
    /// <summary>
    /// The tool's saved state: the pay-item dialog size and the pay-item history of each stripe slot, the separator,
    /// the chevron and the end cap. Saved and loaded whole with XmlSerializer to
    /// %APPDATA%\company\product\version\product.config, as the VB tool's AppSettings does.
    /// </summary>
    public class AppSettings
    {
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to build the copy that
        /// LoadSettings reads.
        /// </summary>
        public AppSettings() { }

        /// <summary>
        /// Both sizes are 0 until loaded or set.
        /// </summary>
        public double PayItemDialogWidth { get; set; }
        public double PayItemDialogHeight { get; set; }

        /// <summary>
        /// Each list is null until loaded or set. Readers must handle null; StripingControl's
        /// History passes it on as is.
        /// </summary>
        public List<PavementMarking> StripePayItemHistory00 { get; set; }
        public List<PavementMarking> StripePayItemHistory01 { get; set; }
        public List<PavementMarking> StripePayItemHistory02 { get; set; }
        public List<PavementMarking> StripePayItemHistory03 { get; set; }
        public List<PavementMarking> StripePayItemHistory04 { get; set; }
        public List<PavementMarking> StripePayItemHistory05 { get; set; }
        public List<PavementMarking> SeperatorPayItemHistory { get; set; }
        public List<PavementMarking> ChevronPayItemHistory { get; set; }
        public List<PavementMarking> EndCapPayItemHistory { get; set; }

        /// <summary>The assembly's version, shown in the palette title.</summary>
        [XmlIgnore]
        public string VersionName => Assembly.GetExecutingAssembly().GetName().Version.ToString();

        private static string ConfigDirectory
        {
            get
            {
                Assembly asm = Assembly.GetExecutingAssembly();
                string company = asm.GetCustomAttribute<AssemblyCompanyAttribute>()?.Company ?? "";
                string product = asm.GetCustomAttribute<AssemblyProductAttribute>()?.Product ?? asm.GetName().Name;
                // Without a company attribute the segment is the empty string, which Path.Combine
                // leaves out, giving AppData, then product, then version.
                return Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), company, product, asm.GetName().Version.ToString());
            }
        }

        private static string ConfigFile
        {
            get
            {
                Assembly asm = Assembly.GetExecutingAssembly();
                string product = asm.GetCustomAttribute<AssemblyProductAttribute>()?.Product ?? asm.GetName().Name;
                return Path.Combine(ConfigDirectory, product + ".config");
            }
        }

        public bool SaveSettings()
        {
            // Creating a folder that already exists does nothing.
            Directory.CreateDirectory(ConfigDirectory);
            // Passing false to StreamWriter overwrites any earlier file.
            using (var writer = new StreamWriter(ConfigFile, false))
                new XmlSerializer(typeof(AppSettings)).Serialize(writer, this);
            // The result is always true; write errors are thrown to the caller instead of being
            // reported here.
            return true;
        }

        /// <summary>Copies the saved values into this instance; false when nothing is saved or it can't be read.</summary>
        public bool LoadSettings()
        {
            // With no file, the instance keeps its current values.
            if (!File.Exists(ConfigFile)) return false;
            AppSettings saved;
            try
            {
                using (var reader = File.OpenRead(ConfigFile))
                    saved = (AppSettings)new XmlSerializer(typeof(AppSettings)).Deserialize(reader);
            }
            catch (System.Exception)
            {
                // Any read or parse failure also leaves this instance unchanged.
                return false;
            }
            // VersionName is XmlIgnore, so these eleven values are the only ones taken from the
            // file.
            PayItemDialogWidth = saved.PayItemDialogWidth;
            PayItemDialogHeight = saved.PayItemDialogHeight;
            StripePayItemHistory00 = saved.StripePayItemHistory00;
            StripePayItemHistory01 = saved.StripePayItemHistory01;
            StripePayItemHistory02 = saved.StripePayItemHistory02;
            StripePayItemHistory03 = saved.StripePayItemHistory03;
            StripePayItemHistory04 = saved.StripePayItemHistory04;
            StripePayItemHistory05 = saved.StripePayItemHistory05;
            SeperatorPayItemHistory = saved.SeperatorPayItemHistory;
            ChevronPayItemHistory = saved.ChevronPayItemHistory;
            EndCapPayItemHistory = saved.EndCapPayItemHistory;
            return true;
        }
    }
}
