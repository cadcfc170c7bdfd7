/*
 * Holds user settings that are saved as XML: the pay-item dialog size and location, and pay-item
 * history lists for six stripe slots, six striping-extra slots, separators, chevrons and end caps.
 * The file lives at AppData\company\product\version\product.config. The company and product come
 * from assembly attributes, with fixed fallbacks. Loading first calls CreateSettingsFile, which
 * copies the previous version's file forward when the current version has none. It then
 * deserializes into a separate instance and copies each property across. Saving overwrites the
 * file with the whole object.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;

namespace PavementMarkingTool
{

    [Serializable()]
    [XmlRoot("AppSettings")]
    public class AppSettings
    {           

        /// <summary>
        /// Static, so XmlSerializer leaves it out of the config file.
        /// </summary>
        public static long ExtraEleId = 0;

        public double PayItemDialogWidth { get; set; }
        public double PayItemDialogHeight { get; set; }
        public double PayItemDialogLocation { get; set; }

        /// <summary>
        /// The XmlArray name is the element name stored in the file. Renaming the property keeps
        /// old files readable, but changing this name would leave that list unread. Each entry is
        /// written as a PavementMarking element.
        /// </summary>
        [XmlArray("StripePayItemHistory00")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripePayItemHistory00 { get; set; }

        [XmlArray("StripePayItemHistory01")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripePayItemHistory01 { get; set; }

        [XmlArray("StripePayItemHistory02")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripePayItemHistory02 { get; set; }

        [XmlArray("StripePayItemHistory03")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripePayItemHistory03 { get; set; }

        [XmlArray("StripePayItemHistory04")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripePayItemHistory04 { get; set; }

        [XmlArray("StripePayItemHistory05")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripePayItemHistory05 { get; set; }

        /// <summary>
        /// This element name is what existing config files contain, so it must stay exactly as
        /// written.
        /// </summary>
        [XmlArray("SeperatorPayItemHistory")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> SeperatorPayItemHistory { get; set; }

        [XmlArray("ChevronPayItemHistory")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> ChevronPayItemHistory { get; set; }

        [XmlArray("EndCapPayItemHistory")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> EndCapPayItemHistory { get; set; }


        /// <summary>
        /// The striping-extra lists follow the same pattern as the stripe lists, one per slot from
        /// 00 to 05.
        /// </summary>
        [XmlArray("StripingExtraPayItemHistory00")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripingExtraPayItemHistory00 { get; set; }

        [XmlArray("StripingExtraPayItemHistory01")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripingExtraPayItemHistory01 { get; set; }

        [XmlArray("StripingExtraPayItemHistory02")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripingExtraPayItemHistory02 { get; set; }

        [XmlArray("StripingExtraPayItemHistory03")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripingExtraPayItemHistory03 { get; set; }

        [XmlArray("StripingExtraPayItemHistory04")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripingExtraPayItemHistory04 { get; set; }

        [XmlArray("StripingExtraPayItemHistory05")]
        [XmlArrayItem("PavementMarking")]
        public List<PavementMarking> StripingExtraPayItemHistory05 { get; set; }

        /// <summary>
        /// Ends with a backslash, for example AppData\Co\PMT\. It is used only to list the version
        /// folders under the product folder.
        /// </summary>
        private string productNamePath
        {
            get
            {
                return string.Format("{0}\\{1}\\{2}\\", AppDataFolderPath, companyname, productname);
            }
        }

        /// <summary>
        /// Uses the assembly's Company attribute when present, otherwise the fallback name.
        /// </summary>
        private string companyname
        {
            get
            {
                string company = "Renvoto";
                AssemblyCompanyAttribute attr = Assembly.GetExecutingAssembly()
                                                        .GetCustomAttributes(typeof(AssemblyCompanyAttribute), false)
                                                        .OfType<AssemblyCompanyAttribute>()
                                                        .FirstOrDefault();
                if (attr != null)
                    company = attr.Company;

                return company;
            }
        }

        /// <summary>
        /// Uses the assembly's Product attribute when present, otherwise "PMT". It names both the
        /// folder and the config file.
        /// </summary>
        private string productname
        {
            get
            {
                string product = "PMT";
                AssemblyProductAttribute attr = Assembly.GetExecutingAssembly()
                                                        .GetCustomAttributes(typeof(AssemblyProductAttribute), false)
                                                        .OfType<AssemblyProductAttribute>()
                                                        .FirstOrDefault();
                if (attr != null)
                    product = attr.Product;

                return product;
            }
        }

        public string VersionName
        {
            get
            {
                return FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
            }
        }

        private string AppDataFolderPath
        {
            get 
            { 
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            }
        }

        /// <summary>
        /// Creates AppData\company\product\version when it is missing and returns it with no
        /// trailing backslash.
        /// </summary>
        public string NewDirectory()
        {
            string spec = string.Format("{0}\\{1}\\{2}\\{3}", AppDataFolderPath, companyname, productname, VersionName);

            if (!System.IO.Directory.Exists(spec))
            {
                Directory.CreateDirectory(spec);
            }

            return spec;
        }

        public void SaveSettings()
        {
            try 
            {          
                XmlSerializer serializer = new XmlSerializer(typeof(AppSettings));

                XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                // Mapping the empty prefix to the empty namespace keeps the xsi and xsd
                // declarations out of the root element.
                ns.Add("", "");

                // The false argument overwrites any existing file instead of appending to it.
                using (TextWriter writer = new StreamWriter(string.Format("{0}\\{1}.config", NewDirectory(), productname), false))
                {
                    serializer.Serialize(writer, this, ns);
                    writer.Close();
                }
            }
            catch(Exception ex)
            {
                // Save errors are logged and not thrown, so the caller cannot tell a save failed.
                Program.LogEx(ex);
            }
        }

        

        public void LoadSettings()
        {
            try 
            {
                // Runs first so that a new version folder can inherit the previous version's file
                // before it is read.
                CreateSettingsFile();

                // The same path that SaveSettings and CreateSettingsFile build, spelled out in
                // full.
                string path = string.Format("{0}\\{1}\\{2}\\{3}\\{4}.config", AppDataFolderPath, companyname, productname, VersionName, productname);
                if (File.Exists(path))
                {
                    XmlSerializer xmlSerializer = new XmlSerializer(typeof(AppSettings));
                    using (StreamReader rd = new StreamReader(path))
                    {
                        // XmlSerializer returns a new object, so its values are copied onto this
                        // instance one by one. A newly added serialized property must also be
                        // copied here, or it will never load.
                        AppSettings settings = (AppSettings)xmlSerializer.Deserialize(rd);
                        rd.Close();

                        PayItemDialogWidth = settings.PayItemDialogWidth;
                        PayItemDialogHeight = settings.PayItemDialogHeight;
                        PayItemDialogLocation = settings.PayItemDialogLocation;

                        StripePayItemHistory00 = settings.StripePayItemHistory00;
                        StripePayItemHistory01 = settings.StripePayItemHistory01;
                        StripePayItemHistory02 = settings.StripePayItemHistory02;
                        StripePayItemHistory03 = settings.StripePayItemHistory03;
                        StripePayItemHistory04 = settings.StripePayItemHistory04;
                        StripePayItemHistory05 = settings.StripePayItemHistory05;

                        StripingExtraPayItemHistory00 = settings.StripingExtraPayItemHistory00;
                        StripingExtraPayItemHistory01 = settings.StripingExtraPayItemHistory01;
                        StripingExtraPayItemHistory02 = settings.StripingExtraPayItemHistory02;
                        StripingExtraPayItemHistory03 = settings.StripingExtraPayItemHistory03;
                        StripingExtraPayItemHistory04 = settings.StripingExtraPayItemHistory04;
                        StripingExtraPayItemHistory05 = settings.StripingExtraPayItemHistory05;


                        SeperatorPayItemHistory = settings.SeperatorPayItemHistory;
                        ChevronPayItemHistory = settings.ChevronPayItemHistory;
                        EndCapPayItemHistory = settings.EndCapPayItemHistory;
                    }
                }                
            }
            catch(Exception ex) 
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Copies the previous version's config into the current version folder, but only when the
        /// current folder has no config yet.
        /// </summary>
        public void CreateSettingsFile()
        {

            // NewDirectory creates the current version folder, so it is among the folders listed
            // below.
            string folderPath = NewDirectory();
            string fileName = string.Format("{0}\\{1}.config", folderPath, productname);
            if (File.Exists(fileName))
            {
                return;
            }
            // Returns full paths of every subfolder under the product folder, including any that
            // are not versions.
            string[] dirs = Directory.GetDirectories(productNamePath);

            List<string> folders = new List<string>();

            for(int i = 0; i < dirs.Length; i++)
            {               
                folders.Add(dirs[i]);
            }

            folders.Sort(CompareVersionFolders);

            // With fewer than two folders there is no earlier version to copy from.
            if (folders.Count < 2)
            {
                return;
            }

            string old = string.Format("{0}\\{1}.config", folders[folders.Count - 2], productname);

            // If the previous folder has no config, nothing is copied and loading finds no file.
            if (!File.Exists(old))
            {
                return;
            }

            File.Copy(old, fileName);
        }

        /// <summary>
        /// Orders version folders by their numeric version. Folders whose names are not versions
        /// sort before those that are, by text.
        /// </summary>
        private static int CompareVersionFolders(string a, string b)
        {
            Version va, vb;
            bool pa = Version.TryParse(Path.GetFileName(a), out va);
            bool pb = Version.TryParse(Path.GetFileName(b), out vb);
            if (pa && pb)
                return va.CompareTo(vb);
            if (pa != pb)
                return pa ? 1 : -1;
            return string.Compare(a, b);
        }
    }



}
