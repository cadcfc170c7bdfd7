/*
 * Defines the XML-serializable settings object whose root element is "Settings", with one element
 * per property named exactly as the property. Many property names match the
 * Properties.Settings.Default entries that SignAssembly.cs reads and writes. The postCells list
 * holds PostCell items. Each PostCell keeps only a name, which is stored as the element's text.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace BelneVel
{
    [XmlRoot("Settings")]
    public class DefaultSettings
    {
        /// <summary>
        /// Starts the list empty so that a fresh instance serializes without a null list, and so
        /// that deserialization has a list to add items to.
        /// </summary>
        public DefaultSettings()
        {
            postCells = new List<PostCell>();
        }

        /// <summary>
        /// When these elements are missing from the input, XmlSerializer leaves doubles at 0, bools
        /// at false and strings at null.
        /// </summary>
        [XmlElement("userAngle")]
        public double userAngle { get; set; }

        [XmlElement("userRotation")]
        public string userRotation { get; set; }

        [XmlElement("userAddLabelShapes")]
        public bool userAddLabelShapes { get; set; }

        [XmlElement("userGroupPanels")]
        public bool userGroupPanels { get; set; }

        [XmlElement("userJustification")]
        public string userJustification { get; set; }

        [XmlElement("userPlaceType")]
        public string userPlaceType { get; set; }

        [XmlElement("userLabelPanelName")]
        public bool userLabelPanelName { get; set; }

        [XmlElement("userLabelDrag")]
        public string userLabelDrag { get; set; }

        [XmlElement("userLabelPanelSize")]
        public bool userLabelPanelSize { get; set; }

        [XmlElement("userLabelPanelLayer")]
        public string userLabelPanelLayer { get; set; }

        [XmlElement("userLabelPanelSpacing")]
        public double userLabelPanelSpacing { get; set; }

        [XmlElement("userLabelPanelPayItem")]
        public bool userLabelPanelPayItem { get; set; }

        [XmlElement("userLabelPanelState")]
        public bool userLabelPanelState { get; set; }

        [XmlElement("userLabelPanelBlockLib")]
        public string userLabelPanelBlockLib { get; set; }

        [XmlElement("userLabelPostPayItem")]
        public bool userLabelPostPayItem { get; set; }

        [XmlElement("userLabelPostStation")]
        public bool userLabelPostStation { get; set; }

        [XmlElement("userLabelPostState")]
        public bool userLabelPostState { get; set; }

        [XmlElement("userLabelPostLayer")]
        public string userLabelPostLayer { get; set; }

        [XmlElement("userLabelPostSpacing")]
        public double userLabelPostSpacing { get; set; }

        [XmlElement("userLabelWarning")]
        public bool userLabelWarning { get; set; }

        [XmlElement("userLabelPostBlockLib")]
        public string userLabelPostBlockLib { get; set; }

        [XmlElement("userLabelTextStyle")]
        public string userLabelTextStyle { get; set; }

        [XmlElement("userHighlight")]
        public bool userHighlight { get; set; }

        [XmlElement("userTwist")]
        public bool userTwist { get; set; }

        [XmlElement("userZoomUsed")]
        public bool userZoomUsed { get; set; }

        [XmlElement("userZoom")]
        public double userZoom { get; set; }

        [XmlElement("userDecimalPlaces")]
        public string userDecimalPlaces { get; set; }

        [XmlElement("userCustomGuide")]
        public string userCustomGuide { get; set; }

        [XmlElement("userSorting")]
        public string userSorting { get; set; }

        [XmlElement("userConnectorLayerUsed")]
        public bool userConnectorLayerUsed { get; set; }

        [XmlElement("userConnectorLayer")]
        public string userConnectorLayer { get; set; }

        [XmlElement("userAssemblyNamePrefix")]
        public string userAssemblyNamePrefix { get; set; }

        [XmlElement("updateCellPaths")]
        public bool updateCellPaths { get; set; }

        [XmlElement("userBrowse")]
        public string userBrowse { get; set; }

        [XmlElement("userPanelBlockFolder")]
        public string userPanelBlockFolder { get; set; }

        [XmlElement("userPostBlockLib")]
        public string userPostBlockLib { get; set; }

        [XmlElement("userConnectOnPlace")]
        public bool userConnectOnPlace { get; set; }

        [XmlElement("userUpdateAlignmentAngle")]
        public bool userUpdateAlignmentAngle { get; set; }

        [XmlElement("userAlignmentMove")]
        public bool userAlignmentMove { get; set; }

        [XmlElement("userAlignmentRemove")]
        public bool userAlignmentRemove { get; set; }

        [XmlElement("userAlignmentWarning")]
        public bool userAlignmentWarning { get; set; }

        /// <summary>
        /// Because XmlElement is applied to a List, XmlSerializer writes each item as its own
        /// postCells element directly under Settings, with no wrapper element around the group.
        /// </summary>
        [XmlElement("postCells")]
        public List<PostCell> postCells { get; set; }
    }

    public class PostCell
    {
        /// <summary>
        /// XmlText makes the name the text content of its element, so an item serializes as
        /// &lt;postCells&gt;name&lt;/postCells&gt;.
        /// </summary>
        [XmlText]
        public string name { get; set; }
    }
}
