/*
 * Holds one ribbon button as read from the ribbon XML by XmlSerializer; CreateRibbonButton turns
 * each instance into a RibbonButton and attaches the tooltip built from its ToolTipData.
 */
using System;
using System.Xml.Serialization;

namespace ElviRio.Data_Classes
{
    [Serializable]
    public class ButtonData
    {
        [XmlAttribute("Text")]
        public string Text { get; set; }
        [XmlElement("CommandParameter")]
        public string CommandParameter { get; set; }
        /// <summary>
        /// Only "Application" (path appended to the apps folder and run through startapp) and "URL"
        /// (sent to Browser) are handled specially; any other value sends CommandParameter as a
        /// command.
        /// </summary>
        [XmlElement("CommandType")]
        public string CommandType { get; set; }
        /// <summary>
        /// A value starting with http: or https:, in any letter case, is used as given; any other
        /// is a file name under the Help folder, and HelpTopic is applied only when this is set.
        /// </summary>
        [XmlElement("HelpSource")]
        public string HelpSource { get; set; }
        [XmlElement("HelpTopic")]
        public string HelpTopic { get; set; }
        [XmlElement("Image")]
        public string Image { get; set; }
        [XmlElement("LargeImage")]
        public string LargeImage { get; set; }
        /// <summary>
        /// Only the exact strings "Vertical" and "Large" change the button; any other value leaves
        /// that property unset.
        /// </summary>
        [XmlElement("Orientation")]
        public string Orientation { get; set; }
        [XmlElement("Size")]
        public string Size { get; set; }
        [XmlElement("ShowText")]
        public bool ShowText { get; set; }
        [XmlElement("ToolTipData")]
        public ToolTipData ToolTipData { get; set; }
        /// <summary>
        /// Elements missing from the XML keep these defaults, because the serializer calls this
        /// constructor before reading.
        /// </summary>
        public ButtonData()
		{
            Text = "Button Text";
            CommandParameter = "";
            CommandType = "";
            HelpSource = "";
            HelpTopic = "";
            Image = "";
            LargeImage = "";
            Orientation = "";
            Size = "";
            ShowText = true;
            ToolTipData = new ToolTipData();
        }
        public ButtonData(string commandParameter, string commandType, string helpSource, string helpTopic, string image, string largeImage, string orientation, string size, string text, ToolTipData toolTipData, bool showText = true)
        {    
            CommandParameter = commandParameter;
            CommandType = commandType;
            HelpSource = helpSource;
            HelpTopic = helpTopic;
            Image = image;
            LargeImage = largeImage;
            Orientation = orientation;
            Size = size;
            Text = text;
            ToolTipData = toolTipData;
            ShowText = showText;
        }
    }
}
