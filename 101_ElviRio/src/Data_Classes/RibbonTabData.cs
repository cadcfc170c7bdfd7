using System;
using System.Xml.Serialization;
namespace ElviRio.Data_Classes
{
    /// <summary>
    /// The root element is &lt;ElviRio&gt;, with Id, Title and AllowTearOffContextualPanels as
    /// attributes and one &lt;RibbonPanel&gt; child.
    /// </summary>
    [Serializable]
    [XmlRoot("ElviRio")]
    public class RibbonTabData
    {
        [XmlAttribute("Id")]
        public string Id { get; set; }
        [XmlAttribute("Title")]
        public string Title { get; set; }
        [XmlAttribute("AllowTearOffContextualPanels")]
        public bool AllowTearOffContextualPanels { get; set; }
        /// <summary>
        /// Initialised here so a file without &lt;RibbonPanel&gt; gives an empty panel list instead
        /// of null.
        /// </summary>
        [XmlElement("RibbonPanel")]
        public RibbonPanelData RibbonPanelData = new RibbonPanelData();
        public RibbonTabData() {}
        public RibbonTabData(string id, string title, bool allowTearOffContextualPanels)
        {
            Id = id;
            Title = title;
            AllowTearOffContextualPanels = allowTearOffContextualPanels;
        }
    }
}
