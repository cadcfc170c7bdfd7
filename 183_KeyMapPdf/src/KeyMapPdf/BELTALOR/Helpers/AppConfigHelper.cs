/*
 * Loads the add-in's own configuration file from beside its assembly, once, when the class is
 * initialized, and hands out named sections from it. Both steps report failures in a message box
 * and yield null instead of throwing.
 */
using System;
using System.Configuration;
using System.IO;
using System.Windows.Forms;
using System.Reflection;

namespace KeyMapPdf.BELTALOR.Helpers
{
  class AppConfigHelper
  {
    internal static Configuration Configuration = ObtainConfiguration();

    static Configuration ObtainConfiguration()
    {
      ExeConfigurationFileMap configMap = new ExeConfigurationFileMap();
      // CodeBase is a file URI, so its path is unescaped ("%20" becomes a space) before ".config"
      // is appended to the full assembly file name.
      configMap.ExeConfigFilename = Uri.UnescapeDataString(new UriBuilder(Assembly.GetExecutingAssembly().CodeBase).Path) + ".config";
      if (!File.Exists(configMap.ExeConfigFilename))
      {
        MessageBox.Show("Failure to load KeyMapPdf configuration file! Please ensure it's located in the same directory as the KeyMapPdf add-in.");
        return null;
      }

      return ConfigurationManager.OpenMappedExeConfiguration(configMap, ConfigurationUserLevel.None);
    }

    internal static object ObtainSection(string sectionName)
    {
      object section = null;
      try
      {
        // If the configuration failed to load, the resulting exception is caught here and reported
        // like any other failure.
        section = Configuration.GetSection(sectionName);
      }
      catch (Exception e)
      {
        MessageBox.Show("Failure to create section \"" + sectionName + "\".\nException Message -\n" + e.Message);
        return null;
      }
      return section;
    }
  }
}
