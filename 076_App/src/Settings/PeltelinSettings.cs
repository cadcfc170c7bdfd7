/*
 * Loads the settings XML for the XPath roots set in the constructor and reads the
 * UseAnnotationScale flag from it. The path comes from a configuration variable, with a fallback
 * file beside the assembly. If neither file exists, a message is shown and Doc is left as it was;
 * if loading throws, Doc and DocPath are cleared.
 */
using System;
using System.IO;
using System.Xml;
using BELTALOR.Helpers;

namespace App.Settings
{
  internal class PeltelinSettings : _Settings
  {
    /// <summary>
    /// Read from /LinkedDataManager/UseAnnotationScale, and stays false when that node is missing
    /// or unreadable.
    /// </summary>
    internal bool UseAnnotationScale = false;


    internal PeltelinSettings()
    {
      this.XPATH_DEFAULTS = "/LinkedDataManager/PeltelinDefaults";
      this.XPATH_SETTINGS = "/LinkedDataManager/PeltelinSettings";
      this.XPATH_TEMPLATES = "/LinkedDataManager/PeltelinTemplates";
      this.LoadPeltelinSettings();
    }


    private void LoadPeltelinSettings()
    {
      string xmlPath = "";

      try
      {
        // The configuration variable takes priority. If it is empty or points to a missing file,
        // Peltelin.LDM.xml in the assembly folder is used instead.
        xmlPath = Application.ConfigurationVariableValue("PELTELIN_LDM_FDOTXML", true);

        if (xmlPath == "" || !System.IO.File.Exists(xmlPath))
        {
          xmlPath = Application.AssemblyFolderPath + "\\Peltelin.LDM.xml";

          if (!System.IO.File.Exists(xmlPath))
          {
            Application.ShowMessage("Unable to load PELTELIN-level settings document:\n\n" + xmlPath);
            return;
          }
        }


        this.Doc = new System.Xml.XmlDocument();
        this.Doc.Load(xmlPath);
        this.DocPath = xmlPath;

        // Reset before reading, so a missing node leaves it false.
        this.UseAnnotationScale = false;
        try
        {
          XmlHelper.GetNodeValue(this.Doc, "/LinkedDataManager/UseAnnotationScale", ref this.UseAnnotationScale);
        }
        catch
        {
        }

      }
      catch (Exception ex)
      {
        Application.ShowMessage("Unable to load PELTELIN-level settings document:\n" + xmlPath + "\n\n" + ex.Message);
        this.Doc = null;
        this.DocPath = "";
        return;
      }
    }

  }
}
