// Stand-in for the host platform's product strings (Bentley.PowerPlatform.Resx): the running host's product name is
// the configuration variable _ENGINENAME where defined, else the host program's own name; the version is the host
// library's assembly version.
using Bentley.DgnPlatformNET;

namespace Bentley.PowerPlatform
{
    public static class Resx
    {
        public static string ProductNames_ProductName
        {
            get
            {
                if (ConfigurationManager.IsVariableDefined("_ENGINENAME"))
                    return ConfigurationManager.GetVariable("_ENGINENAME");
                System.Reflection.Assembly entry = System.Reflection.Assembly.GetEntryAssembly();
                return entry != null ? entry.GetName().Name : "ustation";
            }
        }

        public static string ProductNames_ProductShortName
        {
            get { return ProductNames_ProductName; }
        }

        public static string ProductNames_ShortMarketingName
        {
            get { return ProductNames_ProductName; }
        }

        public static string ProductVersion
        {
            get { return typeof(Resx).Assembly.GetName().Version.ToString(); }
        }
    }
}
