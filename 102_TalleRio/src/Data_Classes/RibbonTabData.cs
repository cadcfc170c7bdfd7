/*
 * Defines the object model that XmlSerializer reads from and writes to ElviRio.xml. It has one tab
 * root holding a panel list, and each sub-panel holds three button lists. Each button carries its
 * own tooltip. The loader deserializes the whole tree in one call and the ribbon builder walks it
 * from the top down, so every nested object and list here has to exist even when the XML leaves it
 * out. XmlSerializer runs the parameterless constructors before it fills in whatever the file
 * supplies, so absent elements keep the values those constructors seed rather than null.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace TalleRio.Data_Classes {
    /// <summary>
    /// Root of ElviRio.xml. The root element must be named ElviRio for the read
    /// to succeed.
    /// </summary>
    [Serializable]
    [XmlRoot("ElviRio")]
    public class RibbonTabData {
        /// <summary>
        /// Read from the root's attributes. The parameterless constructor leaves Id and Title null,
        /// so they stay null when the attribute is missing.
        /// </summary>
        [XmlAttribute("Id")]
        public string Id { get; set; } = null!;

        [XmlAttribute("Title")]
        public string Title { get; set; } = null!;

        [XmlAttribute("AllowTearOffContextualPanels")]
        public bool AllowTearOffContextualPanels { get; set; }

        /// <summary>
        /// A public field is serialized like a property. It is initialized here so the panel list
        /// is never null, even for a root with no RibbonPanel child.
        /// </summary>
        [XmlElement("RibbonPanel")]
        public RibbonPanelData RibbonPanelData = new();

        /// <summary>
        /// XmlSerializer needs this public parameterless constructor to create the root before it
        /// reads into it.
        /// </summary>
        public RibbonTabData() {
        }

        public RibbonTabData(string id, string title, bool allowTearOffContextualPanels) {
            this.Id = id;
            this.Title = title;
            this.AllowTearOffContextualPanels = allowTearOffContextualPanels;
        }
    }

    [Serializable]
    public class RibbonPanelData {
        /// <summary>
        /// XmlElement on a list writes no wrapper element, so every SubPanel child of RibbonPanel
        /// becomes one entry, in document order. The ribbon builder creates one panel per entry.
        /// </summary>
        [XmlElement("SubPanel")]
        public List<RibbonPanelSourceData> RibbonPanelSourceDataList = new();

        public RibbonPanelData() {
        }
    }

    [Serializable]
    public class RibbonPanelSourceData {
        [XmlAttribute("Title")]
        public string Title { get; set; } = null!;

        [XmlElement("Description")]
        public string Description { get; set; } = null!;

        /// <summary>
        /// XmlArray adds a Buttons wrapper element. With no XmlArrayItem, the items inside are
        /// matched by type name, so each button is a ButtonData element. These buttons go straight
        /// into the panel ahead of the main and slide-out groups.
        /// </summary>
        [XmlArray("Buttons")]
        public List<ButtonData> RibbonButtonDataList = new();

        [XmlElement("MainPanel")]
        public RibbonFlowPanelData RibbonFlowPanelData { get; set; } = null!;

        [XmlElement("SlideOutPanel")]
        public RibbonRowPanelData RibbonRowPanelData { get; set; } = null!;

        /// <summary>
        /// Seeds a title and empty groups so a SubPanel with no MainPanel or SlideOutPanel still
        /// gives the builder empty lists to loop over instead of null. For example, a SubPanel with
        /// only a Title attribute ends up with that title, an empty description and three empty
        /// button lists.
        /// </summary>
        public RibbonPanelSourceData() {
            this.Title = "New Panel";
            this.Description = "";
            this.RibbonFlowPanelData = new RibbonFlowPanelData();
            this.RibbonRowPanelData = new RibbonRowPanelData();
        }

        public RibbonPanelSourceData(string title, string description, List<ButtonData> ribbonButtonDataList, RibbonFlowPanelData ribbonFlowPanelData, RibbonRowPanelData ribbonRowPanelData) {
            this.Title = title;
            this.Description = description;
            this.RibbonButtonDataList = ribbonButtonDataList;
            this.RibbonFlowPanelData = ribbonFlowPanelData;
            this.RibbonRowPanelData = ribbonRowPanelData;
        }
    }

    /// <summary>
    /// The builder puts these buttons in a flow panel before the panel break, in the part of the
    /// panel that is always shown.
    /// </summary>
    [Serializable]
    public class RibbonFlowPanelData {
        [XmlArray("Buttons")]
        public List<ButtonData> RibbonButtonDataList = new();

        public RibbonFlowPanelData() {
        }
    }

    /// <summary>
    /// The builder adds these buttons after the panel break, into the panel's slide-out area.
    /// </summary>
    [Serializable]
    public class RibbonRowPanelData {
        [XmlArray("Buttons")]
        public List<ButtonData> RibbonButtonDataList = new();

        public RibbonRowPanelData() {
        }
    }

    [Serializable]
    public class ButtonData {
        [XmlAttribute("Text")]
        public string Text { get; set; } = null!;

        [XmlElement("CommandParameter")]
        public string CommandParameter { get; set; } = null!;

        [XmlElement("CommandType")]
        public string CommandType { get; set; } = null!;

        [XmlElement("HelpSource")]
        public string HelpSource { get; set; } = null!;

        [XmlElement("HelpTopic")]
        public string HelpTopic { get; set; } = null!;

        [XmlElement("Image")]
        public string Image { get; set; } = null!;

        [XmlElement("LargeImage")]
        public string LargeImage { get; set; } = null!;

        [XmlElement("Orientation")]
        public string Orientation { get; set; } = null!;

        [XmlElement("Size")]
        public string Size { get; set; } = null!;

        /// <summary>
        /// Parsed as an XML boolean, so the element text must be true, false, 1 or 0. A missing
        /// element keeps the true set by the constructor.
        /// </summary>
        [XmlElement("ShowText")]
        public bool ShowText { get; set; }

        [XmlElement("ToolTipData")]
        public ToolTipData ToolTipData { get; set; } = null!;

        /// <summary>
        /// The empty-string defaults matter because the builder tests Image, LargeImage and
        /// HelpSource with IsNullOrWhiteSpace and compares CommandType, Orientation and Size to
        /// fixed words. An empty CommandType falls to the plain-command branch, and an empty Size
        /// leaves the ribbon default.
        /// </summary>
        public ButtonData() {
            this.Text = "Button Text";
            this.CommandParameter = "";
            this.CommandType = "";
            this.HelpSource = "";
            this.HelpTopic = "";
            this.Image = "";
            this.LargeImage = "";
            this.Orientation = "";
            this.Size = "";
            this.ShowText = true;
            this.ToolTipData = new ToolTipData();
        }

        /// <summary>
        /// Parameters are not in property order: text comes ninth, toolTipData tenth, and showText
        /// is optional and defaults to true.
        /// </summary>
        public ButtonData(string commandParameter, string commandType, string helpSource, string helpTopic, string image,
            string largeImage, string orientation, string size, string text, ToolTipData toolTipData, bool showText = true) {
            this.CommandParameter = commandParameter;
            this.CommandType = commandType;
            this.HelpSource = helpSource;
            this.HelpTopic = helpTopic;
            this.Image = image;
            this.LargeImage = largeImage;
            this.Orientation = orientation;
            this.Size = size;
            this.Text = text;
            this.ToolTipData = toolTipData;
            this.ShowText = showText;
        }
    }

    [Serializable]
    public class ToolTipData {
        [XmlAttribute("Title")]
        public string Title { get; set; } = null!;

        [XmlElement("Command")]
        public string Command { get; set; } = null!;

        [XmlElement("Content")]
        public string Content { get; set; } = null!;

        [XmlElement("ExpandedContent")]
        public string ExpandedContent { get; set; } = null!;

        [XmlElement("ExpandedImage")]
        public string ExpandedImage { get; set; } = null!;

        [XmlElement("ExpandedVideo")]
        public string ExpandedVideo { get; set; } = null!;

        [XmlElement("HelpSource")]
        public string HelpSource { get; set; } = null!;

        [XmlElement("HelpTopic")]
        public string HelpTopic { get; set; } = null!;

        [XmlElement("Image")]
        public string Image { get; set; } = null!;

        [XmlElement("IsHelpEnabled")]
        public bool IsHelpEnabled { get; set; }

        /// <summary>
        /// IsHelpEnabled defaults to false here, while the full constructor's isHelpEnabled
        /// parameter defaults to true. So a deserialized tooltip without an IsHelpEnabled element
        /// has help turned off. Title starts as a placeholder and is replaced only when the Title
        /// attribute is present.
        /// </summary>
        public ToolTipData() {
            this.Title = "ToolTip Title";
            this.Command = "";
            this.Content = "";
            this.ExpandedContent = "";
            this.ExpandedImage = "";
            this.ExpandedVideo = "";
            this.HelpSource = "";
            this.HelpTopic = "";
            this.Image = "";
            this.IsHelpEnabled = false;
        }

        public ToolTipData(string command, string content, string expandedContent, string expandedImage, string expandedVideo,
            string helpSource, string helpTopic, string image, string title, bool isHelpEnabled = true) {
            this.Command = command;
            this.Content = content;
            this.ExpandedContent = expandedContent;
            this.ExpandedImage = expandedImage;
            this.ExpandedVideo = expandedVideo;
            this.HelpSource = helpSource;
            this.HelpTopic = helpTopic;
            this.Image = image;
            this.Title = title;
            this.IsHelpEnabled = isHelpEnabled;
        }
    }
}
