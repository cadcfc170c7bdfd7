/*
 * Static helpers over System.Xml that find, read, write, copy, delete and check nodes by XPath.
 * Most readers and setters catch every exception, so a missing node or attribute gives "", a
 * default value or no change at all. CopyNode builds on CreateChildNode and CopyAttributes, and
 * CopyAttributes builds on AppendAttribute. ValidateDocument checks one document's structure
 * against a template string. ValidateXml checks a file against an XSD fetched through
 * AssemblyHelper. No state is kept between calls.
 */
using System;

namespace Peltelin.Helpers {
    internal class XmlHelper {
        internal XmlHelper() { }
        /// <summary>
        /// Starts from the document element, so a document with no root deletes nothing and returns
        /// 0.
        /// </summary>
        internal static Int32 DeleteNodes(System.Xml.XmlDocument xmldoc, string xpath) {
            System.Xml.XmlNode parentNode = null;

            try {
                parentNode = xmldoc.DocumentElement;
                if (parentNode == null) return 0;
            }
            catch { }

            return DeleteNodes(parentNode, xpath);
        }
        /// <summary>
        /// Keeps selecting the first match of the XPath, evaluated relative to parentNode, and
        /// removing it until nothing matches. For example, three &lt;Item&gt; children with xpath
        /// "Item" give three passes and a return of 3. If an exception occurs, the loop stops and
        /// the count reached so far is returned.
        /// </summary>
        internal static Int32 DeleteNodes(System.Xml.XmlNode parentNode, string xpath) {
            Int32 deleteCount = 0;

            try {
                while (true) {
                    System.Xml.XmlNode nodeToDelete = parentNode.SelectSingleNode(xpath);
                    if (nodeToDelete == null) break;

                    // Removing the node from its own parent, rather than from parentNode, lets
                    // matches at any depth be deleted, not only direct children.
                    nodeToDelete.ParentNode.RemoveChild(nodeToDelete);
                    deleteCount++;
                }
            }
            catch { }

            return deleteCount;
        }
        /// <summary>
        /// Returns true when every element path and attribute name in the template XML also exists
        /// in xmldoc. Values and text are never compared. A null document gives false. A template
        /// that fails to parse throws an exception whose message starts with "Invalid Template
        /// Xml:".
        /// </summary>
        internal static bool ValidateDocument(System.Xml.XmlDocument xmldoc, string xml) {
            if (xmldoc == null) return false;

            System.Xml.XmlDocument tmpDoc = new System.Xml.XmlDocument();
            try {
                tmpDoc.LoadXml(xml);
            }
            catch (Exception ex) {
                throw new Exception("Invalid Template Xml: " + ex.Message);
            }

            return ValidateDocument_ProcessNode(xmldoc, "", tmpDoc.DocumentElement);
        }
        /// <summary>
        /// Builds an absolute path one name at a time. A root "Settings" gives "/Settings", and its
        /// child "Window" gives "/Settings/Window". SelectSingleNode checks only the first document
        /// node on that path, so with repeated siblings only the first one's attributes are
        /// examined.
        /// </summary>
        static bool ValidateDocument_ProcessNode(System.Xml.XmlDocument xmldoc, string test_xpath, System.Xml.XmlNode test_node) {
            test_xpath = test_xpath + "/" + test_node.Name;
            System.Xml.XmlNode xmldocNode = xmldoc.SelectSingleNode(test_xpath);

            if (xmldocNode == null) return false;

            // Only the presence of each template attribute is tested, not its value.
            foreach (System.Xml.XmlAttribute AX in test_node.Attributes) {
                System.Xml.XmlAttribute tmp_attr = xmldocNode.Attributes[AX.Name];
                if (tmp_attr == null) return false;
            }

            // Only element children recurse; text, comments and other node types in the template
            // are ignored.
            foreach (System.Xml.XmlNode CX in test_node.ChildNodes) {
                if (CX.NodeType == System.Xml.XmlNodeType.Element) {
                    bool bChild_Result = ValidateDocument_ProcessNode(xmldoc, test_xpath, CX);
                    if (!bChild_Result) return false;
                }
            }

            return true;
        }
        /// <summary>
        /// Assigning InnerText escapes markup characters, and reading InnerXml returns the escaped
        /// form. For example, "a&lt;b &amp; c" comes back as "a&amp;lt;b &amp;amp; c".
        /// </summary>
        internal static string CleanXml(string xml) {
            System.Xml.XmlDocument xmldoc = new System.Xml.XmlDocument();
            xmldoc.LoadXml("<Root></Root>");
            System.Xml.XmlNode rootNode = xmldoc.SelectSingleNode("//Root");

            rootNode.InnerText = xml;

            return rootNode.InnerXml;
        }
        /// <summary>
        /// Builds a ComboBox fragment from parentNode's selected attribute and its children. For
        /// each child, displaytext comes from the child element named nodeName, and value comes
        /// from the attribute named attrName. For example, selected="2" with child &lt;Opt
        /// id="2"&gt;&lt;Name&gt;Two&lt;/Name&gt;&lt;/Opt&gt;, attrName "id" and nodeName "Name",
        /// gives &lt;ComboBox selected="2"&gt;&lt;Item displaytext="Two"
        /// value="2"/&gt;&lt;/ComboBox&gt;. A missing selected attribute, element or attribute
        /// makes the call throw.
        /// </summary>
        internal static string GetComboBoxXml(System.Xml.XmlNode parentNode, string attrName, string nodeName) {
            string outputXml = "";
            outputXml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";
            foreach (System.Xml.XmlNode itemNode in parentNode) {
                outputXml += "<Item displaytext=\"";
                outputXml = outputXml + System.Security.SecurityElement.Escape(itemNode[nodeName].InnerText) + "\" value=\"";
                outputXml = outputXml + System.Security.SecurityElement.Escape(itemNode.Attributes[attrName].InnerText) + "\"/>";
            }
            outputXml += "</ComboBox>";

            return outputXml;
        }
        /// <summary>
        /// Creates the attribute in the node's owner document and appends it; an attribute with the
        /// same name is replaced. Any failure is rethrown as "Unable to append attribute".
        /// </summary>
        internal static System.Xml.XmlAttribute AppendAttribute(System.Xml.XmlNode node, string attribute_name, string attribute_value) {
            try {
                System.Xml.XmlAttribute attr = node.OwnerDocument.CreateAttribute(attribute_name);
                if (attr != null) {
                    attr.Value = attribute_value;
                    attr = node.Attributes.Append(attr);
                    return attr;
                }
            }
            catch {
                throw new Exception("Unable to append attribute");
            }

            return null;
        }
        /// <summary>
        /// Copies the attributes as well.
        /// </summary>
        internal static System.Xml.XmlNode CopyNode(System.Xml.XmlNode sourceNode, System.Xml.XmlNode destinationNode) {
            return CopyNode(sourceNode, destinationNode, true);
        }
        /// <summary>
        /// Creates a new last child of destinationNode with the source's local name, so any prefix
        /// is dropped. It then re-parses the source's inner XML into that child. A null source or
        /// destination gives null. A failure after the child is created returns it partly filled.
        /// </summary>
        internal static System.Xml.XmlNode CopyNode(System.Xml.XmlNode sourceNode, System.Xml.XmlNode destinationNode, bool copyAttributes) {
            System.Xml.XmlNode newNode = null;

            try {
                if (sourceNode == null) return null;
                if (destinationNode == null) return null;

                string NodeName = sourceNode.LocalName;

                // Create the new node on the destination node
                newNode = CreateChildNode(destinationNode, NodeName);
                if (newNode == null) return null;

                // Grab the inner xml from the source node - set equal to the new node
                newNode.InnerXml = sourceNode.InnerXml;

                if (copyAttributes) {
                    // Copy all of the source nodes attributes
                    CopyAttributes(sourceNode, newNode);
                }
            }
            catch { }

            return newNode;
        }
        /// <summary>
        /// Null or attribute-less inputs return without change. Each attribute is handled in its
        /// own try, so one failing attribute does not stop the rest.
        /// </summary>
        internal static void CopyAttributes(System.Xml.XmlNode sourceNode, System.Xml.XmlNode destinationNode) {
            if (sourceNode == null) return;
            if (sourceNode.Attributes == null) return;
            if (sourceNode.Attributes.Count <= 0) return;
            if (destinationNode == null) return;

            // First - create all of the attributes
            foreach (System.Xml.XmlAttribute attr in sourceNode.Attributes) {
                try {
                    XmlHelper.AppendAttribute(destinationNode, attr.LocalName, attr.Value);
                }
                catch { }
            }

            // Copy all of the source nodes attributes
            foreach (System.Xml.XmlAttribute attr in sourceNode.Attributes) {
                try {
                    destinationNode.Attributes[attr.LocalName].Value = attr.Value;
                }
                catch { }
            }
        }
        /// <summary>
        /// Appends the source's inner XML text to the destination's and re-parses the result. All
        /// of the destination's children are therefore rebuilt as new node objects, and references
        /// to its old children no longer point into the tree.
        /// </summary>
        internal static void CopyChildNodes(System.Xml.XmlNode destinationNode, System.Xml.XmlNode sourceNode) {
            string destinationNode_innerXml = destinationNode.InnerXml;
            string sourceNode_innerXml = sourceNode.InnerXml;

            destinationNode_innerXml = destinationNode_innerXml + sourceNode_innerXml;

            destinationNode.InnerXml = destinationNode_innerXml;
        }
        /// <summary>
        /// Appends the new element as the last child.
        /// </summary>
        internal static System.Xml.XmlNode CreateChildNode(System.Xml.XmlNode parentNode, string childNodeName) {
            return XmlHelper.CreateChildNode(parentNode, childNodeName, true);
        }
        internal static System.Xml.XmlNode CreateChildNode(System.Xml.XmlDocument xmldoc, string childNodeName) {
            return XmlHelper.CreateChildNode(xmldoc, childNodeName, true);
        }
        /// <summary>
        /// Works under the document element; a document without a root gives null.
        /// </summary>
        internal static System.Xml.XmlNode CreateChildNode(System.Xml.XmlDocument xmldoc, string childNodeName, bool append) {
            System.Xml.XmlNode parentNode = xmldoc.DocumentElement;
            if (parentNode == null) return null;

            return CreateChildNode(parentNode, childNodeName, append);
        }
        /// <summary>
        /// With append true the element becomes the last child of parentNode; with false it becomes
        /// the first. The element is created in parentNode's owner document, so it can be inserted
        /// there.
        /// </summary>
        internal static System.Xml.XmlNode CreateChildNode(System.Xml.XmlNode parentNode, string childNodeName, bool append) {
            try {
                System.Xml.XmlNode newNode = parentNode.OwnerDocument.CreateElement(childNodeName);

                if (append) {
                    return parentNode.AppendChild(newNode);
                }
                else {
                    return parentNode.PrependChild(newNode);
                }
            }
            catch (Exception ex) { throw ex; }
        }
        /// <summary>
        /// Returns the first match's text with descendants' text joined. A missing node and an
        /// empty one both give "", and so does any exception.
        /// </summary>
        internal static string GetInnerText(System.Xml.XmlDocument xmldoc, string xpath) {
            string result = "";
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = xmldoc.SelectSingleNode(xpath);
                if (foundNode == null) return "";

                result = foundNode.InnerText;
            }
            catch { }

            return result;
        }
        internal static string GetInnerText(System.Xml.XmlNode parentNode, string xpath) {
            string result = "";
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = parentNode.SelectSingleNode(xpath);
                if (foundNode == null) return "";

                result = foundNode.InnerText;
            }
            catch { }


            return result;
        }
        /// <summary>
        /// Setting InnerText replaces all of the found node's children with one text node. A
        /// missing node leaves the document unchanged.
        /// </summary>
        internal static void SetInnerText(System.Xml.XmlDocument xmldoc, string xpath, string text) {
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = xmldoc.SelectSingleNode(xpath);
                if (foundNode == null) return;

                foundNode.InnerText = text;
            }
            catch { }
        }
        internal static void SetInnerText(System.Xml.XmlNode parentNode, string xpath, string text) {
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = parentNode.SelectSingleNode(xpath);
                if (foundNode == null) return;

                foundNode.InnerText = text;
            }
            catch { }
        }
        /// <summary>
        /// Parses with the invariant culture, so "1.5" reads the same under any system locale. A
        /// missing node or attribute yields "", which fails to parse, so default_value is returned.
        /// </summary>
        internal static double GetAttributeDoubleValue(System.Xml.XmlNode parentNode, string xpath, string attribute_name, double default_value) {
            double result = default_value;
            try {
                string attr_value = GetAttributeValue(parentNode, xpath, attribute_name);
                result = System.Double.Parse(attr_value, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch { }

            return result;
        }
        /// <summary>
        /// Boolean.Parse accepts "true" or "false" in any letter case, with surrounding whitespace.
        /// Values such as "1" or "yes" fail, so default_value is returned.
        /// </summary>
        internal static bool GetAttributeBoolValue(System.Xml.XmlNode parentNode, string attribute_name, bool default_value) {
            bool result = default_value;
            try {
                string attr_value = GetAttributeValue(parentNode, attribute_name);
                result = System.Boolean.Parse(attr_value);
            }
            catch { }

            return result;
        }
        /// <summary>
        /// The XPath "." selects parentNode itself, so the attribute is read from that node.
        /// </summary>
        internal static string GetAttributeValue(System.Xml.XmlNode parentNode, string attribute_name) {
            return GetAttributeValue(parentNode, ".", attribute_name);
        }
        /// <summary>
        /// Returns "" when no node matches, when the attribute is absent, or on any exception.
        /// </summary>
        internal static string GetAttributeValue(System.Xml.XmlDocument xmldoc, string xpath, string attribute_name) {
            string result = "";
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = xmldoc.SelectSingleNode(xpath);
                if (foundNode == null) return "";

                System.Xml.XmlAttribute attr_node = null;
                attr_node = foundNode.Attributes[attribute_name];

                if (attr_node == null) return "";
                result = attr_node.Value;
            }
            catch { }

            return result;
        }
        internal static string GetAttributeValue(System.Xml.XmlNode parentNode, string xpath, string attribute_name) {
            string result = "";
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = parentNode.SelectSingleNode(xpath);
                if (foundNode == null) return "";

                System.Xml.XmlAttribute attr_node = null;
                attr_node = foundNode.Attributes[attribute_name];

                if (attr_node == null) return "";
                result = attr_node.Value;
            }
            catch { }

            return result;
        }
        /// <summary>
        /// Only changes an attribute that already exists on parentNode; a missing attribute is not
        /// created, which AppendAttribute does.
        /// </summary>
        internal static void SetAttributeValue(System.Xml.XmlNode parentNode, string attribute_name, string attribute_value) {
            SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
        }
        /// <summary>
        /// A missing node or attribute, or an exception, leaves the document unchanged.
        /// </summary>
        internal static void SetAttributeValue(System.Xml.XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value) {
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = xmldoc.SelectSingleNode(xpath);
                if (foundNode == null) return;

                System.Xml.XmlAttribute attr_node = null;
                attr_node = foundNode.Attributes[attribute_name];
                if (attr_node == null) return;

                attr_node.Value = attribute_value;
            }
            catch { }
        }
        internal static void SetAttributeValue(System.Xml.XmlNode parentNode, string xpath, string attribute_name, string attribute_value) {
            try {
                System.Xml.XmlNode foundNode = null;

                foundNode = parentNode.SelectSingleNode(xpath);
                if (foundNode == null) return;

                System.Xml.XmlAttribute attr_node = null;
                attr_node = foundNode.Attributes[attribute_name];
                if (attr_node == null) return;

                attr_node.Value = attribute_value;
            }
            catch { }
        }
        /// <summary>
        /// Loads the file with no XmlResolver, so external DTDs and entities are not fetched.
        /// xsdPath is handed to AssemblyHelper.GetEmbeddedResource. A load failure of either
        /// document shows a warning box and returns false.
        /// </summary>
        internal static bool ValidateXml(string xmlPath, string xsdPath) {
            bool return_result = false;
            string xsdXml = "";
            System.Xml.XmlDocument xmldoc = null;
            System.Xml.XmlDocument xsddoc = null;
            try {
                xmldoc = new System.Xml.XmlDocument();
                xmldoc.XmlResolver = null;
                xmldoc.Load(xmlPath);
            }
            catch (Exception ex) {
                System.Windows.Forms.MessageBox.Show("Unable to load Xml Document:\n\n" + ex.Message, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                return false;
            }

            try {
                xsdXml = Peltelin.Helpers.AssemblyHelper.GetEmbeddedResource(xsdPath);
                xsddoc = new System.Xml.XmlDocument();
                xsddoc.LoadXml(xsdXml);
            }
            catch (Exception ex) {
                System.Windows.Forms.MessageBox.Show("Unable to load Xsd Document:\n\n" + ex.Message, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                return false;
            }

            // validate the xml Document
            Peltelin.Helpers.SimpleValidate sv = new Peltelin.Helpers.SimpleValidate();
            // Both documents are passed as serialized strings. Validation errors are not shown:
            // only an empty error message gives true.
            string errorMessage = sv.ValidateXML(xmldoc.OuterXml, xsddoc.OuterXml);
            if (errorMessage.Length <= 0) return_result = true;

            return return_result;
        }
    }
}
