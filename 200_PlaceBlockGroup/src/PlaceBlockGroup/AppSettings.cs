/*
 * Stores dialog size and location values, plus a list of conduit pay items, as XML in a per-user
 * file under the roaming application data folder. The file path comes from the assembly's company
 * and product attributes and its file version. SaveSettings and LoadSettings therefore resolve the
 * same file for one build, and a build with a different file version uses a new folder.
 * LoadSettings deserializes into a temporary instance and copies only the three dialog values onto
 * this one. Errors in either method go to LogUtility.LogEx and do not propagate.
 */
using Common;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;

namespace PlaceBlockGroup
{
    /// <summary>
    /// XmlRoot fixes the root element name, and XmlSerializer needs the public parameterless
    /// constructor below.
    /// </summary>
    [Serializable, XmlRoot("AppSettings")]
    public class AppSettings
    {

        public AppSettings()
        {


        }

        public double PayItemDialogWidth { get; set; }

        public double PayItemDialogHeight { get; set; }

        public double PayItemDialogLocation { get; set; }

        /// <summary>The conduit pay items placed before (202's add-in clears and reloads it), as the conduit add-in keeps them.</summary>
        [XmlArray("ConduitPayItemHistory")]
        [XmlArrayItem("Conduit")]
        public System.Collections.Generic.List<Conduits> ConduitPayItemHistory { get; set; } = new System.Collections.Generic.List<Conduits>();


        

        private string CompanyName
        {
            get
            {
                var attribute = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).OfType<AssemblyCompanyAttribute>().FirstOrDefault();
                // When the company attribute is missing, a fixed literal is used, so the folder
                // path still gets this segment.
                return attribute != null ? attribute.Company : "Renvoto";
            }
        }


        private string ProductName
        {
            get
            {
                var attribute = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyProductAttribute), false).OfType<AssemblyProductAttribute>().FirstOrDefault();
                return attribute != null ? attribute.Product : "FDC";
            }
        }


        public string VersionName
        {
            get
            {
                return FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
            }
        }


        public void SaveSettings()
        {
            try
            {
                var xs = new XmlSerializer(typeof(AppSettings));
                XmlSerializerNamespaces xns = new XmlSerializerNamespaces();
                // An empty prefix and namespace pair stops XmlSerializer from writing the default
                // xsi and xsd declarations on the root element.
                xns.Add("", "");
                string BaseDirectory = Path.Combine(AppDataFolderPath, CompanyName, ProductName, VersionName);
                if (!Directory.Exists(BaseDirectory))
                {
                    Directory.CreateDirectory(BaseDirectory);
                }

                // append is false, so each save overwrites the earlier file instead of adding to
                // it.
                using (var sw = new StreamWriter(string.Format(@"{0}\{1}.config", BaseDirectory, ProductName), false))
                {
                    xs.Serialize(sw, this, xns);
                    sw.Close();
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }


        }


        private string AppDataFolderPath
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

            }
        }


        public void LoadSettings()
        {
            try
            {
                string BaseDirectory = Path.Combine(AppDataFolderPath, CompanyName, ProductName, VersionName);
                string DefaultConfigFile = string.Format(@"{0}\{1}.config", BaseDirectory, ProductName);
                // When no file exists yet, the properties keep their current values, which are
                // zero on a fresh instance.
                if (File.Exists(DefaultConfigFile))
                {
                    var xs = new XmlSerializer(typeof(AppSettings));
                    using (var sr = new StreamReader(DefaultConfigFile))
                    {

                        var appsettings = (AppSettings)xs.Deserialize(sr);
                        sr.Close();
                        // Only these three values are copied back; the deserialized
                        // ConduitPayItemHistory stays on the temporary instance.
                        PayItemDialogWidth = appsettings.PayItemDialogWidth;
                        PayItemDialogHeight = appsettings.PayItemDialogHeight;
                        PayItemDialogLocation = appsettings.PayItemDialogLocation;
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
