/*
 * Holds the tooltip of one button; CreateRibbonToolTip copies Title, Command, Content and
 * ExpandedContent directly and sets the image, video and help fields only when they are not empty
 * or whitespace.
 */
using System;
using System.Xml.Serialization;

namespace ElviRio.Data_Classes
{
    [Serializable]
    public class ToolTipData
    {
        [XmlAttribute("Title")]
        public string Title { get; set; }
        [XmlElement("Command")]
        public string Command { get; set; }
        [XmlElement("Content")]
        public string Content { get; set; }
        [XmlElement("ExpandedContent")]
        public string ExpandedContent { get; set; }
        /// <summary>
        /// File name resolved under the Images folder, as is Image below.
        /// </summary>
        [XmlElement("ExpandedImage")]
        public string ExpandedImage { get; set; }
        /// <summary>
        /// Passed to new Uri without a base, so it must be an absolute URI.
        /// </summary>
        [XmlElement("ExpandedVideo")]
        public string ExpandedVideo { get; set; }
        /// <summary>
        /// Follows the button rule: http: or https: values are used as given, others are resolved
        /// under the Help folder, and HelpTopic is applied only when this is set.
        /// </summary>
        [XmlElement("HelpSource")]
        public string HelpSource { get; set; }
        [XmlElement("HelpTopic")]
        public string HelpTopic { get; set; }
        [XmlElement("Image")]
        public string Image { get; set; }
        [XmlElement("IsHelpEnabled")]
        public bool IsHelpEnabled { get; set; }
        /// <summary>
        /// Leaves IsHelpEnabled false, whereas the other constructor sets it to true when that
        /// argument is omitted.
        /// </summary>
        public ToolTipData()
        {
            Title = "ToolTip Title";
            Command = "";
            Content = "";
            ExpandedContent = "";
            ExpandedImage = "";
            ExpandedVideo = "";
            HelpSource = "";
            HelpTopic = "";
            Image = "";
            IsHelpEnabled = false;
        }
        public ToolTipData(string command, string content, string expandedContent, string expandedImage, string expandedVideo, string helpSource, string helpTopic, string image, string title, bool isHelpEnabled = true)
        {  
            Command = command;
            Content = content;
            ExpandedContent = expandedContent;
            ExpandedImage = expandedImage;
            ExpandedVideo = expandedVideo;
            HelpSource = helpSource;
            HelpTopic = helpTopic;
            Image = image;
            Title = title;
            IsHelpEnabled = isHelpEnabled;
        }
    }
}
