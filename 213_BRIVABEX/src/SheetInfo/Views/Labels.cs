/*
 * Resolves display labels for sheet data fields, falling back to a caller-supplied default. The
 * constructor reads the data-field XML nodes from the application settings once. GetLabelText
 * passes only a fixed set of field names on to a scan of those nodes, which returns the node's
 * trimmed "display" attribute.
 */
using System.Xml;

using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Views
{
    internal class Labels
    {
        private Application App;

        private XmlNodeList dataFieldNodes;

        internal Labels(Application app)
        {
            App = app;

            // Read once here and reused by every lookup, so each call scans this same node list.
            dataFieldNodes = App.Settings.GetSheetDataFields();
        }

        /// <summary>
        /// Only the six names in the switch are searched; any other name, including null, returns
        /// defaultValue unchanged.
        /// </summary>
        internal string GetLabelText(string labelName, string defaultValue)
        {
            switch (labelName)
            {
                case "SheetNumber":
                    return this.getLabelText(labelName, defaultValue);
                case "SheetDescription":
                    return this.getLabelText(labelName, defaultValue);
                case "ProjectDescription":
                    return this.getLabelText(labelName, defaultValue);
                case "RoadNumber":
                    return this.getLabelText(labelName, defaultValue);
                case "FPI":
                    return this.getLabelText(labelName, defaultValue);
                case "County":
                    return this.getLabelText(labelName, defaultValue);
                default:

                    return defaultValue;
            }
        }

        private string getLabelText(string labelName, string defaultValue)
        {
            // The first node whose name matches and whose display is not blank wins. A matching
            // node with an empty or whitespace display is skipped and the scan goes on.
            foreach (XmlNode node in this.dataFieldNodes)
            {
                string nameAttr = XmlHelper.GetAttributeValue(node, "name");
                // The == comparison is case-sensitive, so "county" does not match "County".
                if (string.IsNullOrEmpty(nameAttr) == false && labelName == nameAttr)
                {
                    string displayAttr = XmlHelper.GetAttributeValue(node, "display");
                    if(string.IsNullOrEmpty(displayAttr) == false)
                    {
                        // For example, "  Sheet No  " yields "Sheet No", while "   " trims to ""
                        // and is passed over.
                        displayAttr = displayAttr.Trim();
                        if(displayAttr != "" )
                        {
                            return displayAttr;
                        }
                    }
                }
            }
            // Reached when no node matches or every match has a blank display.
            return defaultValue;
        }
    }
}
