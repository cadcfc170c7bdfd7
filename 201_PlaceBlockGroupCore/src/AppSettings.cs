/*
 * Stores the pay-item dialog's width, height and location as an XML file under the user's roaming
 * application-data folder, and reads them back. SaveSettings and LoadSettings build the same path
 * from the assembly's company and product attributes and its file version, so each installed
 * version keeps its own file. Both methods log any exception instead of throwing it. MiniPayItem
 * pairs a pay item number with its description for the form loader.
 */
using Common;
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;

namespace PlaceBlockGroupCore
{
    public class MiniPayItem
    {
        public string PayItemNumber { get; set; }

        public string PayItemDescription { get; set; }

        public MiniPayItem(string payItemNumber, string payItemDescription)
        {
            this.PayItemNumber = payItemNumber;
            this.PayItemDescription = payItemDescription;
        }

        /// <summary>
        /// Joins the two fields with a comma and a space, so ("A1", "Marker") prints as "A1,
        /// Marker".
        /// </summary>
        public override string ToString()
        {
            return $"{PayItemNumber}, {PayItemDescription}";
        }
    }

    public class AppSettings
    {
        /// <summary>
        /// XmlSerializer needs this public parameterless constructor to create the instance that
        /// LoadSettings deserializes into.
        /// </summary>
        public AppSettings()
        {

        }//Constructor
        public double PayItemDialogWidth { get; set; }
        public double PayItemDialogHeight { get; set; }
        public double PayItemDialogLocation { get; set; }

        /// <summary>
        /// Falls back to "Renvoto" when the assembly has no company attribute.
        /// </summary>
        private string CompanyName
        {
            get
            {
                string productName = "Renvoto";
                var asm = Assembly.GetExecutingAssembly();
                var company = asm.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).OfType<AssemblyCompanyAttribute>().FirstOrDefault();
                if (company != null) productName = company.Company;
                return productName;
            }
        }//Property

        /// <summary>
        /// Read from the executing assembly's AssemblyProduct attribute, with a fixed fallback; it
        /// names both the second-to-last folder and the config file.
        /// </summary>
        private string ProductName
        {
            get
            {
                string productName = "FDC";
                var asm = Assembly.GetExecutingAssembly();
                var product = asm.GetCustomAttributes(typeof(AssemblyProductAttribute), false).OfType<AssemblyProductAttribute>().FirstOrDefault();
                if (product != null) productName = product.Product;
                return productName;
            }
        }//Property

        /// <summary>
        /// Comes from the file version resource of the loaded assembly, so each new build writes to
        /// a new folder and starts without the previous settings.
        /// </summary>
        public string VersionName
        {
            get
            {
                var asm = Assembly.GetExecutingAssembly();
                var fv = System.Diagnostics.FileVersionInfo.GetVersionInfo(asm.Location);
                return fv.FileVersion;
            }
        }//Property

        private string AppDataFolderPath
        {
            get { return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData); }
        }

        public void SaveSettings()
        {
            try
            {
                XmlSerializer ser = new XmlSerializer(typeof(AppSettings));
                XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                // Mapping an empty prefix to an empty namespace stops the serializer from writing
                // the default xsi and xsd declarations on the root element.
                ns.Add("", "");

                string filepath = System.IO.Path.Combine(AppDataFolderPath, CompanyName, ProductName, VersionName);
                if (!Directory.Exists(filepath)) Directory.CreateDirectory(filepath);
                string path = $@"{filepath}\{ProductName}.config";

                // Passing false overwrites any existing file rather than appending to it.
                using (TextWriter writer = new StreamWriter(path, false))
                {
                    // XmlSerializer writes only public read/write properties, so the three dialog
                    // values are stored and the get-only VersionName is not.
                    ser.Serialize(writer, this, ns);
                    writer.Close();
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        public void LoadSettings()
        {
            try
            {
                string filepath = System.IO.Path.Combine(AppDataFolderPath, CompanyName, ProductName, VersionName);

                string path = $@"{filepath}\{ProductName}.config";
                // When no file exists yet, the current property values stay as they are.
                if (File.Exists(path))
                {
                    //This is how we take the file we created before and get it back into code again
                    XmlSerializer ser2 = new XmlSerializer(typeof(AppSettings));
                    using (TextReader reader2 = new StreamReader(path))
                    {
                        AppSettings readSettings = (AppSettings)ser2.Deserialize(reader2);
                        reader2.Close();
                        // Only these three values are copied from the deserialized copy onto this
                        // instance, which callers already hold.
                        PayItemDialogWidth = readSettings.PayItemDialogWidth;
                        PayItemDialogHeight = readSettings.PayItemDialogHeight;
                        PayItemDialogLocation = readSettings.PayItemDialogLocation;
                    }

                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
    }
}
