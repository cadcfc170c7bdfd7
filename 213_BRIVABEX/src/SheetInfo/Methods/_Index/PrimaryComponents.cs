/*
 * Chooses a primary component id for a sheet index and writes it into the index XML. Each entry
 * point rereads ComponentDefinitions from the application's settings metadata, where
 * PrimaryComponentRules supplies a default id and folder rules. The id comes either from the
 * primary_component attribute of a stored project index or from the folder of the file that holds
 * the sheet numbered 1. ApplyPrimaryComponent first rebuilds ComponentMetadata in the index from
 * the configured Components and records the chosen id there. It then stamps the id and its
 * component name on each sheet whose SheetComponent has sequence 0.
 */
using System;
using System.Xml;
using BRIVABEX.SheetInfo.XmlWrappers.NavigatorIndex.SheetNode;

namespace BRIVABEX.SheetInfo.Methods._Index
{
    internal class PrimaryComponents
    {
        internal Application App;
        /// <summary>
        /// Reread from the settings at the start of each method, so it follows the current settings
        /// rather than those present at construction.
        /// </summary>
        internal XmlNode SheetComponentDefinitionsNode;

        internal PrimaryComponents(Application app)
        {
            this.App = app;
        }

        /// <summary>
        /// Reads the id from the project index stored for the given file path. -1 means the rules
        /// node or a parseable default is missing. A missing index, or a missing or non-numeric
        /// primary_component attribute, gives the default.
        /// </summary>
        internal int DeterminePrimaryComponent(string fullfilepath)
        {
            this.SheetComponentDefinitionsNode =
                this.App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");

            XmlNode rulesNode = this.SheetComponentDefinitionsNode.SelectSingleNode("./PrimaryComponentRules");
            if (rulesNode == null) { return -1; }

            int component_id = 0;
            // A missing attribute or a non-numeric value throws, is caught, and gives -1.
            try { component_id = int.Parse(rulesNode.Attributes["default_component_id"].Value); }
            catch { return -1; }

            //----------

            System.Xml.XmlDocument doc = this.App.SheetInfo.GetProjectIndex(fullfilepath);
            if (doc == null) { return component_id; }

            string xpath;

            //-----

            string primaryComponentId;

            try
            {
                xpath = "/KeySheetFiles/ComponentMetadata";

                primaryComponentId =
                    BRIVABEX.Helpers.XmlHelper.GetAttributeValue(doc, xpath, "primary_component");

                component_id = int.Parse(primaryComponentId);
            }
            catch { }

            return component_id;
        }

        /// <summary>
        /// Derives the id from the sheets of an in-memory index. Only sheets whose SheetComponent
        /// has sequence 0 are examined, and the first whose trimmed sheet number parses to 1
        /// decides: its file's component folder is matched against the Folder rules.
        /// </summary>
        internal int DeterminePrimaryComponent(System.Xml.XmlDocument indexDoc)
        {
            this.SheetComponentDefinitionsNode =
                this.App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");

            XmlNode rulesNode = this.SheetComponentDefinitionsNode.SelectSingleNode("./PrimaryComponentRules");
            if (rulesNode == null) { return -1; }

            int component_id = 0;
            try { component_id = int.Parse(rulesNode.Attributes["default_component_id"].Value); }
            catch { return -1; }

            if (indexDoc == null) { return component_id; }

            string xpath;

            //-----

            try
            {
                xpath = "/KeySheetFiles/DgnMetadata/SheetMetadata/SheetComponent [@sequence='0']";
                XmlNodeList nodes = indexDoc.SelectNodes(xpath);
                if (nodes == null || nodes.Count <= 0) { return component_id; }

                foreach (XmlNode componentNode in nodes)
                {
                    try
                    {
                        XmlNode sheetNode = componentNode.ParentNode;
                        Version03 sheetVer03 = new Version03(sheetNode);

                        string sheetNumber = sheetVer03.GetSheetNumber().Trim();

                        if (sheetNumber.Length <= 0) { continue; }

                        int i;
                        // Non-numeric numbers are skipped. " 01 " trims to "01" and parses to 1,
                        // so that sheet is accepted.
                        try { i = int.Parse(sheetNumber); }
                        catch { continue; }

                        if (i != 1) { continue; }

                        // The sheet's parent holds the FileLocation of its file, stored relative
                        // to the project folder.
                        XmlNode dgnmetadataNode = sheetNode.ParentNode;

                        XmlNode filepathNode =
                            dgnmetadataNode.SelectSingleNode("./FileLocation/FilePath");
                        string relative_filepath = filepathNode.InnerText;

                        string full_filepath =
                            this.App.GetAbsolutePath(
                                this.App.ProjectFolderPath, relative_filepath);

                        string componentFolder =
                            this.App.SheetInfo.GetComponentFolderName(full_filepath);

                        XmlNode ruleNode = null;
                        // The first Folder rule whose value exactly equals the folder name wins.
                        foreach (XmlNode candidateNode in rulesNode.SelectNodes("./Rule[@type='Folder']"))
                        {
                            XmlAttribute valueAttribute = candidateNode.Attributes["value"];
                            if (valueAttribute != null && valueAttribute.Value == componentFolder)
                            {
                                ruleNode = candidateNode;
                                break;
                            }
                        }

                        // If no rule matched, ruleNode is null and the exception is caught, so the
                        // default stays.
                        try
                        {
                            string strComponentId = ruleNode.Attributes["component_id"].Value;
                            component_id = int.Parse(strComponentId);
                        }
                        catch { }

                        // Only the first sheet numbered 1 that gets this far is used, whether or
                        // not a rule matched; a failure before this point moves on to the next
                        // sheet.
                        break;
                    }
                    catch { }
                }
            }
            catch { }

            //----------

            return component_id;
        }

        /// <summary>
        /// Stamps the given id and its component name on the parent sheet of each sequence-0
        /// SheetComponent. A sheet that fails is skipped and the rest are still updated.
        /// </summary>
        internal void ApplyPrimaryComponent(System.Xml.XmlDocument indexDoc, int primary_component_id)
        {
            this.SheetComponentDefinitionsNode =
                this.App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");

            if (indexDoc == null) { return; }

            string xpath =
                "/KeySheetFiles/DgnMetadata/SheetMetadata/SheetComponent [@sequence='0']";
            XmlNodeList nodes = indexDoc.SelectNodes(xpath);
            if (nodes == null || nodes.Count <= 0) { return; }

            string component = this.App.SheetInfo.GetComponentName(primary_component_id);

            foreach (XmlNode componentNode in nodes)
            {
                try
                {
                    XmlNode sheetNode = componentNode.ParentNode;
                    Version03 sheetVer03 = new Version03(sheetNode);

                    sheetVer03.SetSheetComponentSequence(primary_component_id.ToString());

                    sheetVer03.SetSheetComponent(component);
                }
                catch { }
            }
        }

        /// <summary>
        /// The metadata node is rebuilt before the id is chosen, so missing Components settings
        /// stop the method before any sheet changes. The id is read from the stored project index
        /// at index_fullpath, not from indexDoc, and -1 is written as it is.
        /// </summary>
        internal void ApplyPrimaryComponent(System.Xml.XmlDocument indexDoc, string index_fullpath)
        {
            this.SheetComponentDefinitionsNode =
                this.App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");

            if (indexDoc == null) { return; }

            XmlAttribute attribute = this.CreateComponentMetadataNode(indexDoc);
            if (attribute == null) { return; }

            int primary_component_id = this.DeterminePrimaryComponent(index_fullpath);

            attribute.Value = primary_component_id.ToString();

            this.ApplyPrimaryComponent(indexDoc, primary_component_id);

        }

        /// <summary>
        /// Follows the same order as the overload above, but derives the id from the sheets of
        /// indexDoc itself.
        /// </summary>
        internal void ApplyPrimaryComponent(System.Xml.XmlDocument indexDoc)
        {
            this.SheetComponentDefinitionsNode =
                this.App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");

            if (indexDoc == null) { return; }

            XmlAttribute attribute = this.CreateComponentMetadataNode(indexDoc);
            if (attribute == null) { return; }

            int primary_component_id = this.DeterminePrimaryComponent(indexDoc);

            attribute.Value = primary_component_id.ToString();

            this.ApplyPrimaryComponent(indexDoc, primary_component_id);
        }

        /// <summary>
        /// Returns the empty primary_component attribute for the caller to fill, or null when the
        /// settings lack ComponentDefinitions or Components. An existing ComponentMetadata loses
        /// all its children and attributes before the configured Components are copied in, so
        /// earlier content is not kept.
        /// </summary>
        private XmlAttribute CreateComponentMetadataNode(System.Xml.XmlDocument indexDoc)
        {
            if (indexDoc == null) { return null; }

            this.SheetComponentDefinitionsNode =
                this.App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");

            if (this.SheetComponentDefinitionsNode == null) { return null; }

            XmlNode componentsNode = this.SheetComponentDefinitionsNode.SelectSingleNode("./Components");            
            if (componentsNode == null) { return null; }

            XmlNode cmNode = indexDoc.SelectSingleNode("/KeySheetFiles/ComponentMetadata");
            if (cmNode != null) 
            { 
                cmNode.RemoveAll(); 
            }
            else
            {
                cmNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(indexDoc, "ComponentMetadata", false);
                if (cmNode == null) { return null; }
            }

            BRIVABEX.Helpers.XmlHelper.CopyNode(componentsNode, cmNode);

            XmlAttribute attribute =
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(cmNode, "primary_component", "");

            return attribute;
        }
    }
}
