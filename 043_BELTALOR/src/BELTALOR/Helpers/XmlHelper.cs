using System;
using System.Xml.Serialization;
using System.Xml;
using System.IO;

/// <summary>
/// Helper methods related to XML operations.
/// </summary>
namespace BELTALOR.Helpers
{
    /// <summary>
    /// Utility class with xml related functions
    /// </summary>
    /// <remarks>None</remarks>
    /// Revision history:
    ///  2009/04/17 - Initial
    internal class XmlHelper
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <remarks>None</remarks>
        internal XmlHelper()
        {
        }

        // Breaks: when there are multiple nodes returned by xpath. add xml:space="preserve" or the like.
        // Doesn't seem to be a problem when doing a selectsinglenode.
        /// <summary>
        /// Serializes an object to XML using .NET Serilizable interface
        /// </summary>
        /// <param name="input_object">Object to serialize</param>
        /// <param name="object_type">Type of object to serialize to</param>
        /// <returns>XmlDocument</returns>
        /// <remarks>None</remarks>
        internal static XmlDocument Serialize( object input_object, Type object_type)
        {
            XmlDocument doc = new XmlDocument();

            StringWriter strWriter = new StringWriter();
            try
            {
                XmlSerializer serializer = new XmlSerializer(object_type);
                serializer.Serialize(strWriter, input_object);

                // The serialized text is reparsed into a fresh document.
                doc.LoadXml(strWriter.ToString());
            }
            catch
            {
                // Any serialization failure yields null rather than an exception.
                doc = null;
            }

            try
            {
                strWriter.Close();
            }
            catch
            {
                // Do nothing.
            }

            return doc;
        }

        /// <summary>
        /// Deserializes an XML document into an object using .NET Serilization interface.
        /// </summary>
        /// <param name="xmldoc"></param>
        /// <param name="object_type"></param>
        /// <returns></returns>
        /// <remarks>None</remarks>
        internal static object Deserialize(XmlDocument xmldoc, Type object_type)
        {
            object deserialized_object = null;

            StringReader strReader = null;
            try
            {
                XmlSerializer serializer = new XmlSerializer(object_type);
                // The document is round-tripped through its OuterXml text.
                strReader = new StringReader(xmldoc.OuterXml);
                deserialized_object = serializer.Deserialize(strReader);
            }
            catch
            {
                // Type mismatch or malformed content yields null rather than an exception.
                deserialized_object = null;
            }

            try
            {
                // strReader is still null if the serializer constructor threw; the resulting
                // exception is caught below.
                strReader.Close();
            }
            catch
            {
                // Do nothing.
            }

            return deserialized_object;

        }

        /// <summary>
        /// Deserializes an XML document from a file directly into an object using .NET Serilization interface.
        /// </summary>
        /// <param name="fullpath">Path to the file to deserialize</param>
        /// <param name="object_type">Type of object to deserialize to</param>
        /// <returns>An object containing the file document object.</returns>
        /// <remarks>None</remarks>
        internal static object Deserialize(string fullpath, Type object_type)
        {
            try
            {
                XmlDocument xmldoc = new XmlDocument();
                // With no resolver, external DTDs and entities are not fetched while loading.
                xmldoc.XmlResolver = null;
                xmldoc.Load(fullpath);
                return Deserialize(xmldoc, object_type);
            }
            catch
            {
                // Do nothing.
            }
            // A missing file, bad XML or deserialization failure all yield null.
            return null;
        }

        /// <summary>
        /// Checks a xml document against a hardcoded xml schema.
        /// </summary>
        /// <param name="xmldoc">XML document to be checked.</param>
        /// <param name="xml">Schema represented as string</param>
        /// <returns>True - If xml matches schema. False if schemas don't match.</returns>
        /// <remarks>None</remarks>
        internal static bool ValidateDocument(XmlDocument xmldoc, string xml)
        {
            if (xmldoc == null)
            {
                // A null document fails validation rather than throwing.
                return false;
            }

            XmlDocument test_doc = new XmlDocument();
            try
            {
                test_doc.LoadXml(xml);
            }
            catch (Exception ex)
            {
                // A malformed template is a caller error and is rethrown, unlike a failing
                // document, which returns false.
                throw new Exception("Invalid Template Xml: " + ex.Message);
            }

            // The check starts from the template root with an empty path, so the first xpath is
            // "/Root".
            return ValidateDocument_ProcessNode(xmldoc, "", test_doc.DocumentElement);
        }

        /// <summary>
        /// Recursive method for checking for a valid xml node against the xml schema.
        /// </summary>
        /// <param name="xmldoc">XML document to check</param>
        /// <param name="test_xpath">Base node to compare against.</param>
        /// <param name="test_node">Node to check against the schema</param>
        /// <returns>True - If xml matches schema. False if schemas don't match.</returns>
        /// <remarks>None</remarks>
        private static bool ValidateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node)
        {
            // Build test node xpath.
            test_xpath = test_xpath + "/" + test_node.Name;

            // One each test node, assert that there is a identical node in the document.
            XmlNode doc_node = xmldoc.SelectSingleNode(test_xpath);
            if (doc_node == null)
            {
                return false;
            }

            // Check that each test node's attribute is in the doc node.
            foreach (XmlAttribute test_node_attribute in test_node.Attributes)
            {
                // Only attribute presence is required; attribute values are not compared.
                XmlAttribute doc_node_attribute = doc_node.Attributes[test_node_attribute.Name];
                if (doc_node_attribute == null)
                {
                    return false;
                }
            }

            // For each test node's element nodes, recursively call this method.
            foreach (XmlNode child_test_node in test_node.ChildNodes)
            {
                // Text and comment nodes in the template are ignored; only elements are required.
                if (child_test_node.NodeType == XmlNodeType.Element)
                {
                    bool assertion_passed = ValidateDocument_ProcessNode(xmldoc, test_xpath, child_test_node);
                    if (assertion_passed == false)
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Takes a string and removes invalid characters by formatting it as Xml.
        /// </summary>
        /// <param name="xml">Input string.</param>
        /// <returns>String containing provided string of characters formmated as Xml.</returns>
        /// <remarks>None</remarks>
        internal static string CleanXml(string xml)
        {
            XmlDocument xmldoc = new XmlDocument();
            xmldoc.LoadXml("<Root></Root>");

            XmlNode rootNode = xmldoc.SelectSingleNode("//Root");
            // Setting InnerText escapes the markup characters, and InnerXml reads back the escaped
            // form: "a<b" becomes "a&lt;b".
            rootNode.InnerText = xml;
            return rootNode.InnerXml;
        }

        /// <summary>
        /// Takes a string and removes invalid characters by formatting it as an Xml XPath string.
        /// </summary>
        /// <param name="input">Input string.</param>
        /// <returns>String containing provided string of characters formmated as an Xml XPath string</returns>
        /// <remarks>None</remarks>
        internal static string CleanXpath(string input)
        {
            if (input.Contains("'") == false)
            {
                // Input without an apostrophe is simply wrapped in single quotes.
                return "'" + input + "'";
            }

            // Break on '.
            string[] temp = input.Split(new char[] { '\'' });

            // XPath 1.0 literals have no escape, so apostrophes are joined back in with concat;
            // "it's" becomes concat('','it', "'",'s').
            string new_xpath = "concat(''";
            for (int i = 0; i < temp.Length; i++)
            {
                new_xpath = new_xpath + ",'" + temp[i] + "'";
                if (i < temp.Length - 1)
                {
                    new_xpath += ", \"'\"";
                }
            }
            new_xpath += ")";

            return new_xpath;
        }

        /// <summary>
        /// Converts an xml node into an ComboBox xml representation.
        /// </summary>
        /// <param name="parentNode">Parent node that contains the combox options</param>
        /// <param name="attrName">The xml attribute value to be used as the combo box item's value.</param>
        /// <param name="nodeName">The child xml node name that contains the data text for each combo box item.</param>
        /// <returns>An Xml ComboBox string.</returns>
        /// <remarks>None</remarks>
        internal static string GetComboBoxXml(XmlNode parentNode, string attrName, string nodeName)
        {
            string cbxml = "";

            // The parent must carry a "selected" attribute; otherwise this throws.
            cbxml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";

            // Every child is expected to have a nodeName element and an attrName attribute; one
            // missing throws.
            foreach (XmlNode node in parentNode)
            {
                // Values are escaped, so a quote or < in the data keeps the result well formed.
                cbxml += "<Item displaytext=\"";
                cbxml += System.Security.SecurityElement.Escape(node[nodeName].InnerText) + "\" value=\"";
                cbxml += System.Security.SecurityElement.Escape(node.Attributes[attrName].InnerText) + "\"/>";
            }

            cbxml += "</ComboBox>";

            return cbxml;
        }   // getComboBoxXml

        /// <summary>
        /// Appends an attribute to the specified xml node.
        /// </summary>
        /// <param name="node">Node to add the attribute to.</param>
        /// <param name="attribute_name">Name of the xml attribute</param>
        /// <param name="attribute_value">Value of the xml attribute</param>
        /// <returns>XmlNode representing the attribute that was appended to parent node.</returns>
        /// <remarks>None</remarks>
        internal static XmlAttribute AppendAttribute(XmlNode node, string attribute_name, string attribute_value)
        {
            try
            {
                // A failure is rethrown as a generic exception, losing the original one.
                XmlAttribute attr = node.OwnerDocument.CreateAttribute(attribute_name);
                if (attr != null)
                {
                    attr.Value = attribute_value;
                    // Appending an attribute whose name already exists replaces that attribute.
                    attr = node.Attributes.Append(attr);
                    return attr;
                }
            }
            catch
            {
                throw new Exception("Unable to append attribute");
            }
            return null;
        }


        /// <summary>
        /// Copies a source xml node into a destination xml node, including attributes.
        /// </summary>
        /// <param name="sourceNode">Name of source node.</param>
        /// <param name="destinationNode">Name of destination node.</param>
        /// <returns>The node appended to the destinationNode parent.</returns>
        /// <remarks>destinationNode and sourceNode can be located in different XmlDocuments.</remarks>
        internal static XmlNode CopyNode(XmlNode sourceNode,
            XmlNode destinationNode)
        {
            return XmlHelper.CopyNode(sourceNode, destinationNode, true);
        }

        /// <summary>
        /// Copies a source xml node into a destination xml node, optionally copying the attributes.
        /// </summary>
        /// <param name="sourceNode">Name of source node.</param>
        /// <param name="destinationNode">Name of destination node.</param>
        /// <param name="copyAttributes">true: Copy attributes, false: do not copy attributes</param>
        /// <returns>The node appended to the destinationNode parent.</returns>
        /// <remarks>Method assumes that source and destination document are distinct object instances.</remarks>
        internal static XmlNode CopyNode(XmlNode sourceNode,
            XmlNode destinationNode, bool copyAttributes)
        {
            XmlNode node = null;
            string cn = "";
            try
            {
                if (sourceNode == null)
                {
                    return null;
                }
                if (destinationNode == null)
                {
                    return null;
                }

                // Only the local name is kept, so a namespace prefix on the source is dropped.
                cn = sourceNode.LocalName;

                node = XmlHelper.CreateChildNode(destinationNode, cn);
                if (node == null)
                {
                    return null;
                }
                // Copying through InnerXml text reparses the children into the destination
                // document.
                node.InnerXml = sourceNode.InnerXml;

                if (copyAttributes)
                {
                    XmlHelper.CopyAttributes(sourceNode, node);
                }
            }
            catch
            {
                // Do nothing.
            }

            return node;
        }

        /// <summary>
        /// Copies an xml node's attributes into a destination node. Appends a new attribute in case the source node doesn't already contain the attribute.
        /// </summary>
        /// <param name="sourceNode">Node that contains the attribute to copy.</param>
        /// <param name="destinationNode">Node to copy the attributes to.</param>
        /// <remarks>Doesn't align the attributes within each node.</remarks>
        internal static void CopyAttributes(XmlNode sourceNode, XmlNode destinationNode)
        {
            // If no attributes, return.
            if ((sourceNode == null) || (sourceNode.Attributes == null) || (sourceNode.Attributes.Count <= 0))
            {
                return;
            }

            // The destination node is null, return.
            if (destinationNode == null)
            {
                return;
            }

            // Create the attributes.
            foreach (XmlAttribute attr in sourceNode.Attributes)
            {
                try
                {
                    XmlHelper.AppendAttribute(destinationNode, attr.LocalName, attr.Value);
                }
                catch
                {
                }
            }   // foreach

            // Then copy the values.
            foreach (XmlAttribute attr in sourceNode.Attributes)
            {
                try
                {
                    // A failing attribute is skipped so the rest are still copied.
                    destinationNode.Attributes[attr.LocalName].Value = attr.Value;
                }
                catch
                {
                }
            }   // foreach

        }   // CopyAttributes

        /// <summary>
        /// Not Used. For Debugging only. Copies a node's child nodes to destination node.
        /// </summary>
        /// <param name="destinationNode">Node to copy child nodes to.</param>
        /// <param name="sourceNode">Node to copy child nodes from.</param>
        /// <remarks>Obsolete.</remarks>
        internal static void CopyChildNodes(XmlNode destinationNode, XmlNode sourceNode)
        {
            string f1NodeString = destinationNode.InnerXml;
            string f2NodeString = sourceNode.InnerXml;

            f1NodeString += f2NodeString;
            // Reassigning InnerXml reparses all content, so both fragments must stay well formed
            // together.
            destinationNode.InnerXml = f1NodeString;
        }

        /// <summary>
        /// Creates a child xml node inside the parentNode.
        /// </summary>
        /// <param name="parentNode">Node to append the childNode to.</param>
        /// <param name="childNodeName">Name of the node you want to create.</param>
        /// <returns>Returns the child node that was appended to the parentnode.</returns>
        /// <remarks>None</remarks>
        internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName)
        {
            return XmlHelper.CreateChildNode(parentNode, childNodeName, true);
        }

        /// <summary>
        /// Creates a child xml node inside the document element.
        /// </summary>
        /// <param name="xmldoc">XmlDocument object.</param>
        /// <param name="childNodeName">Name of the node you want to create.</param>
        /// <returns>Returns the child node that was appended to the parentnode.</returns>
        /// <remarks>None</remarks>
        internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName)
        {
            return CreateChildNode(xmldoc, childNodeName, true);
        }

        /// <summary>
        /// Creates a child xml node inside the document element.
        /// </summary>
        /// <param name="xmldoc">XmlDocument object.</param>
        /// <param name="childNodeName">Name of the node you want to create.</param>
        /// <param name="append">True - Appends childNode to parentNode. False - prepends childNode to parentNode</param>
        /// <returns>Returns the child node that was appended to the parentnode.</returns>
        /// <remarks>None</remarks>
        internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName, bool append)
        {
            XmlNode xn = xmldoc.DocumentElement;
            // A document with no root element yields null instead of a new node.
            if (xn == null)
            {
                return null;
            }
            return XmlHelper.CreateChildNode(xn, childNodeName, append);
        }

        /// <summary>
        /// Creates a child xml node inside the parentNode.
        /// </summary>
        /// <param name="parentNode">Node to append the childNode to.</param>
        /// <param name="childNodeName">Name of the node you want to create.</param>
        /// <param name="append">True - Appends childNode to parentNode. False - prepends childNode to parentNode</param>
        /// <returns>Returns the child node that was appended to the parentnode.</returns>
        /// <remarks>None</remarks>
        internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName, bool append)
        {
            try
            {
                XmlNode childNode = parentNode.OwnerDocument.CreateElement(childNodeName);

                if (append)
                {
                    return parentNode.AppendChild(childNode);
                }

                // With append false the new node becomes the first child.
                return parentNode.PrependChild(childNode);
            }
            catch (Exception e)
            {
                // Rethrowing this way resets the exception's stack trace to this method.
                throw e;
            }
        }

        /// <summary>
        /// Gets inner text of a Given node.
        /// </summary>
        /// <param name="xmldoc">the document containing the node few get a inner text</param>
        /// <param name="xpath">the Xpath value of the node</param>
        /// <returns>a String containing the inner Text of the selected node.</returns>
        /// <remarks>Returns a empty string if the node cannot be selected.</remarks>
        internal static string GetInnerText(XmlDocument xmldoc, string xpath)
        {
            string value = "";

            try
            {
                XmlNode node = null;

                // Get node.
                node = xmldoc.SelectSingleNode(xpath);
                // A missing node and a node with empty text both give "".
                if (node == null)
                {
                    return "";
                }
                value = node.InnerText;
            }
            catch
            {
                // Avoid problems by returning empty string if unable to get inner text.
            }
            return value;
        }

        /// <summary>
        /// Gets inner text of a XmlNode given XPath using that XmlNode as the root for the XPath expression.
        /// </summary>
        /// <param name="parentNode">the Xml node for root document access</param>
        /// <param name="xpath">the Xpath value of the node</param>
        /// <returns>a String containing the inner Text of the requested node</returns>
        /// <remarks>Returns a empty string if the node cannot be selected.</remarks>
        internal static string GetInnerText(XmlNode parentNode, string xpath)
        {
            string value = "";

            try
            {
                // The xpath is evaluated relative to parentNode, so "." addresses parentNode
                // itself.
                XmlNode node = parentNode.SelectSingleNode(xpath);

                if (node == null)
                {
                    return "";
                }
                value = node.InnerText;
            }
            catch
            {
                // Avoid problems by returning empty string if unable to get inner text.
            }
            return value;
        }

        /// <summary>
        /// Sets inner text of a Given node.
        /// </summary>
        /// <param name="xmldoc">the document containing the node few get a inner text</param>
        /// <param name="xpath">the Xpath value of the node to set the text of.</param>
        /// <param name="text">new Inner Text for that node</param>
        /// <remarks>None</remarks>
        internal static void SetInnerText(XmlDocument xmldoc, string xpath, string text)
        {
            try
            {
                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    // A missing node is skipped silently; no node is created.
                    return;
                }
                node.InnerText = text;
            }
            catch
            {
                // Do nothing on error.
            }
        }   // SetNodeValue

        /// <summary>
        /// Sets inner text of a XmlNode given XPath using that XmlNode as the root for the XPath expression.
        /// </summary>
        /// <param name="parentNode">the Xml node for root document access</param>
        /// <param name="xpath">the Xpath value of the node</param>
        /// <param name="text">new Inner Text for that node</param>
        /// <remarks>None</remarks>
        internal static void SetInnerText(XmlNode parentNode, string xpath, string text)
        {
            try
            {
                XmlNode node = parentNode.SelectSingleNode(xpath);

                if (node == null)
                {
                    return;
                }
                node.InnerText = text;
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Sets inner text of a xml node.
        /// </summary>
        /// <param name="parentNode">the Xml node to set the inner text of.</param>
        /// <param name="text">new Inner Text for that node</param>
        /// <remarks>None</remarks>
        internal static void SetInnerText(XmlNode parentNode, string text)
        {
            try
            {
                parentNode.InnerText = text;
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Gets a string containing the requested node attribute.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing node.</param>
        /// <param name="xpath">xpath to node containing attribute you want.</param>
        /// <param name="attributeName">Name of attribute you want.</param>
        /// <param name="attributeValue">Reference to string to hold the attribute value.</param>
        /// <remarks>On success, a value is assigned to the attributeValue reference. On fail, nothing changes.</remarks>
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, string attributeName, ref string attributeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                // If the attribute is missing the lookup is null, the exception is caught, and
                // attributeValue keeps its previous value.
                attributeValue = node.Attributes[attributeName].Value;
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Gets the inner text of the requested node.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">Xpath to the node you want.</param>
        /// <param name="nodeValue">Reference to string that will hold the inner text.</param>
        /// <remarks>If the node does not exist, then no inner text can be found. On success, assigns references nodeValue to inner text value.</remarks>
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref string nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                nodeValue = node.InnerText;
            }
            catch
            {
                // Do nothing on error.
            }
        }   // GetNodeValue

        /// <summary>
        /// Gets the inner text of the requested node.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">Xpath to the node you want.</param>
        /// <param name="nodeValue">Reference to int that will hold the inner text.</param>
        /// <remarks>If the node does not exist, then no inner text can be found. On success, assigns references nodeValue to inner text value. Obsolete.</remarks>
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref int nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                // Parsing uses the current culture; unparseable text leaves nodeValue unchanged.
                nodeValue = int.Parse(node.InnerText);
            }
            catch
            {
                // Do nothing on error.
            }
        }   // GetNodeValue

        /// <summary>
        /// Gets the inner text of the requested node.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">Xpath to the node you want.</param>
        /// <param name="nodeValue">Reference to double that will hold the inner text.</param>
        /// <remarks>If the node does not exist, then no inner text can be found. On success, assigns references nodeValue to inner text value.</remarks>
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref double nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                nodeValue = double.Parse(node.InnerText);
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Gets the inner text of the requested node.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">Xpath to the node you want.</param>
        /// <param name="nodeValue">Reference to bool that will hold the inner text.</param>
        /// <remarks>If the node does not exist, then no inner text can be found. On success, assigns references nodeValue to inner text value.</remarks>
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref bool nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                // bool.Parse accepts only "True" or "False" in any case, with surrounding white
                // space; anything else leaves nodeValue unchanged.
                nodeValue = bool.Parse(node.InnerText);
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Sets the inner text of the requested node
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the node.</param>
        /// <param name="xpath">Xpath to the requested node.</param>
        /// <param name="nodeValue">String value to set the inner text to.</param>
        /// <remarks>None</remarks>
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, string nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                node.InnerText = nodeValue;
            }
            catch
            {
                // Do nothing on error.
            }
        }   // SetNodeValue

        /// <summary>
        /// Sets the inner text of the requested node
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the node.</param>
        /// <param name="xpath">Xpath to the requested node.</param>
        /// <param name="nodeValue">int value to set the inner text to.</param>
        /// <remarks>Obsolete.</remarks>
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, int nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                node.InnerText = nodeValue.ToString();
            }
            catch
            {
                // Do nothing on error.
            }
        }   // SetNodeValue

        /// <summary>
        /// Sets the inner text of the requested node
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the node.</param>
        /// <param name="xpath">Xpath to the requested node.</param>
        /// <param name="nodeValue">double value to set the inner text to.</param>
        /// <remarks>None</remarks>
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, double nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                // ToString uses the current culture, so the decimal separator written may differ
                // between machines.
                node.InnerText = nodeValue.ToString();
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Sets the inner text of the requested node
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the node.</param>
        /// <param name="xpath">Xpath to the requested node.</param>
        /// <param name="nodeValue">bool value to set the inner text to.</param>
        /// <remarks>None</remarks>
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, bool nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }

                XmlNode node = null;

                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                // bool.ToString writes "True" or "False", which the bool reader above accepts.
                node.InnerText = nodeValue.ToString();
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Gets the value of the requested attribute node given a reference to the parent of the attribute node.
        /// </summary>
        /// <param name="parentNode">Parent node containing attribute.</param>
        /// <param name="attribute_name">Name of attribute to get.</param>
        /// <param name="default_value">default value to return if node not found or error occurs.</param>
        /// <returns>bool containing the attribute value.</returns>
        /// <remarks>None</remarks>
        internal static bool GetAttributeValueAsBool(XmlNode parentNode, string attribute_name, bool default_value)
        {
            bool att_value = default_value;
            try
            {
                string temp = XmlHelper.GetAttributeValue(parentNode, attribute_name);
                // A missing attribute gives "", which bool.Parse rejects, so the default is
                // returned.
                att_value = bool.Parse(temp);
            }
            catch
            {
                // Fail silently.
            }
            return att_value;
        }

        /// <summary>
        /// Gets the value of the requested attribute node given its xpath.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">xpath to the requested node that contains the attribute you want.</param>
        /// <param name="attribute_name">Name of attribute to get.</param>
        /// <param name="default_value">default value to return if node not found or error occurs.</param>
        /// <returns>bool containing the attribute value.</returns>
        /// <remarks>None</remarks>
        internal static bool GetAttributeValueAsBool(XmlDocument xmldoc, string xpath, string attribute_name, bool default_value)
        {
            bool att_value = default_value;
            try
            {
                string temp = XmlHelper.GetAttributeValue(xmldoc, xpath, attribute_name);
                att_value = bool.Parse(temp);
            }
            catch
            {
                // Fail silently.
            }
            return att_value;
        }

        /// <summary>
        /// Gets the value of the requested attribute node.
        /// </summary>
        /// <param name="doc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">xpath to the requested node that contains the attribute you want.</param>
        /// <param name="attribute_name">Name of attribute to get.</param>
        /// <param name="default_value">default value to return if node not found or error occurs.</param>
        /// <returns>double containing the attribute value.</returns>
        /// <remarks>None</remarks>
        internal static double GetAttributeValueAsDouble(XmlDocument doc, string xpath, string attribute_name, double default_value = 0.0)
        {
            double att_value = default_value;
            try
            {
                string temp = XmlHelper.GetAttributeValue(doc, xpath, attribute_name);
                // Parsing uses the invariant culture; a missing or bad value returns
                // default_value.
                att_value = double.Parse(temp, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch
            {
                // Fail silently.
            }
            return att_value;
        }

        /// <summary>
        /// Gets the value of the requested attribute node given a reference to the parent of the attribute node.
        /// </summary>
        /// <param name="parentNode">Parent node containing attribute.</param>
        /// <param name="attribute_name">Name of attribute to get.</param>
        /// <returns>string containing the attribute value as text.</returns>
        /// <remarks>None</remarks>
        internal static string GetAttributeValue(XmlNode parentNode, string attribute_name)
        {
            // The "." xpath selects parentNode itself.
            return XmlHelper.GetAttributeValue(parentNode, ".", attribute_name);
        }

        /// <summary>
        /// Gets the value of the requested attribute node.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">xpath to the requested node that contains the attribute you want.</param>
        /// <param name="attribute_name">Name of attribute to get.</param>
        /// <returns></returns>
        /// <remarks>None</remarks>
        internal static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name)
        {
            string attached_att = "";
            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }

                XmlAttribute field_node_att = null;
                field_node_att = node.Attributes[attribute_name];
                if (field_node_att == null)
                {
                    return "";
                }

                attached_att = field_node_att.Value;
            }
            catch
            {
                // Do nothing on error.
            }

            return attached_att;
        }

        /// <summary>
        /// Gets the value of the requested attribute node given a reference to the parent of the attribute node.
        /// </summary>
        /// <param name="parentNode">Parent node containing attribute.</param>
        /// <param name="xpath">xpath to the node that contains the attribute you want.</param>
        /// <param name="attribute_name">Name of attribute to get.</param>
        /// <returns>string containing the attribute value as text.</returns>
        /// <remarks>None</remarks>
        internal static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name)
        {
            string attached_att = "";
            try
            {
                XmlNode node = null;
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }

                XmlAttribute field_node_att = null;
                field_node_att = node.Attributes[attribute_name];
                if (field_node_att == null)
                {
                    return "";
                }

                attached_att = field_node_att.Value;
            }
            catch
            {
                // Do nothing on error.
            }

            return attached_att;
        }

        /// <summary>
        /// Sets an attribute value given a reference to the parent of the attribute node.
        /// </summary>
        /// <param name="parentNode">Parent node containing attribute to set.</param>
        /// <param name="attribute_name">Name of attribute to set.</param>
        /// <param name="attribute_value">Value to set to.</param>
        /// <remarks>None</remarks>
        internal static void SetAttributeValue(XmlNode parentNode, string attribute_name, string attribute_value)
        {
            XmlHelper.SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
        }

        /// <summary>
        /// Sets an attribute value given an xpath to the requested node.
        /// </summary>
        /// <param name="xmldoc">XmlDocument containing the requested node.</param>
        /// <param name="xpath">xpath to the requested node that contains the attribute you want.</param>
        /// <param name="attribute_name">Name of attribute to set.</param>
        /// <param name="attribute_value">Value to set to.</param>
        /// <remarks>None</remarks>
        internal static void SetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value)
        {
            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                XmlAttribute field_node_att = null;
                field_node_att = node.Attributes[attribute_name];
                if (field_node_att == null)
                {
                    // Only existing attributes are updated; a missing one is not created.
                    return;
                }

                field_node_att.Value = attribute_value;
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Sets an attribute value given an xpath to the requested node.
        /// </summary>
        /// <param name="parentNode">Parent node containing attribute.</param>
        /// <param name="xpath">xpath to the node that contains the attribute you want.</param>
        /// <param name="attribute_name">Name of attribute to set.</param>
        /// <param name="attribute_value">Value to set to.</param>
        /// <remarks>None</remarks>
        internal static void SetAttributeValue(XmlNode parentNode, string xpath, string attribute_name, string attribute_value)
        {
            try
            {
                XmlNode node = null;
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                XmlAttribute field_node_att = null;
                field_node_att = node.Attributes[attribute_name];
                if (field_node_att == null)
                {
                    return;
                }

                // As with the document overload, a missing attribute is left absent.
                field_node_att.Value = attribute_value;
            }
            catch
            {
                // Do nothing on error.
            }
        }

    }
}
