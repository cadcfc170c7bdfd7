/*
 * Reads identity data from the executing assembly. Company and product come from the
 * AssemblyCompany and AssemblyProduct attributes, and the fixed strings are used only when the
 * attribute is absent. The version comes from the version resource of the assembly file on disk.
 * Every getter reads the metadata again on each access, and nothing is cached.
 */
using System.Diagnostics;
using System.Linq;
using System.Reflection;

namespace BelneVel
{
    public static class ProjectInfo
    {
        public static string companyname
        {
            get
            {
                var companyName = "Example Highway Agency";
                var assemblyAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyCompanyAttribute), false);
                var assemblyCompany = assemblyAttributes.OfType<AssemblyCompanyAttribute>().FirstOrDefault();
                // When the attribute is present, its Company value is returned even if it is
                // empty; the fallback applies only to a missing attribute.
                if (assemblyCompany != null)
                    companyName = assemblyCompany.Company;
                return companyName;
            }
        }
        public static string productname
        {
            get
            {
                var productName = "PeltelinSignsC3D";
                var assemblyAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyProductAttribute), false);
                var assemblyProduct = assemblyAttributes.OfType<AssemblyProductAttribute>().FirstOrDefault();
                // As with the company, an empty Product attribute replaces the default text.
                if (assemblyProduct != null)
                    productName = assemblyProduct.Product;
                return productName;
            }
        }
        public static string VersionName
        {
            get
            {
                var assemblyName = Assembly.GetExecutingAssembly();
                // FileVersion is null when the file carries no version resource.
                FileVersionInfo fileVersion = FileVersionInfo.GetVersionInfo(assemblyName.Location);
                return fileVersion.FileVersion;
            }
        }
    }
}
