using System;
using System.Diagnostics;
using System.Linq;
using System.Reflection;

namespace APP.PeltelinSigns
{
    /// <summary>
    /// Names used to build the per-user settings folder path. They are read from the assembly
    /// attributes, with fallbacks when an attribute is absent.
    /// </summary>
    public static class ProjectInfo
    {
        /// <summary>
        /// If the company name changes, the flag folder moves and the defaults are reported as not
        /// loaded.
        /// </summary>
        public static string companyname
        {
            get
            {
                var assemblyName = "Example Highway Agency";

                var a = Assembly.GetExecutingAssembly();

                var attributes = Attribute.GetCustomAttributes(a);

                // Extracting the CompanyAttribute.
                var attribute = attributes.OfType<AssemblyCompanyAttribute>().FirstOrDefault();

                // Fetching the company name.
                if (attribute != null)
                {
                    assemblyName = attribute.Company;
                }

                return assemblyName;
            }
        }
        public static string productname
        {
            get
            {
                var assemblyName = "PeltelinSignsC3D"; // default

                var a = Assembly.GetExecutingAssembly();

                var attributes = Attribute.GetCustomAttributes(a);

                // Extracting the ProductAttribute.
                var attribute = attributes.OfType<AssemblyProductAttribute>().FirstOrDefault();

                // Fetching the product name.
                if (attribute != null)
                {
                    assemblyName = attribute.Product;
                }

                return assemblyName;

            }
        }

        /// <summary>
        /// The file version rather than the assembly version, so every file version gets its own
        /// settings folder.
        /// </summary>
        public static string VersionName

        {
            get
            {
                var fvi = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
                // To get all the file version information, we need to first load 
                //  the “version resource” of the PE/COFF file. This is done by 
                //  calling the GetVersionInfo method.
                // after calling the GetVersionInfo method “FVI” contains all the most 
                //  common file version information.

                // Retrieving the File version information.
                // Returns the version(FileVersion) of the PE/COFF file.
                var version = fvi.FileVersion;
                return version;
            }
        }
    }
}
