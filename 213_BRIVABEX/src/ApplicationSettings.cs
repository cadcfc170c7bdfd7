/*
 * Builds the application's settings XML document in App.SettingsMetaData and answers questions
 * about it. The constructor resolves the base document path from a configuration variable.
 * LoadSettingsDocument loads that base document, records the component IDs and names, drops sheet
 * boundaries outside the expected group, and then layers a site-level and a project-level
 * SheetInfo_Settings.xml on top before sending the serialized result to the host through
 * App.SendMessage. Site and project files have an OverrideSettings section, whose content replaces
 * matching system nodes, and a MergeSettings section, whose children are copied in afterwards; a
 * project file may instead use the full schema and be merged path for path. The remaining methods
 * create site or project files from embedded templates and read flags, ignore lists, component
 * names and pick lists from the merged document, so they expect LoadSettingsDocument to have run
 * first.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections;
using System.Windows;
using System.Windows.Forms;
using ustation = Bentley.Interop.MicroStationDGN;
using BRIVABEX.Helpers;

namespace BRIVABEX
{
    /// <summary>
    /// Class for working with the configurable application settings.
    /// </summary>
    internal class ApplicationSettings
    {
        /// <summary>
        /// Resolved once by the constructor; LoadSettingsDocument loads from it and includes it in
        /// its error messages.
        /// </summary>
        internal string DocPath = "";
        /// <summary>
        /// Assigned each time LoadSiteSettingsDocument or LoadProjectSettingsDocument runs, even
        /// when no file exists at that path, and empty until then.
        /// </summary>
        internal string SiteSettingsPath = "";
        internal string ProjectSettingsPath = "";
        /// <summary>
        /// ComponentIDs and ComponentNames are parallel lists: LoadSettingsDocument adds to both in
        /// the same loop pass, so index i of one matches index i of the other, and
        /// GetSheetComponentName depends on that. Both stay null until LoadSettingsDocument gets
        /// past its root-node check.
        /// </summary>
        internal ArrayList ComponentIDs;   // certain sheet element's component ID list
        internal ArrayList ComponentNames; // certain sheet element's component Name list

        /// <summary>
        /// Supplies configuration lookup, folder paths, message boxes and host messaging, and owns
        /// SettingsMetaData, the shared document that every loading and query method here reads or
        /// changes.
        /// </summary>
        private Application App;

        internal ApplicationSettings(Application app)
        {
            App = app;

            // The base path is resolved in this order. A rooted path that exists is used as is. A
            // rooted path that does not exist falls back to SheetInfo.xml in the assembly folder.
            // A relative value is tried inside the assembly folder. For example, "Custom.xml"
            // gives AssemblyFolderPath\Custom.xml when that file exists and
            // AssemblyFolderPath\SheetInfo.xml otherwise.
            string s = App.ConfigurationVariableValue("PELTELIN_SHEETINFO_XML", true).Trim();
            string default_name = "SheetInfo.xml";
            // An unset or all-blank variable trims to "" and goes straight to the default name in
            // the assembly folder.
            if (s != "")
            {
                if (Path.IsPathRooted(s))
                {
                    if (File.Exists(s))
                    {
                        DocPath = s;
                        return;
                    }
                    else
                    {
                        // Replacing s with the default name makes the check below test
                        // AssemblyFolderPath\SheetInfo.xml instead of the missing rooted path.
                        s = default_name;
                    }
                }
                string p = App.AssemblyFolderPath + "\\" + s;
                if (File.Exists(p))
                {
                    DocPath = p;
                    return;
                }
            }
            // Reached whenever no candidate file existed. DocPath is set even if this default file
            // is missing too, so the problem only appears later as a load error message in
            // LoadSettingsDocument.
            DocPath = App.AssemblyFolderPath + "\\" + default_name;
        }

        /// <summary>
        /// This procedure attempts to load the settings XML document from the application installation folder.
        /// </summary>
        internal void LoadSettingsDocument()
        {
            // A fresh document replaces any earlier one before loading. If the load fails,
            // App.SettingsMetaData is left empty instead of holding the previous settings, and the
            // method returns before any site or project merge and before anything is sent to the
            // host.
            App.SettingsMetaData = new XmlDocument();

            try
            {
                App.SettingsMetaData.Load(DocPath);
            }
            catch (Exception ex)
            {

                string message = "Unable to load settings document:\n";
                message = message + DocPath + "\n\n";
                message += ex.Message;
                App.ShowMessageBox(message);
                return;
            }

            // A document that parses but has a different root element is also rejected here, which
            // leaves the component lists untouched and skips all later merging.
            XmlNode doc_node = App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData");
            if (doc_node == null)
            {
                string message = "Unable to load application settings document:\n";
                message = message + DocPath + "\n\n";
                message += "Root node [SheetInfoSettingsMetaData] is missing.    \n";
                App.ShowMessageBox(message);
                return;
            }

            // The lists are rebuilt on every call, so reloading the settings does not duplicate
            // entries.
            ComponentIDs = new ArrayList();
            ComponentNames = new ArrayList();

            // load up the available sheet component lists and IDs
            string xpath = "/SheetInfoSettingsMetaData/ComponentDefinitions/Components/Component";
            XmlNodeList nodes = App.SettingsMetaData.SelectNodes(xpath);
            if (nodes == null)
                return;

            string id, name;
            foreach (XmlNode node in nodes)
            {
                id = XmlHelper.GetAttributeValue(node, "ref_id");
                name = XmlHelper.GetAttributeValue(node, "name");
                // Entries whose ref_id is empty or "0" are skipped together with their name, which
                // keeps the two lists aligned. For example, ref_id="0" name="None" adds nothing to
                // either list.
                if (id.Length > 0 && id != "0")
                {
                    ComponentIDs.Add(id);
                    ComponentNames.Add(name);
                }
            }

            // remove any non-peltelin boundaries from the settings document
            xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetBoundaries/SheetBoundary[@group_id!='peltelin']";
            // Under XPath 1.0 rules, a boundary without a group_id attribute gives an empty node
            // set, so the != test is false and that boundary is kept. Only boundaries whose
            // group_id has some other value, such as "site", are removed. After this, the site
            // file is applied and then the project file, so a project override of the same node
            // replaces whatever the site file wrote.
            RemoveNodes(App.SettingsMetaData, xpath);

            // load the site and project settings documents which override and extend our settings document

            // 1. load site settings first
            LoadSiteSettingsDocument();

            // 2. load project settings second
            LoadProjectSettingsDocument();

            // 3. send our merged XML doc back to the application
            App.SendMessage("SetSettingsMetaData:" + App.SettingsMetaData.OuterXml);
        }

        /// <summary>
        /// Loads the site level settings document and merges the settings
        /// into the app's settings document.
        /// </summary>
        internal void LoadSiteSettingsDocument()
        {
            // The site file always sits next to the assembly. A missing file, a file that fails to
            // load, and a file with the wrong root all end the method silently, leaving the system
            // document as it was.
            SiteSettingsPath = App.AssemblyFolderPath + "\\SheetInfo_Settings.xml";

            if (File.Exists(SiteSettingsPath) == false)
                return;

            XmlDocument xmldoc = new XmlDocument();
            try
            {
                xmldoc.Load(SiteSettingsPath);
            }
            catch
            {
                return;
            }

            // Only the SheetInfoSiteSettings root is accepted here; a site file using the full
            // SheetInfoSettingsMetaData schema is ignored, unlike at project level.
            XmlNode doc_node = xmldoc.SelectSingleNode("/SheetInfoSiteSettings");
            if (doc_node == null)
                return;

            // remove any non-peltelin boundaries from the override settings before we process it
            string xpath = "/SheetInfoSiteSettings/OverrideSettings/SearchCriteria/SheetBoundaries/SheetBoundary[@group_id!='peltelin']";
            // Override boundaries are filtered to group "peltelin" because they replace the system
            // boundaries. Merge boundaries are filtered to group "site" below because they are
            // added to them.
            RemoveNodes(xmldoc, xpath);

            // remove any sheet boundaries that aren't site related from the document before we process it
            xpath = "/SheetInfoSiteSettings/MergeSettings/SearchCriteria/SheetBoundaries/SheetBoundary[@group_id!='site']";
            // Both filters must run before the override and merge calls below, because those calls
            // copy the boundary content across wholesale.
            RemoveNodes(xmldoc, xpath);

            // first process override settings, replacing system values content with the default values
            OverrideSiteSettings(App.SettingsMetaData, xmldoc);

            // second process add/merge settings, adding new items to system document
            MergeSiteSettings(App.SettingsMetaData, xmldoc);
        }

        /// <summary>
        /// Loads the project level settings document and merges the settings
        /// into the app's settings document.
        /// </summary>
        internal void LoadProjectSettingsDocument()
        {
            // ProjectFolderPath is joined to the file name with no separator added, so the file is
            // only found when that path already ends in one.
            ProjectSettingsPath = App.ProjectFolderPath + "SheetInfo_Settings.xml";
            string xpath = "";

            if (File.Exists(ProjectSettingsPath) == false)
                return;

            XmlDocument xmldoc = new XmlDocument();
            try
            {
                xmldoc.Load(ProjectSettingsPath);
            }
            catch
            {
                return;
            }

            // First, check whether this project-level settings document uses the
            // full settings schema.
            XmlNode doc_node = xmldoc.SelectSingleNode("/SheetInfoSettingsMetaData");
            // A project file with the full-schema root is handled by path-for-path merging only,
            // with no override step, and only its boundaries in group "project" survive the filter
            // below.
            if (doc_node != null)
            {
                // remove any boundaries from the document that aren't project related
                xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetBoundaries/SheetBoundary[@group_id!='project']";
                RemoveNodes(xmldoc, xpath);

                // merge the settings into the user's settings document
                MergeSettingsDocuments(App.SettingsMetaData, xmldoc);
                // Returning here means a file is processed under one format only, even if it also
                // held SheetInfoProjectSettings content.
                return;  // <-- exit procedure !!
            }

            // Any other root element causes the project file to be ignored without a message.
            doc_node = xmldoc.SelectSingleNode("/SheetInfoProjectSettings");
            if (doc_node == null)
                return;

            // remove any non-peltelin boundaries from the override settings before we process it
            xpath = "/SheetInfoProjectSettings/OverrideSettings/SearchCriteria/SheetBoundaries/SheetBoundary[@group_id!='peltelin']";
            // These filters mirror the site-level ones, except that merged boundaries must belong
            // to group "project" rather than "site".
            RemoveNodes(xmldoc, xpath);

            // remove any sheet boundaries that aren't project related from the document before we process it
            xpath = "/SheetInfoProjectSettings/MergeSettings/SearchCriteria/SheetBoundaries/SheetBoundary[@group_id!='project']";
            RemoveNodes(xmldoc, xpath);

            // first process override settings, replacing system values content with the default values
            OverrideProjectSettings(App.SettingsMetaData, xmldoc);

            // second process add/merge settings, adding new items to system document
            MergeProjectSettings(App.SettingsMetaData, xmldoc);
        }

        /// <summary>
        /// Detaches every node matched by xpath from its parent. A failure on a single node is
        /// swallowed and the loop continues, and a failing query is swallowed as well, so an
        /// invalid XPath simply leaves the document unchanged.
        /// </summary>
        internal void RemoveNodes(XmlDocument xmldoc, string xpath)
        {
            try
            {
                XmlNodeList nodes = xmldoc.SelectNodes(xpath);
                foreach (XmlNode node in nodes)
                {
                    try
                    {
                        node.ParentNode.RemoveChild(node);
                    }
                    catch
                    {
                    }
                }
            }
            catch
            {
            }
        }

        internal void CreateProjectSettingsDocument()
        {
            string message = "";

            // The host is asked for the current design file path through the same string-message
            // channel used to send the settings. The code treats a project root that equals the
            // design file path as meaning that no project was found.
            string design_file_path = App.SendMessage("GetCurrentDesignFilePath");
            string project_root = App.SheetInfo.GetProjectRoot(design_file_path);
            if (project_root == design_file_path)
            {
                message = "Unable to create a project-level settings XML file: \n\n";
                message += "The current design file isn't contained within a valid project.";
                App.ShowWarningBox(message);
                return;
            }
            // This path is built from the project root with an explicit separator, and the file
            // name matches the one LoadProjectSettingsDocument looks for.
            string project_settings_path = project_root + "\\SheetInfo_Settings.xml";

            if (File.Exists(project_settings_path))
            {
                message = "A project-level settings XML file already exists.\n";
                message = message + project_settings_path + "\n\n";
                message += "Overwrite the existing file with a new settings file?";
                // Only the exact string "Cancel" aborts; any other result returned by the dialog
                // goes on to delete the existing file and write a new one.
                string result = App.ShowQuestionBox(message, "Overwrite existing file?", MessageBoxButtons.OKCancel);
                if (result == "Cancel")
                    return;

                try
                {
                    // The old file is deleted before the template is written, so an existing file
                    // is replaced rather than merged with the template.
                    File.Delete(project_settings_path);
                }
                catch (Exception ex)
                {
                    message = "Unable to overwrite the existing file: \n";
                    message = message + project_settings_path + "\n\n";
                    message += ex.Message;
                    App.ShowWarningBox(message);
                    return;
                }
            }


            try
            {
                // If the template loader returns null, the Save call throws a
                // NullReferenceException, which the catch below reports like any other write
                // failure.
                XmlDocument xmldoc = LoadProjectSettingsTemplate();
                xmldoc.Save(project_settings_path);
            }
            catch (Exception ex)
            {
                message = "Unable to create project-level settings XML file: \n";
                message = message + project_settings_path + "\n\n";
                message += ex.Message;
                App.ShowWarningBox(message);
                return;
            }

            // Nothing here merges the new file into App.SettingsMetaData; it only takes effect the
            // next time LoadProjectSettingsDocument runs.
            message = "The project-level settings XML file is now created:\n\n";
            message = message + project_settings_path + "\n\n\n";
            message += "You can view/edit this file using any standard XML or text editor.\n";
            message += "SheetInfo will need to be reloaded to load any new changes\n";
            message += "saved to the XML file.";
            App.ShowMessageBox(message);
        }

        /// <summary>
        /// Works like CreateProjectSettingsDocument but needs no open project. The target is the
        /// assembly folder, the same path that LoadSiteSettingsDocument reads.
        /// </summary>
        internal void CreateSiteSettingsDocument()
        {
            string message = "";

            string site_settings_path = App.AssemblyFolderPath + "\\SheetInfo_Settings.xml";

            if (File.Exists(site_settings_path))
            {
                message = "A site-level settings XML file already exists.\n";
                message = message + site_settings_path + "\n\n";
                message += "Overwrite the existing file with a new settings file?";
                string result = App.ShowQuestionBox(message, "Overwrite existing file?", MessageBoxButtons.OKCancel);
                if (result == "Cancel")
                    return;

                try
                {
                    File.Delete(site_settings_path);
                }
                catch (Exception ex)
                {
                    message = "Unable to overwrite the existing file: \n";
                    message = message + site_settings_path + "\n\n";
                    message += ex.Message;
                    App.ShowWarningBox(message);
                    return;
                }
            }


            try
            {
                XmlDocument xmldoc = LoadSiteSettingsTemplate();
                xmldoc.Save(site_settings_path);
            }
            catch (Exception ex)
            {
                message = "Unable to create site-level settings XML file: \n";
                message = message + site_settings_path + "\n\n";
                message += ex.Message;
                App.ShowWarningBox(message);
                return;
            }

            message = "The site-level settings XML file is now created:\n\n";
            message = message + site_settings_path + "\n\n\n";
            message += "You can view/edit this file using any standard XML or text editor.\n";
            message += "SheetInfo will need to be reloaded to load any new changes\n";
            message += "saved to the XML file.";
            App.ShowMessageBox(message);
        }

        /// <summary>
        /// Reads the template from an embedded resource and parses it. If fetching the resource
        /// throws, null is returned. If parsing throws, the already-created empty XmlDocument is
        /// returned instead, because xmldoc was assigned before LoadXml ran.
        /// </summary>
        internal XmlDocument LoadSiteSettingsTemplate()
        {
            XmlDocument xmldoc = null;
            try
            {
                string n = "BRIVABEX.SheetInfo.XmlTemplates.SiteSettings.xml";
                string s = AssemblyHelper.GetEmbeddedResource(n);
                xmldoc = new XmlDocument();
                xmldoc.LoadXml(s);
            }
            catch
            {
            }
            return xmldoc;
        }

        /// <summary>
        /// Same behaviour as LoadSiteSettingsTemplate, using the project template resource: null
        /// when the resource fetch fails, an empty document when parsing fails.
        /// </summary>
        internal XmlDocument LoadProjectSettingsTemplate()
        {
            XmlDocument xmldoc = null;
            try
            {
                string n = "BRIVABEX.SheetInfo.XmlTemplates.ProjectSettings.xml";
                string s = AssemblyHelper.GetEmbeddedResource(n);
                xmldoc = new XmlDocument();
                xmldoc.LoadXml(s);
            }
            catch
            {
            }
            return xmldoc;
        }

        /// <summary>
        /// These wrappers only supply the root element name that OverrideSettings places in front
        /// of each settings path.
        /// </summary>
        private void OverrideSiteSettings(XmlDocument system_doc, XmlDocument site_doc)
        {
            OverrideSettings(system_doc, site_doc, "SheetInfoSiteSettings");
        }

        private void OverrideProjectSettings(XmlDocument system_doc, XmlDocument project_doc)
        {
            OverrideSettings(system_doc, project_doc, "SheetInfoProjectSettings");
        }

        /// <summary>
        /// Pairs each system path under /SheetInfoSettingsMetaData with the same relative path
        /// under /settings_name/OverrideSettings, and overrides each pair in turn. Only the sheet
        /// types and data fields listed here by exact name take part, so an element with any other
        /// name in the settings file is ignored. For example, with "SheetInfoSiteSettings" the
        /// first settings path becomes
        /// /SheetInfoSiteSettings/OverrideSettings/Cells/EngineeringRecordCells.
        /// </summary>
        private void OverrideSettings(XmlDocument system_doc, XmlDocument settings_doc, string settings_name)
        {
            string system_xpath = "";
            string settings_xpath = "";
            string sys_xpath = "";
            string doc_xpath = "";

            // ---------------------------------------------
            // do Cells first

            system_xpath = "/SheetInfoSettingsMetaData/Cells/EngineeringRecordCells";
            settings_xpath = "/" + settings_name + "/OverrideSettings/Cells/EngineeringRecordCells";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            // ---------------------------------------------
            // do SearchCriteria

            system_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetNumberReferences";
            settings_xpath = "/" + settings_name + "/OverrideSettings/SearchCriteria/SheetNumberReferences";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetBoundaries";
            settings_xpath = "/" + settings_name + "/OverrideSettings/SearchCriteria/SheetBoundaries";
            // Replacing the whole boundaries content means the peltelin-only filter applied by the
            // caller decides which boundaries the system document ends up with.
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            // The trailing slash lets each step below append a name-filtered element directly to
            // form a complete path.
            sys_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetTypes/";
            doc_xpath = "/" + settings_name + "/OverrideSettings/SearchCriteria/SheetTypes/";

            // The name predicate is an exact string comparison, so a difference in case or spacing
            // in the settings file means no match and no override for that sheet type.
            system_xpath = sys_xpath + "SheetType[@name='02-BUILDING CONSTRUCTION PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='02-BUILDING CONSTRUCTION PLANS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='03-LANDSCAPE PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='03-LANDSCAPE PLANS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='04-LIGHTING PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='04-LIGHTING PLANS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='05-ROADWAY PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='05-ROADWAY PLANS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='06-SIGNALIZATION PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='06-SIGNALIZATION PLANS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='07-SIGNING AND PAVEMENT MARKING PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='07-SIGNING AND PAVEMENT MARKING PLANS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='08-BRIDGE HYDRAULIC PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='08-BRIDGE HYDRAULIC PLANS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='09-ROADWAY SOILS SURVEY']";
            settings_xpath = doc_xpath + "SheetType[@name='09-ROADWAY SOILS SURVEY']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='10-RIGHT OF WAY MAPS']";
            settings_xpath = doc_xpath + "SheetType[@name='10-RIGHT OF WAY MAPS']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            sys_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetDataFields/";
            doc_xpath = "/" + settings_name + "/OverrideSettings/SearchCriteria/SheetDataFields/";

            system_xpath = sys_xpath + "SheetDataField[@name='EngineeringRecord']";
            settings_xpath = doc_xpath + "SheetDataField[@name='EngineeringRecord']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='SheetNumber']";
            settings_xpath = doc_xpath + "SheetDataField[@name='SheetNumber']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='SheetDescription']";
            settings_xpath = doc_xpath + "SheetDataField[@name='SheetDescription']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='ProjectDescription']";
            settings_xpath = doc_xpath + "SheetDataField[@name='ProjectDescription']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='RoadNumber']";
            settings_xpath = doc_xpath + "SheetDataField[@name='RoadNumber']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='FPI']";
            settings_xpath = doc_xpath + "SheetDataField[@name='FPI']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='County']";
            settings_xpath = doc_xpath + "SheetDataField[@name='County']";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            // GetIndexingIgnoreFiles and GetIndexingIgnoreFolders later read these lists, so a
            // non-empty override replaces the whole list instead of adding to it.
            system_xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFiles";
            settings_xpath = "/" + settings_name + "/OverrideSettings/IndexingIgnoreFiles";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFolders";
            settings_xpath = "/" + settings_name + "/OverrideSettings/IndexingIgnoreFolders";
            OverrideSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);
        }

        private void MergeSiteSettings(XmlDocument system_doc, XmlDocument site_doc)
        {
            MergeSettings(system_doc, site_doc, "SheetInfoSiteSettings");
        }

        private void MergeProjectSettings(XmlDocument system_doc, XmlDocument project_doc)
        {
            MergeSettings(system_doc, project_doc, "SheetInfoProjectSettings");
        }

        /// <summary>
        /// Walks the same node list in the same order as OverrideSettings, but reads from the
        /// MergeSettings section and hands each pair to MergeSettingsNodes, so child content is
        /// copied in instead of replacing the existing content.
        /// </summary>
        private void MergeSettings(XmlDocument system_doc, XmlDocument settings_doc, string settings_name)
        {
            string system_xpath = "";
            string settings_xpath = "";
            string sys_xpath = "";
            string doc_xpath = "";

            // ---------------------------------------------
            // do Cells first

            system_xpath = "/SheetInfoSettingsMetaData/Cells/EngineeringRecordCells";
            settings_xpath = "/" + settings_name + "/MergeSettings/Cells/EngineeringRecordCells";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            // ---------------------------------------------
            // do SearchCriteria

            system_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetNumberReferences";
            settings_xpath = "/" + settings_name + "/MergeSettings/SearchCriteria/SheetNumberReferences";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetBoundaries";
            settings_xpath = "/" + settings_name + "/MergeSettings/SearchCriteria/SheetBoundaries";
            // The caller has already kept only boundaries in group "site" or "project" in this
            // section, so only those are copied into the system boundaries.
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);


            sys_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetTypes/";
            doc_xpath = "/" + settings_name + "/MergeSettings/SearchCriteria/SheetTypes/";

            system_xpath = sys_xpath + "SheetType[@name='02-BUILDING CONSTRUCTION PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='02-BUILDING CONSTRUCTION PLANS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='03-LANDSCAPE PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='03-LANDSCAPE PLANS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='04-LIGHTING PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='04-LIGHTING PLANS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='05-ROADWAY PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='05-ROADWAY PLANS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='06-SIGNALIZATION PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='06-SIGNALIZATION PLANS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='07-SIGNING AND PAVEMENT MARKING PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='07-SIGNING AND PAVEMENT MARKING PLANS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='08-BRIDGE HYDRAULIC PLANS']";
            settings_xpath = doc_xpath + "SheetType[@name='08-BRIDGE HYDRAULIC PLANS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='09-ROADWAY SOILS SURVEY']";
            settings_xpath = doc_xpath + "SheetType[@name='09-ROADWAY SOILS SURVEY']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetType[@name='10-RIGHT OF WAY MAPS']";
            settings_xpath = doc_xpath + "SheetType[@name='10-RIGHT OF WAY MAPS']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            sys_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetDataFields/";
            doc_xpath = "/" + settings_name + "/MergeSettings/SearchCriteria/SheetDataFields/";

            system_xpath = sys_xpath + "SheetDataField[@name='EngineeringRecord']";
            settings_xpath = doc_xpath + "SheetDataField[@name='EngineeringRecord']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='SheetNumber']";
            settings_xpath = doc_xpath + "SheetDataField[@name='SheetNumber']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='SheetDescription']";
            settings_xpath = doc_xpath + "SheetDataField[@name='SheetDescription']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='ProjectDescription']";
            settings_xpath = doc_xpath + "SheetDataField[@name='ProjectDescription']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='RoadNumber']";
            settings_xpath = doc_xpath + "SheetDataField[@name='RoadNumber']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='FPI']";
            settings_xpath = doc_xpath + "SheetDataField[@name='FPI']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = sys_xpath + "SheetDataField[@name='County']";
            settings_xpath = doc_xpath + "SheetDataField[@name='County']";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFiles";
            settings_xpath = "/" + settings_name + "/MergeSettings/IndexingIgnoreFiles";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);

            system_xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFolders";
            settings_xpath = "/" + settings_name + "/MergeSettings/IndexingIgnoreFolders";
            MergeSettingsNodes(system_doc, system_xpath, settings_doc, settings_xpath);
        }

        /// <summary>
        /// Used for full-schema project files, so the same XPath addresses the node in both
        /// documents. Unlike MergeSettings, this method has no SheetNumberReferences step.
        /// </summary>
        internal void MergeSettingsDocuments(XmlDocument system_doc, XmlDocument project_doc)
        {
            string base_xpath = "";
            string sys_xpath = "";

            // ---------------------------------------------
            // do Cells first

            sys_xpath = "/SheetInfoSettingsMetaData/Cells/EngineeringRecordCells";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            // ---------------------------------------------
            // do SearchCriteria

            sys_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetBoundaries";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);


            base_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetTypes/";

            sys_xpath = base_xpath + "SheetType[@name='02-BUILDING CONSTRUCTION PLANS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='03-LANDSCAPE PLANS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='04-LIGHTING PLANS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='05-ROADWAY PLANS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='06-SIGNALIZATION PLANS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='07-SIGNING AND PAVEMENT MARKING PLANS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='08-BRIDGE HYDRAULIC PLANS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='09-ROADWAY SOILS SURVEY']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetType[@name='10-RIGHT OF WAY MAPS']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            base_xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetDataFields/";

            sys_xpath = base_xpath + "SheetDataField[@name='EngineeringRecord']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetDataField[@name='SheetNumber']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetDataField[@name='SheetDescription']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetDataField[@name='ProjectDescription']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetDataField[@name='RoadNumber']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetDataField[@name='FPI']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = base_xpath + "SheetDataField[@name='County']";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFiles";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);

            sys_xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFolders";
            MergeSettingsNodes(system_doc, project_doc, sys_xpath);
        }



        /// <summary>
        /// Replaces the children and text of the system node with the settings node's InnerXml;
        /// attributes on the system element itself are kept, because InnerXml does not include
        /// them. Nothing happens if either node is missing or the settings node is empty; for
        /// example, an empty &lt;EngineeringRecordCells/&gt; leaves the system cells as they were.
        /// Any exception is swallowed.
        /// </summary>
        internal void OverrideSettingsNodes(XmlDocument system_doc, string system_xpath, XmlDocument project_doc, string project_xpath)
        {
            try
            {
                XmlNode system_node = system_doc.SelectSingleNode(system_xpath);
                XmlNode project_node = project_doc.SelectSingleNode(project_xpath);
                if (system_node != null && project_node != null && project_node.InnerXml.Length > 0)
                {
                    system_node.InnerXml = project_node.InnerXml;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Calls XmlHelper.CopyChildNodes with the system node first and the settings node second,
        /// and only when both paths resolve to a node. Query errors and copy errors are swallowed.
        /// </summary>
        internal void MergeSettingsNodes(XmlDocument system_doc, string system_xpath, XmlDocument project_doc, string project_xpath)
        {
            try
            {
                XmlNode system_node = system_doc.SelectSingleNode(system_xpath);
                XmlNode project_node = project_doc.SelectSingleNode(project_xpath);
                if (system_node != null && project_node != null)
                {
                    XmlHelper.CopyChildNodes(system_node, project_node);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Same-path overload for full-schema project files, where one XPath is evaluated against
        /// both documents.
        /// </summary>
        internal void MergeSettingsNodes(XmlDocument system_doc, XmlDocument project_doc, string xpath)
        {
            try
            {
                XmlNode system_node = system_doc.SelectSingleNode(xpath);
                XmlNode project_node = project_doc.SelectSingleNode(xpath);
                if (system_node != null && project_node != null)
                {
                    XmlHelper.CopyChildNodes(system_node, project_node);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The element text is trimmed and lowercased before Boolean.Parse, so " True " gives true.
        /// A value such as "yes", a missing element, or any other exception gives false.
        /// </summary>
        internal bool UseAnnotationScale()
        {
            try
            {
                string xpath = "/SheetInfoSettingsMetaData/UseAnnotationScale";
                string val = XmlHelper.GetInnerText(App.SettingsMetaData, xpath).Trim().ToLower();
                return Boolean.Parse(val);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Joins the name attributes of the File entries with ';'. A separator is added only when
        /// both the text so far and the new value are non-empty, so the values "a", "", "b" give
        /// "a;b", and a leading blank adds no leading ';'. If any step throws, the part already
        /// joined is returned.
        /// </summary>
        internal string GetIndexingIgnoreFiles()
        {
            string s = "";
            try
            {
                string xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFiles/File";
                XmlNodeList xnodes = App.SettingsMetaData.SelectNodes(xpath);
                string val;
                foreach (XmlNode node in xnodes)
                {
                    val = XmlHelper.GetAttributeValue(node, "name");
                    if (s.Length > 0 && val.Length > 0)
                    {
                        s += ";";
                    }
                    s += val;
                }
            }
            catch
            {
                if (s == null) s = "";
            }
            return s;
        }

        /// <summary>
        /// Follows the same joining rule as GetIndexingIgnoreFiles, but reads the name attributes
        /// of the Folder entries.
        /// </summary>
        internal string GetIndexingIgnoreFolders()
        {
            string s = "";
            try
            {
                string xpath = "/SheetInfoSettingsMetaData/IndexingIgnoreFolders/Folder";
                XmlNodeList xnodes = App.SettingsMetaData.SelectNodes(xpath);
                string val;
                foreach (XmlNode node in xnodes)
                {
                    val = XmlHelper.GetAttributeValue(node, "name");
                    if (s.Length > 0 && val.Length > 0)
                    {
                        s += ";";
                    }
                    s += val;
                }
            }
            catch
            {
                if (s == null) s = "";
            }
            return s;
        }

        /// <summary>
        /// Walks ComponentIDs while counting a parallel index and returns the name found at that
        /// index in App.Settings.ComponentNames. It returns "" when nothing matches or when
        /// anything throws, including when ComponentIDs is still null.
        /// </summary>
        internal string GetSheetComponentName(string component_id)
        {
            int i;
            string item, result;

            try
            {
                i = -1;
                foreach (string id in ComponentIDs)
                {
                    i++;
                    item = id;
                    item = item.Trim();
                    // Only the stored ID is trimmed, and the comparison is exact and
                    // case-sensitive. For example, stored IDs "12" and " 7" with component_id "7"
                    // match at index 1.
                    if (component_id == item)
                    {
                        try
                        {
                            result = App.Settings.ComponentNames[i].ToString();
                            return result;
                        }
                        catch
                        {
                        }
                    }
                }
            }
            catch
            {
            }
            return "";
        }

        /// <summary>
        /// Fills a pick list whose first entry is a blank choice, followed by each non-empty refid
        /// attribute of the digital signature cells (refid here, not the ref_id used for
        /// components).
        /// </summary>
        internal void CreateDigitalSignaturesList(System.Collections.IList items)
        {
            items.Clear();
            items.Add("");
            string xpath = "/SheetInfoSettingsMetaData/Cells/DigitalSignatureCells/DigitalSignatureCell";
            XmlNodeList nodes = App.SettingsMetaData.SelectNodes(xpath);
            if (nodes != null)
            {
                string refid;
                foreach (XmlNode node in nodes)
                {
                    refid = XmlHelper.GetAttributeValue(node, "refid");
                    if (refid.Length > 0)
                    {
                        items.Add(refid);
                    }
                }
            }
        }

        /// <summary>
        /// Because of the leading blank entry, list position i+1 holds ComponentNames[i].
        /// ComponentNames is not checked for null, so this needs LoadSettingsDocument to have
        /// passed its root check first.
        /// </summary>
        internal void CreateComponentOverrideList(System.Collections.IList items)
        {
            items.Clear();
            items.Add("");
            for (int i = 0; i < ComponentNames.Count; i++)
            {
                items.Add(ComponentNames[i].ToString());
            }
        }

        /// <summary>
        /// Builds the same kind of list as CreateDigitalSignaturesList: a blank choice first, then
        /// the non-empty refid attributes of the engineering record cells in the merged document.
        /// </summary>
        internal void CreateEngineeringRecordList(System.Collections.IList items)
        {
            items.Clear();
            items.Add("");
            string xpath = "/SheetInfoSettingsMetaData/Cells/EngineeringRecordCells/EngineeringRecordCell";
            XmlNodeList nodes = App.SettingsMetaData.SelectNodes(xpath);
            if (nodes != null)
            {
                string refid;
                foreach (XmlNode node in nodes)
                {
                    refid = XmlHelper.GetAttributeValue(node, "refid");
                    if (refid.Length > 0)
                    {
                        items.Add(refid);
                    }
                }
            }
        }

        /// <summary>
        /// The result comes from the merged document, so it reflects site and project overrides
        /// only after LoadSettingsDocument has completed.
        /// </summary>
        internal XmlNodeList GetSheetDataFields()
        {
            string xpath = "/SheetInfoSettingsMetaData/SearchCriteria/SheetDataFields/SheetDataField";
            return App.SettingsMetaData.SelectNodes(xpath);
        }

    }
}
