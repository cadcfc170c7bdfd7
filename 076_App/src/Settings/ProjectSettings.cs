/*
 * Holds the project settings document, which starts from an XML template embedded in the assembly.
 * LoadProjectSettings flattens the template into leaf XPaths, takes each path's value from a
 * project file where present, then rebuilds the document from a fresh template and applies those
 * values. If anything throws, the previous document and path are restored. SaveProjectSettings
 * writes the current document out.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using BELTALOR.Helpers;

namespace App.Settings
{
  internal class ProjectSettings : _Settings
  {
    private const string XML_TEMPLATE = "App.Templates.ProjectSettings.xml";



    internal ProjectSettings()
    {
      this.XPATH_SETTINGS = "/LinkedDataManager/ProjectSettings";
      this.XPATH_TEMPLATES = "";
      NewDocument();
    }


    internal void NewDocument()
    {
      this.DocPath = "";
      try
      {
        this.Doc = this.GetTemplateDoc();
      }
      catch (Exception ex)
      {
        Application.ShowException(ex);
        this.Doc = null;
      }
    }


    internal XmlDocument GetTemplateDoc()
    {
      string xml = AssemblyHelper.GetEmbeddedResource(ProjectSettings.XML_TEMPLATE);
      System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
      doc.LoadXml(xml);
      return doc;
    }



    /// <summary>
    /// A missing file returns silently and keeps the current document. Only paths present in the
    /// template are read from the file, so extra nodes in it are ignored.
    /// </summary>
    internal void LoadProjectSettings(string filePath)
    {
      System.Xml.XmlDocument doc = this.Doc;
      string docPath = this.DocPath;

      try
      {
        if (!System.IO.File.Exists(filePath)) { return; }

        XmlDocument projectXml = new XmlDocument();
        projectXml.Load(filePath);
        ValidateSettingsDocument(projectXml);

        List<string> newPaths = new List<string>();
        List<string> newValues = new List<string>();

        XmlDocument templateXml = GetTemplateDoc();
        this.FillSettingLists(templateXml, "", newPaths, newValues);

        this.UpdateSettingValues(projectXml, newPaths, newValues);

        this.NewDocument();
        this.DocPath = filePath;
        this.Set("", newPaths, newValues);
      }
      catch (Exception ex)
      {
        Application.ShowException(ex);

        this.Doc = doc;
        this.DocPath = docPath;
      }
    }

    /// <summary>
    /// Recursively collects each leaf under xpath together with its text; a leaf is a node with no
    /// children or with a single text child. An empty xpath starts at the settings root.
    /// </summary>
    private void FillSettingLists(XmlDocument doc, string xpath, List<string> settingPaths, List<string> settingValues)
    {
      if (xpath == "") { xpath = this.XPATH_SETTINGS; }

      XmlNode parentNode = doc.SelectSingleNode(xpath);
      if (parentNode == null) { return; }
      if (parentNode.HasChildNodes)
      {
        if (parentNode.ChildNodes.Count == 1 && parentNode.ChildNodes[0].NodeType == XmlNodeType.Text)
        {
          // then this is a leaf node
        }
        else
        {
          // look for more child nodes recursively
          foreach (XmlNode cnode in parentNode.ChildNodes)
          {
            this.FillSettingLists(doc, xpath + "/" + cnode.Name, settingPaths, settingValues);
          }

          return;
        }
      }

      // add leaf node to the setting lists
      settingPaths.Add(xpath);
      settingValues.Add(parentNode.InnerText);
    }



    private void UpdateSettingValues(XmlDocument doc, List<string> settingPaths, List<string> settingValues)
    {
      XmlNode node = null;

      for (int i = 0; i < settingPaths.Count; i++)
      {
        node = doc.SelectSingleNode(settingPaths[i]);
        if (node != null)
        {
          settingValues[i] = node.InnerText;
          if (settingPaths[i].StartsWith(XPATH_SETTINGS))
          {
            // For example "/LinkedDataManager/ProjectSettings/Text/MaxLines" becomes
            // "Text/MaxLines", and the +1 also drops the slash. Paths missing from the project
            // file keep their full XPath and their template value.
            settingPaths[i] = settingPaths[i].Substring(XPATH_SETTINGS.Length + 1); // shorten the xpath by removing the leading text
          }
        }
      }
    }




    private void ValidateSettingsDocument(XmlDocument doc)
    {
      XmlNode node = doc.SelectSingleNode(XPATH_SETTINGS);
      if (node == null) { throw new Exception("Invalid project settings document"); }
    }




    /// <summary>
    /// An empty path saves to the current DocPath, and the target folder is created if needed.
    /// </summary>
    internal void SaveProjectSettings(string filePath)
    {
      if (filePath == "") { filePath = this.DocPath; }
      System.IO.FileInfo fi = new System.IO.FileInfo(filePath);
      fi.Directory.Create();
      this.Doc.Save(filePath);
      this.DocPath = filePath;
    }



  }
}
