/*
 * User settings for the pay item dialog and the conduit pay item history, saved to and loaded from
 * an XML file through XmlSerializer. The file sits at roaming
 * AppData\company\product\version\product.config. Company and product come from assembly
 * attributes with fixed fallbacks, and version is the assembly's file version, so each file
 * version keeps its own settings. Both operations log exceptions through Program.LogEx instead of
 * throwing.
 */
using System;
using Bentley.Interop;
using System.IO;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Reflection;
using System.Linq;

namespace DalvoLor
{
    [Serializable]
    [XmlRoot("AppSettings")]
    public class AppSettings
    {
        /// <summary>
        /// Public read/write properties are what XmlSerializer writes; the get-only VersionName and
        /// the private path properties are not stored in the file.
        /// </summary>
        public double PayItemDialogWidth { get; set; }
        public double PayItemDialogHeight { get; set; }
        public double PayItemDialogLocation { get; set; }

        [XmlArray("ConduitPayItemHistory")]
        [XmlArrayItem("Conduit")]
        public List<Conduits> ConduitPayItemHistory { get; set; }

        #region privates
        private string companyname
        {
            get
            {
                // Get the Company Information, this depends on the Assembly Info being set up correctly.
                var attr = "Renvoto";
                var assembly = Assembly.GetExecutingAssembly();
                // FirstOrDefault yields null when the attribute is absent, so the fallback name is
                // kept.
                var titleAttribute = assembly.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).OfType<AssemblyCompanyAttribute>().FirstOrDefault();
                if (titleAttribute != null)
                    attr = titleAttribute.Company;
                return attr;
            }
        }

        private string productname
        {
            get
            {
                // Get the Application Product Name, this depends on the Assembly Info being set up correctly.
                var attr = "FDC";
                var assembly = Assembly.GetExecutingAssembly();
                var titleAttribute = assembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false).OfType<AssemblyProductAttribute>().FirstOrDefault();
                if (titleAttribute != null)
                    attr = titleAttribute.Product;
                return attr;
            }
        }
        #endregion

        public string VersionName
        {
            get
            {
                // Get the Application Version Information
                Assembly assembly = Assembly.GetExecutingAssembly();
                // Reads the file version from the assembly file on disk, which can differ from the
                // assembly version; it becomes a folder name in the settings path.
                System.Diagnostics.FileVersionInfo fileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(assembly.Location);
                return fileVersionInfo.FileVersion;
            }
        }

        private string AppDataFolderPath
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            }
        }

        public void SaveSettings()
        {
            try
            {
                var ser = new XmlSerializer(typeof(AppSettings));

                // By default for an XML Serialized Object Elements are encapsulated in 
                // an XML Namespace of the object being serialized. To remove the namespaces 
                // publically exposed by default, apply the following behavior to the serialization.
                XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                ns.Add("", "");

                // Company, product and version are nested folders; CreateDirectory builds any
                // missing level in one call.
                var folderpath = String.Format(@"{0}\{1}\{2}\{3}", AppDataFolderPath, companyname, productname, VersionName);

                if (!Directory.Exists(folderpath))
                    Directory.CreateDirectory(folderpath);

                var file = String.Format(@"{0}\{1}.config", folderpath, productname);

                // Passing false overwrites any existing file, so each save replaces the whole
                // document.
                using (StreamWriter writer = new StreamWriter(file, false))
                {
                    ser.Serialize(writer, this, ns);
                    writer.Close();
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        public void LoadSettings()
        {
            try
            {
                // Must produce the same path as SaveSettings; if either format changes alone,
                // saved settings stop being found.
                var file = String.Format(@"{0}\{1}\{2}\{3}\{4}.config", AppDataFolderPath, companyname, productname, VersionName, productname);
                
                // With no file yet, every property keeps its current value.
                if (File.Exists(file))
                {
                    var ser = new XmlSerializer(typeof(AppSettings));
                    using (StreamReader reader = new StreamReader(file))
                    {
                        // Deserialize builds a separate instance, so its values are copied onto
                        // this object field by field. A property added to the class must also be
                        // copied here to survive loading.
                        var g = (AppSettings)ser.Deserialize(reader);
                        reader.Close();

                        this.PayItemDialogWidth = g.PayItemDialogWidth;
                        this.PayItemDialogHeight = g.PayItemDialogHeight;
                        this.PayItemDialogLocation = g.PayItemDialogLocation;
                        this.ConduitPayItemHistory = g.ConduitPayItemHistory;
                    }
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

    }

}
