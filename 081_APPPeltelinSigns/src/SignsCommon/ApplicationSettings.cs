using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

namespace SignsCommon
{
    /// <summary>
    /// The sign settings read from Peltelin.Signs.xml beside the plug-in
    /// (written from its callers): the panel definitions (applications, classes with their block library, layer
    /// and guide-sign flag, panels with block, description and sizes), the states with their panel and post layers
    /// and label text, and the post definitions PeltelinSignsXmlPosts reads from the same document.
    /// </summary>
    public class ApplicationSettings
    {
        public const string Path_Panel_Classes = "ApplicationSettings/SignPanels/Application/Class";

        public PeltelinSignsXmlDocument peltelinXmlDoc { get; }
        public List<PanelDef> panelDefs { get; private set; } = new List<PanelDef>();
        public List<PostDef> postDefs { get; private set; } = new List<PostDef>();

        /// <summary>The plug-in's folder.</summary>
        public string DocFolder { get; }
        /// <summary>The default settings file in the plug-in's folder.</summary>
        public string DefaultsPath => Path.Combine(DocFolder, "SettingsDefault.xml");

        public ApplicationSettings(string appFolder)
        {
            DocFolder = appFolder;
            peltelinXmlDoc = new PeltelinSignsXmlDocument();
            if (peltelinXmlDoc.IsDocPathFound() && peltelinXmlDoc.LoadPeltelinSignsXmlDocument() && peltelinXmlDoc.IsValidPeltelinSignsXmlDocument())
            {
                RefreshPanelDefs();
            }
            else
            {
                Common.LogUtility.Log("ApplicationSettings: unable to load " + peltelinXmlDoc.PeltelinSignsXmlDocPath);
            }
        }

        private IEnumerable<XmlElement> Nodes(string path) =>
            peltelinXmlDoc.PeltelinSignsXmlDoc.SelectNodes(path)?.OfType<XmlElement>() ?? Enumerable.Empty<XmlElement>();

        private IEnumerable<XmlElement> States =>
            (peltelinXmlDoc.PeltelinSignsXmlDoc.SelectSingleNode(PeltelinSignsXmlPosts.Path_State_Symbology)?.ChildNodes.OfType<XmlElement>()
                ?? Enumerable.Empty<XmlElement>()).Where(s => s.GetAttribute("set").ToLower() == "true");

        /// <summary>Reads the panel and post definitions again from the loaded document.</summary>
        public void RefreshPanelDefs()
        {
            panelDefs = Nodes(Path_Panel_Classes + "/Panel").Select(p => new PanelDef
            {
                App = ((XmlElement)p.ParentNode.ParentNode).GetAttribute("name"),
                ClassName = ((XmlElement)p.ParentNode).GetAttribute("name"),
                ClassLibrary = ((XmlElement)p.ParentNode).GetAttribute("library"),
                PanelName = p.GetAttribute("name"),
                PanelBlock = p.GetAttribute("block"),
                PanelDesc = p.GetAttribute("desc"),
                Sizes = p.GetAttribute("sizes").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim()).ToList(),
            }).ToList();
            postDefs = new PeltelinSignsXmlPosts(peltelinXmlDoc).GetPostDefs() ?? new List<PostDef>();
        }

        public List<string> GetApplications() => panelDefs.Select(d => d.App).Distinct().ToList();

        public List<string> GetClasses(string app) => panelDefs.Where(d => d.App == app).Select(d => d.ClassName).Distinct().ToList();

        public List<PanelDef> GetPanelNameDefs(string app, string className) => panelDefs.Where(d => d.App == app && d.ClassName == className).ToList();

        public List<string> GetPanelNames(string app, string className) => GetPanelNameDefs(app, className).Select(d => d.PanelName).ToList();

        private XmlElement PanelClass(string className) => Nodes(Path_Panel_Classes).FirstOrDefault(c => c.GetAttribute("name") == className);

        /// <summary>The layer of a panel class; empty text when the class gives none.</summary>
        public string GetPanelClassLayer(string className) => PanelClass(className)?.GetAttribute("layer") ?? string.Empty;

        /// <summary>Whether the class's panels come from the guide-sign block library (userCustomGuide).</summary>
        public bool UseGuideSign(string className) => PanelClass(className)?.GetAttribute("guide").ToLower() == "true";

        /// <summary>The states in key order.</summary>
        public List<string> GetStateNames() => States.OrderBy(s => int.TryParse(s.GetAttribute("key"), out int k) ? k : 0).Select(s => s.Name).ToList();

        private XmlElement State(string state) => States.FirstOrDefault(s => string.Equals(s.Name, state, StringComparison.OrdinalIgnoreCase));

        public string GetPanelLayer(string state) => State(state)?.GetAttribute("panel_layer") ?? string.Empty;

        public string GetPostLayer(string state) => State(state)?.GetAttribute("layer") ?? string.Empty;

        /// <summary>The text a label shows for the state (the state's own name when the file gives none).</summary>
        public string GetLabelStateText(string state)
        {
            var node = State(state);
            if (node == null) return state;
            return node.HasAttribute("label") ? node.GetAttribute("label") : node.Name;
        }
    }
}
