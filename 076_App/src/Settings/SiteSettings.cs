/*
 * Loads the site settings XML named by a configuration variable. When the file does not exist
 * nothing is loaded, and a load failure clears Doc and DocPath.
 */
using System.IO;
using System.Xml;
using BELTALOR.Helpers;

namespace App.Settings
{
  internal class SiteSettings : _Settings
  {
    private const string XML_TEMPLATE = "App.Templates.SiteSettings.xml";



    internal SiteSettings()
    {
      this.XPATH_DEFAULTS = "/LinkedDataManager/SiteDefaults";
      this.XPATH_SETTINGS = "/LinkedDataManager/SiteSettings";
      this.XPATH_TEMPLATES = "";
      this.LoadSiteSettings();
    }


    private void LoadSiteSettings()
    {
      try
      {
        string filePath = Application.ConfigurationVariableValue("PELTELIN_LDM_SITEXML",true);

        if (!File.Exists(filePath)) { return; }

        this.Doc = new System.Xml.XmlDocument();
        this.Doc.Load(filePath);
        this.DocPath = filePath;
      }
      catch
      {
        this.Doc = null;
        this.DocPath = "";
      }
    }




  }
}
