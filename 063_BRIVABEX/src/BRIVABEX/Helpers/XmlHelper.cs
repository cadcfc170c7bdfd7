/*
 * Static helpers around System.Xml. They convert objects to and from XML with XmlSerializer, check
 * a document against a template's shape, build and copy nodes, and read or write inner text and
 * attributes by XPath. Most readers and writers catch every exception and fall back to "", null or
 * doing nothing, so a bad XPath and a missing node look the same to callers. The XmlDocument and
 * XmlNode overloads differ only in where the XPath search starts. Exceptions do escape from
 * ValidateDocument for bad template text, from AppendAttribute and from CreateChildNode.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.IO;

namespace BRIVABEX.Helpers
{
    internal class XmlHelper
    {
        internal XmlHelper()
        {
        }

        /// <summary>
        /// Serializes through a string and reparses it, so the result is a standalone document. Any
        /// serializer or parse failure returns null instead of throwing.
        /// </summary>
        internal static XmlDocument Serialize(Object input_object, Type object_type)
        {
            XmlDocument xmldoc = new XmlDocument();

            StringWriter sw = new StringWriter();
            try
            {
                XmlSerializer serializer = new XmlSerializer(object_type);
                serializer.Serialize(sw, input_object);
                xmldoc.LoadXml(sw.ToString());
            }
            catch
            {
                xmldoc = null;
            }

            try
            {
                sw.Close();
            }
            catch { }



            return xmldoc;
        }


        internal static Object Deserialize(XmlDocument xmldoc, Type object_type)
        {
            // Null on any failure, including a null document or XML that doesn't fit object_type;
            // the caller must cast the result.
            object output_object = null;

            StringReader sr = null;
            try
            {
                XmlSerializer serializer = new XmlSerializer(object_type);
                sr = new StringReader(xmldoc.OuterXml); //must read as text, reading as xml found too strict/failed parsing [apparently the system tag line doesnt meet the validation by system]
                output_object = serializer.Deserialize(sr);
            }
            catch
            {
                output_object = null;
            }
            try
            {
                // sr is still null when the serializer constructor fails or xmldoc is null; the
                // exception from Close is then swallowed.
                sr.Close();
            }
            catch { }



            return output_object;
        }


        /// <summary>
        /// Loads the file with no resolver, then deserializes it; a missing or malformed file gives
        /// null.
        /// </summary>
        internal static object Deserialize(string fullpath, Type object_type)
        {
            try
            {
                XmlDocument xmldoc = new XmlDocument();
                xmldoc.XmlResolver = null;
                xmldoc.Load(fullpath);

                return Deserialize(xmldoc, object_type);
            }
            catch { }

            return null;
        }


        /// <summary>
        /// Checks that xmldoc contains every element path and attribute name found in the template
        /// text; values and extra content in xmldoc are ignored. Returns false for a null xmldoc,
        /// and throws when the template itself does not parse.
        /// </summary>
        internal static bool ValidateDocument(XmlDocument xmldoc, string xml)
        {
            if (xmldoc == null)
            {
                return false;
            }

            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            try
            {
                xmlDoc.LoadXml(xml);
            }
            catch (Exception ex)
            {
                throw new Exception("Invalid Template Xml: " + ex.Message);
            }

            return ValidateDocument_ProcessNode(xmldoc, "", xmlDoc.DocumentElement);
        }

        private static bool ValidateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node)
        {
            // Builds an absolute path from element names: template <Settings><Item
            // id=""/></Settings> is checked as "/Settings", then as "/Settings/Item" with
            // attribute id.
            test_xpath = test_xpath + "/" + test_node.Name;

            // SelectSingleNode returns the first match only, so with repeated sibling names the
            // template is checked against the first of them in xmldoc.
            XmlNode xmlnode = xmldoc.SelectSingleNode(test_xpath);
            if (xmlnode == null)
            {
                return false;
            }

            bool result;
            foreach (XmlAttribute att in test_node.Attributes)
            {
                XmlAttribute attTest = xmlnode.Attributes[att.Name];
                if (attTest == null)
                {
                    return false;
                }
            }

            // Text and comment children of the template are skipped; only elements recurse, and
            // the first failure stops the walk.
            foreach (XmlNode node in test_node.ChildNodes)
            {
                if (node.NodeType == XmlNodeType.Element)
                {
                    result = ValidateDocument_ProcessNode(xmldoc, test_xpath, node);
                    if (result == false)
                    {
                        return false;
                    }

                }
            }


            return true;
        }

        /// <summary>
        /// Escapes text for use inside XML by storing it as a text node and reading back its
        /// markup: "a&lt;b &amp; c" becomes "a&amp;lt;b &amp;amp; c".
        /// </summary>
        internal static string CleanXml(string xml)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml("<Root></Root>");

            XmlNode xmlnode = xmlDoc.SelectSingleNode("//Root");

            xmlnode.InnerText = xml;

            return xmlnode.InnerXml;
        }

        /// <summary>
        /// Builds &lt;ComboBox selected="..."&gt; with one Item per child of parentNode.
        /// displaytext is the inner text of the child's nodeName element, and value is the child's
        /// attrName attribute. SecurityElement.Escape escapes &amp;, &lt;, &gt;, quote and
        /// apostrophe. A missing selected attribute, child element or child attribute throws.
        /// </summary>
        internal static string GetComboBoxXml(XmlNode parentNode, string attrName, string nodeName)
        {
            string xml = "";

            xml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";
            foreach (XmlNode templateNode in parentNode)
            {
                xml += "<Item displaytext=\"";
                xml += System.Security.SecurityElement.Escape(templateNode[nodeName].InnerText) + "\" value=\"";
                xml += System.Security.SecurityElement.Escape(templateNode.Attributes[attrName].InnerText) + "\"/>";
            }
            xml += "</ComboBox>";

            return xml;
        }

        /// <summary>
        /// Creates the attribute in the node's owner document and appends it; appending replaces
        /// any existing attribute of the same name. Any failure, such as a node with no owner
        /// document, is rethrown as a plain Exception with a fixed message.
        /// </summary>
        internal static XmlAttribute AppendAttribute(XmlNode node, string attribute_name, string attribute_value)
        {
            try
            {
                XmlAttribute attribute = node.OwnerDocument.CreateAttribute(attribute_name);
                if (attribute != null)
                {
                    attribute.Value = attribute_value;
                    attribute = node.Attributes.Append(attribute);
                    return attribute;
                }
            }
            catch
            {
                throw (new Exception("Unable to append attribute"));
            }

            return null;
        }

        internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode)
        {
            return CopyNode(sourceNode, destinationNode, true);
        }

        /// <summary>
        /// Appends under destinationNode a new element named by the source's local name, so any
        /// prefix is dropped. It then copies the inner XML and, if asked, the attributes. Null
        /// inputs give null; later exceptions are swallowed and the possibly half-filled new node
        /// is still returned.
        /// </summary>
        internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode, bool copyAttributes)
        {
            XmlNode newNode = null;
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

                string tag_name = sourceNode.LocalName;

                newNode = CreateChildNode(destinationNode, tag_name);
                if (newNode == null)
                {
                    return null;
                }
                newNode.InnerXml = sourceNode.InnerXml;

                //Attributes (properties)
                if (copyAttributes)
                {
                    CopyAttributes(sourceNode, newNode);
                }

            }
            catch { }

            return newNode;
        }

        /// <summary>
        /// Copies attribute names and values by local name. A failure on one attribute is swallowed
        /// so the rest still copy, and same-named attributes already on destinationNode are
        /// overwritten.
        /// </summary>
        internal static void CopyAttributes(XmlNode sourceNode, XmlNode destinationNode)
        {
            if (sourceNode == null)
            {
                return;
            }
            if (sourceNode.Attributes == null)
            {
                return;
            }
            if (sourceNode.Attributes.Count <= 0)
            {
                return;
            }
            if (destinationNode == null)
            {
                return;
            }

            //clone attributes
            foreach (XmlAttribute att in sourceNode.Attributes)
            {
                try
                {
                    AppendAttribute(destinationNode, att.LocalName, att.Value);
                }
                catch { }
            }

            //now populate the cloned attributes by name
            foreach (XmlAttribute att in sourceNode.Attributes)
            {
                // Second pass sets the values again by name on the attributes the first pass
                // created.
                try
                {
                    destinationNode.Attributes[att.LocalName].Value = att.Value;
                }
                catch { }
            }
        }


        /// <summary>
        /// Argument order is destination first. Appends the source's inner markup text to the
        /// destination's and reparses it, so all of destinationNode's existing children are
        /// replaced by new node objects. References to the old children no longer point into the
        /// document.
        /// </summary>
        internal static void CopyChildNodes(XmlNode destinationNode, XmlNode sourceNode)
        {
            string xml = destinationNode.InnerXml;
            string strAppend = sourceNode.InnerXml;
            xml += strAppend;

            destinationNode.InnerXml = xml;
        }

        internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName)
        {
            return CreateChildNode(parentNode, childNodeName, true);
        }

        internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName)
        {
            return CreateChildNode(xmldoc, childNodeName, true);
        }

        /// <summary>
        /// Adds under the root element; null when the document has no root yet.
        /// </summary>
        internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName, bool append)
        {
            XmlNode parentNode = xmldoc.DocumentElement;
            if (parentNode == null)
            {
                return null;
            }

            return CreateChildNode(parentNode, childNodeName, append);
        }

        /// <summary>
        /// append true adds the new element as the last child, false as the first. Exceptions, such
        /// as an invalid element name, pass to the caller.
        /// </summary>
        internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName, bool append)
        {
            try
            {
                XmlNode childNode = parentNode.OwnerDocument.CreateElement(childNodeName);
                if (append)
                {
                    return parentNode.AppendChild(childNode);
                }
                else
                {
                    return parentNode.PrependChild(childNode);
                }
            }
            catch (Exception ca)
            {
                throw ca;
            }
        }


        /// <summary>
        /// xpath is evaluated from the document; returns "" when nothing matches or the XPath is
        /// invalid.
        /// </summary>
        internal static string GetInnerText(XmlDocument xmldoc, string xpath)
        {
            string innertext = "";
            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }

                innertext = node.InnerText;
            }
            catch { }

            return innertext;
        }


        /// <summary>
        /// Same as the document overload, but xpath is relative to parentNode.
        /// </summary>
        internal static string GetInnerText(XmlNode parentNode, string xpath)
        {
            string innertext = "";
            try
            {
                XmlNode node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }

                innertext = node.InnerText;
            }
            catch { }

            return innertext;
        }

        /// <summary>
        /// Replaces the matched node's content with a single text node; does nothing when no node
        /// matches.
        /// </summary>
        internal static void SetInnerText(XmlDocument xmldoc, string xpath, string text)
        {
            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }

                node.InnerText = text;
            }
            catch { }
        }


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
            catch { }
        }

        /// <summary>
        /// Sets the text on parentNode itself, ignoring any error.
        /// </summary>
        internal static void SetInnerText(XmlNode parentNode, string text)
        {
            try
            {
                parentNode.InnerText = text;
            }
            catch { }
        }

        /// <summary>
        /// bool.Parse accepts only "true" or "false" in any case, with surrounding white space
        /// allowed. "1", "yes" or a missing attribute (read as "") all give default_value.
        /// </summary>
        internal static bool GetAttributeBoolValue(XmlNode parentNode, string attribute_name, bool default_value)
        {
            bool value = default_value;
            try
            {
                string attrVal = XmlHelper.GetAttributeValue(parentNode, attribute_name);
                value = bool.Parse(attrVal);
            }
            catch { }

            return value;
        }

        /// <summary>
        /// "." selects parentNode itself, so this reads the node's own attribute.
        /// </summary>
        internal static string GetAttributeValue(XmlNode parentNode, string attribute_name)
        {
            return GetAttributeValue(parentNode, ".", attribute_name);
        }

        /// <summary>
        /// Returns "" alike for a missing node, a missing attribute or an empty value.
        /// </summary>
        internal static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name)
        {
            string attval = "";

            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }

                XmlAttribute xatt = null;
                xatt = node.Attributes[attribute_name];
                if (xatt == null)
                {
                    return "";
                }

                attval = xatt.Value;
            }
            catch { }

            return attval;
        }

        internal static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name)
        {
            string attval = "";

            try
            {
                XmlNode node = null;
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }

                XmlAttribute xatt = null;
                xatt = node.Attributes[attribute_name];
                if (xatt == null)
                {
                    return "";
                }

                attval = xatt.Value;
            }
            catch { }

            return attval;
        }



        /// <summary>
        /// Only changes an attribute that already exists; AppendAttribute is the way to add one.
        /// </summary>
        internal static void SetAttributeValue(XmlNode parentNode, string attribute_name, string attribute_value)
        {
            SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
        }

        /// <summary>
        /// A missing node or attribute leaves the document unchanged, with no error.
        /// </summary>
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

                XmlAttribute xatt = null;
                xatt = node.Attributes[attribute_name];
                if (xatt == null)
                {
                    return;
                }

                xatt.Value = attribute_value;
            }
            catch { }
        }

        /// <summary>
        /// xpath is relative to parentNode; otherwise this works like the document overload.
        /// </summary>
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

                XmlAttribute xatt = null;
                xatt = node.Attributes[attribute_name];
                if (xatt == null)
                {
                    return;
                }

                xatt.Value = attribute_value;
            }
            catch { }
        }
    }
}
