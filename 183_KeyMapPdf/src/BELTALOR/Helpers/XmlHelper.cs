/*
 * XML utilities built on System.Xml: XmlSerializer round trips between objects and XmlDocument, a
 * check that a document contains every element path and attribute of a template, escaping for text
 * and XPath literals, combo-box markup, and many small accessors that find a node by XPath and
 * read or write its text or an attribute. Most accessors catch every exception and fall back to an
 * empty string, null or the caller's default, leaving ref arguments untouched when the node is
 * missing or the text does not parse. The setters only change nodes and attributes that already
 * exist; CreateChildNode and AppendAttribute create new ones.
 */
using System;
using System.Xml;
using Bentley.Interop.MicroStationDGN;


namespace BELTALOR.Helpers
{
    class XmlHelper
    {
        internal XmlHelper()
        {
        }

        /// <summary>
        /// Serializes to text through a StringWriter and reparses it into a new XmlDocument; any
        /// serializer or parse failure returns null instead of throwing.
        /// </summary>
        internal static XmlDocument Serialize(object input_object, System.Type object_type)
        {
            XmlDocument outputDoc = new XmlDocument();
            System.IO.StringWriter stringWriter = new System.IO.StringWriter();
            try
            {
                System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(object_type);
                xmlSerializer.Serialize(stringWriter, input_object);
                outputDoc.LoadXml(stringWriter.ToString());
            }
            catch
            {
                outputDoc = null;
            }
            try
            {
                // The close has its own guard, so the writer is still closed after a failed
                // serialization.
                stringWriter.Close();
            }
            catch{}
            return outputDoc;
        }

        /// <summary>
        /// Deserializes from the document's OuterXml; any failure, including a null document or
        /// content that does not fit the type, returns null.
        /// </summary>
        internal static object Deserialize(XmlDocument xmldoc, System.Type object_type)
        {
            object retobj = null;
            System.IO.StringReader stringreader = null;
            try
            {
                System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(object_type);
                stringreader = new System.IO.StringReader(xmldoc.OuterXml);
                retobj = xmlSerializer.Deserialize(stringreader);
            }
            catch
            {
                retobj = null;
            }
            // The reader is still null if the first block failed before creating it, for example
            // on a null document, so the close is guarded too.
            try
            {
                stringreader.Close();
            }
            catch { }
            return retobj;
        }

        /// <summary>
        /// The document is loaded with XmlResolver set to null, so external resources such as a DTD
        /// are not fetched, and is then deserialized; a missing or malformed file returns null.
        /// </summary>
        internal static object Deserialize(String fullpath, System.Type object_type)
        {
            try
            {
                XmlDocument xmldoc = new XmlDocument();
                xmldoc.XmlResolver = null;
                xmldoc.Load(fullpath);
                return Deserialize(xmldoc, object_type);
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// Returns true only if every element path and attribute name in the template xml also
        /// exists in xmldoc; extra content in xmldoc is ignored and values are not compared. A null
        /// document gives false, while a template that fails to parse throws with its parse
        /// message.
        /// </summary>
        internal static Boolean ValidateDocument(XmlDocument xmldoc, String xml)
        {
            if (xmldoc == null)
            {
                return false;
            }
            XmlDocument testdoc = new XmlDocument();
            testdoc.XmlResolver = null;

            try
            {
                testdoc.LoadXml(xml);
            }
            catch (Exception e)
            {
                throw new Exception("Invalid Template Xml: " + e.Message);
            }
            // The walk starts with an empty path, so the root becomes "/Name" and each level
            // appends its element name.
            return ValidateDocument_ProcessNode(xmldoc, "", testdoc.DocumentElement);
        }

        /// <summary>
        /// Paths are built from element names only and SelectSingleNode takes the first match, so
        /// repeated template siblings such as two Item elements are both checked against the first
        /// Item in xmldoc. E.g. the template &lt;A&gt;&lt;B x=""/&gt;&lt;/A&gt; passes if /A/B
        /// exists and has an attribute x.
        /// </summary>
        private static Boolean ValidateDocument_ProcessNode(XmlDocument xmldoc, String test_xpath, XmlNode test_node)
        {
            test_xpath += "/" + test_node.Name;
            XmlNode foundX_node = xmldoc.SelectSingleNode(test_xpath);
            if (foundX_node == null)
            {
                return false;
            }
            foreach (XmlAttribute attr in test_node.Attributes)
            {
                if (foundX_node.Attributes[attr.Name] == null)
                {
                    return false;
                }
            }
            // Only element children are recursed into; text, comments and other node kinds in the
            // template are not checked.
            foreach (XmlNode child_node in test_node.ChildNodes)
            {
                if (child_node.NodeType == XmlNodeType.Element)
                {
                    if (!ValidateDocument_ProcessNode(xmldoc, test_xpath, child_node))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Escapes markup characters by assigning the text as InnerText of a scratch element and
        /// reading back InnerXml; e.g. "a&lt;b &amp; c" becomes "a&amp;lt;b &amp;amp; c".
        /// </summary>
        internal static String CleanXml(String xml)
        {
            XmlDocument xmldoc = new XmlDocument();
            xmldoc.LoadXml( "<Root></Root>");
            XmlNode node = xmldoc.SelectSingleNode("//Root");
            node.InnerText = xml;
            return node.InnerXml;
        }

        /// <summary>
        /// Builds an XPath string literal for any text. Text without an apostrophe is simply
        /// wrapped in single quotes; otherwise it is split on apostrophes and rebuilt with
        /// concat(), putting "'" between the pieces because XPath 1.0 literals have no escape. E.g.
        /// it's becomes concat('','it', "'",'s').
        /// </summary>
        internal static String CleanXpath(String input)
        {
            String result = null;
            if (!input.Contains("'"))
            {
                result = "'" + input + "'";
                return result;
            }
            String[] parts = input.Split(new char[] { '\'' });
            result = "concat(''";
            for (int i = 0; i < parts.Length; i++)
            {
                result += ",'" + parts[i] + "'";
                if (i < parts.Length - 1)
                {
                    result += ", \"'\"";
                }
            }
            result += ")";
            return result;
        }

        /// <summary>
        /// Builds a ComboBox element whose selected attribute comes from parentNode, with one Item
        /// per child node; display text comes from the child's nodeName element and the value from
        /// its attrName attribute. A missing selected attribute, or any child node that is not an
        /// element carrying both, throws a NullReferenceException.
        /// </summary>
        internal static String GetComboBoxXml(XmlNode parentNode, string attrName,string nodeName)
        {
            string cb = "";
            cb = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";

            //loop each option node in the parent node 
            foreach (XmlNode node in parentNode)
            {
                // Values are escaped, so quotes or markup in the data keep the result well formed.
                cb += "<Item displaytext=\"";
                cb += System.Security.SecurityElement.Escape(node[nodeName].InnerText) + "\" value=\"";
                cb += System.Security.SecurityElement.Escape(node.Attributes[attrName].InnerText) + "\"/>";
            }

            cb += "</ComboBox>";
            return cb;
        }

        #region NODE UTILITY METHODS

        /// <summary>
        /// Creates the attribute in the node's owner document and appends it, and Append replaces
        /// any existing attribute of the same name. Any failure, such as a node with no owner
        /// document, is rethrown as a new Exception with a fixed message.
        /// </summary>
        internal static XmlAttribute AppendAttribute(XmlNode node, String attribute_name, String attribute_value)
        {
            try
            {
                XmlAttribute attr = node.OwnerDocument.CreateAttribute(attribute_name);
                if (attr != null)
                {
                    attr.Value = attribute_value;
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
        /// Defaults to copying attributes as well.
        /// </summary>
        internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode)
        {
            return CopyNode(sourceNode, destinationNode, true);
        }

        /// <summary>
        /// Appends a new element under destinationNode, named only by the source's local name so
        /// any prefix is dropped, then copies the source's inner markup as a string and, if asked,
        /// its attributes. A null source or destination returns null; an exception part-way returns
        /// the node as far as it got, or null.
        /// </summary>
        internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode, Boolean copyAttributes)
        {
            XmlNode retNode = null;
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

                String sourceName = sourceNode.LocalName;

                retNode = CreateChildNode(destinationNode, sourceName);

                if (retNode == null)
                {
                    return null;
                }

                retNode.InnerXml = sourceNode.InnerXml;

                if (copyAttributes)
                {
                    CopyAttributes(sourceNode, retNode);
                }
            }
            catch
            {
            }
            return retNode;
        }

        /// <summary>
        /// Returns quietly on a null source, a source with no attributes, or a null destination.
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
            if (sourceNode.Attributes.Count < 1)
            {
                return;
            }
            if (destinationNode == null)
            {
                return;
            }

            // First, append the source node attributes to the destination.
            foreach (XmlAttribute attr in sourceNode.Attributes)
            {
                try
                {
                    // Attributes are recreated by local name only, and a failure on one attribute
                    // is skipped so the rest are still copied.
                    AppendAttribute(destinationNode, attr.LocalName, attr.Value);
                }
                catch
                {
                }
            }

            // Second, copy value.
            foreach (XmlAttribute attr in sourceNode.Attributes)
            {
                try
                {
                    destinationNode.Attributes[attr.LocalName].Value = attr.Value;
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Note the argument order, destination first. The source's children are appended by
        /// concatenating inner markup strings and reparsing, so the destination's existing children
        /// are rebuilt as new node objects and earlier references to them no longer point into the
        /// tree.
        /// </summary>
        internal static void CopyChildNodes(XmlNode destinationNode, XmlNode sourceNode)
        {
            String old = destinationNode.InnerXml;
            String newnodes = sourceNode.InnerXml;
            old = old + newnodes;
            destinationNode.InnerXml = old;
        }

        /// <summary>
        /// Both two-argument overloads append after any existing children.
        /// </summary>
        internal static XmlNode CreateChildNode(XmlNode parentNode, String childNodeName)
        {
            return CreateChildNode(parentNode, childNodeName, true);
        }

        internal static XmlNode CreateChildNode(XmlDocument xmldoc, String childNodeName)
        {
            return CreateChildNode(xmldoc, childNodeName, true);
        }

        /// <summary>
        /// Uses the document element as the parent, so a document with no root yields null.
        /// </summary>
        internal static XmlNode CreateChildNode(XmlDocument xmldoc, String childNodeName, Boolean append)
        {
            XmlNode parentNode = xmldoc.DocumentElement;
            if (parentNode == null)
            {
                return null;
            }
            return CreateChildNode(parentNode, childNodeName, append);
        }

        /// <summary>
        /// Creates an element by name and either appends it after the existing children or prepends
        /// it before them, returning the inserted node; exceptions propagate to the caller.
        /// </summary>
        internal static XmlNode CreateChildNode(XmlNode parentNode, String childNodeName, Boolean append)
        {
            try
            {
                XmlNode newNode; 
                newNode = parentNode.OwnerDocument.CreateElement(childNodeName);
                
                if (append)
                {
                    return parentNode.AppendChild(newNode);
                }
                return parentNode.PrependChild(newNode);
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Returns the InnerText of the first node matching xpath, or "" when nothing matches or
        /// the XPath is invalid.
        /// </summary>
        internal static String GetInnerText(XmlDocument xmldoc, String xpath)
        {
            String result = "";
            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }
                result = node.InnerText;
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Same as above, but the XPath is evaluated relative to parentNode, so "." means the node
        /// itself; a null parentNode also gives "".
        /// </summary>
        internal static String GetInnerText(XmlNode parentNode, String xpath)
        {
            String result = "";
            try
            {
                XmlNode node = null;
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }
                result = node.InnerText;
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Setting InnerText replaces all children of the matched node with one text node; a
        /// missing node or a bad XPath leaves the document unchanged.
        /// </summary>
        internal static void SetInnerText(XmlDocument xmldoc, String xpath, String text)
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
            catch
            {
            }
        }

        internal static void SetInnerText(XmlNode parentNode, String xpath, String text)
        {
            try
            {
                XmlNode node = null;
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }
                node.InnerText = text;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Any error, such as a null node, is swallowed.
        /// </summary>
        internal static void SetInnerText(XmlNode parentNode, String text)
        {
            try
            {
                parentNode.InnerText = text;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Each GetNodeValue overload writes to its ref argument only on success, so callers
        /// preload it with the default they want. A null document, missing node, missing attribute
        /// or unparsable text leaves it unchanged.
        /// </summary>
        internal static void GetNodeValue(XmlDocument xmldoc, String xpath, String attributeName, ref String attributeValue)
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
                attributeValue = node.Attributes[attributeName].Value;
            }
            catch
            {
            }
        }

        internal static void GetNodeValue(XmlDocument xmldoc, String xpath, ref String nodeValue)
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
            }
        }

        internal static void GetNodeValue(XmlDocument xmldoc, String xpath, ref int nodeValue)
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
                nodeValue = System.Int32.Parse(node.InnerText);
            }
            catch
            {
            }
        }

        internal static void GetNodeValue(XmlDocument xmldoc, String xpath, ref double nodeValue)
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
                // The text is read with the current culture's separators, unlike
                // GetAttributeValueAsDouble, which uses the invariant culture.
                nodeValue = System.Double.Parse(node.InnerText);
            }
            catch
            {
            }
        }

        internal static void GetNodeValue(XmlDocument xmldoc, String xpath, ref bool nodeValue)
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
                // Boolean.Parse accepts only "true" or "false", ignoring case and surrounding
                // white space; "1" or "yes" leaves the value unchanged.
                nodeValue = System.Boolean.Parse(node.InnerText);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Each SetNodeValue overload writes the value as the matched node's text and does nothing
        /// on a null document, a missing node or a bad XPath.
        /// </summary>
        internal static void SetNodeValue(XmlDocument xmldoc, String xpath, String nodeValue)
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
            }
        }

        internal static void SetNodeValue(XmlDocument xmldoc, String xpath, int nodeValue)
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
            }
        }

        internal static void SetNodeValue(XmlDocument xmldoc, String xpath, double nodeValue)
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
                // double.ToString uses the current culture, so the decimal separator in the
                // written text follows that culture.
                node.InnerText = nodeValue.ToString();
            }
            catch
            {
            }
        }

        internal static void SetNodeValue(XmlDocument xmldoc, String xpath, bool nodeValue)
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
                // bool.ToString writes "True" or "False", which the bool overload of GetNodeValue
                // reads back.
                node.InnerText = nodeValue.ToString();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns default_value when the attribute is missing, because the "" returned by
        /// GetAttributeValue fails bool.Parse, and also when the text is not true or false.
        /// </summary>
        internal static bool GetAttributeValueAsBool(XmlNode parentNode, String attribute_name, bool default_value)
        {
            bool result = default_value;
            try
            {
                result = bool.Parse(GetAttributeValue(parentNode, attribute_name));
            }
            catch { }
            return result;
        }
        internal static bool GetAttributeValueAsBool(XmlDocument xmldoc, String xpath, String attribute_name, bool default_value)
        {
            bool result = default_value;
            try
            {
                result = bool.Parse(GetAttributeValue(xmldoc, xpath, attribute_name));
            }
            catch { }
            return result;
        }
        /// <summary>
        /// Parses in the invariant culture, so "2.5" always reads as 2.5; a missing attribute or
        /// bad text gives default_value.
        /// </summary>
        internal static double GetAttributeValueAsDouble(XmlDocument doc, String xpath, String attribute_name, double default_value)
        {
            double result = default_value;
            try
            {
                result = double.Parse(GetAttributeValue(doc, xpath, attribute_name), System.Globalization.CultureInfo.InvariantCulture);
            }
            catch { }
            return result;
        }


        /// <summary>
        /// The XPath "." selects parentNode itself, so this reads an attribute directly on it.
        /// </summary>
        internal static String GetAttributeValue(XmlNode parentNode, String attribute_name)
        {
            return GetAttributeValue(parentNode, ".", attribute_name);
        }

        /// <summary>
        /// A missing node, a missing attribute or an exception all give "", so callers cannot tell
        /// an absent attribute from an empty one.
        /// </summary>
        internal static String GetAttributeValue(XmlDocument xmldoc, String xpath, String attribute_name)
        {
            String result = "";
            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }
                XmlAttribute attr = null;
                attr = node.Attributes[attribute_name];
                if (attr == null)
                {
                    return "";
                }
                result = attr.Value;
            }
            catch
            {
            }
            return result;
        }


        /// <summary>
        /// Same lookup as the document overload, with the XPath evaluated relative to parentNode.
        /// </summary>
        internal static String GetAttributeValue(XmlNode parentNode, String xpath, String attribute_name)
        {
            String result = "";
            try
            {
                XmlNode node = null;
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return "";
                }
                XmlAttribute attr = null;
                attr = node.Attributes[attribute_name];
                if (attr == null)
                {
                    return "";
                }
                result = attr.Value;
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Only updates an attribute that already exists on parentNode; AppendAttribute adds a new
        /// one.
        /// </summary>
        internal static void SetAttributeValue(XmlNode parentNode, String attribute_name, String attribute_value)
        {
            SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
        }


        /// <summary>
        /// A missing node or missing attribute leaves the document unchanged.
        /// </summary>
        internal static void SetAttributeValue(XmlDocument xmldoc, String xpath, String attribute_name, String attribute_value)
        {
            try
            {
                XmlNode node = null;
                node = xmldoc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }
                XmlAttribute attr = null;
                attr = node.Attributes[attribute_name];
                if (attr == null)
                {
                    return;
                }
                attr.Value = attribute_value;
            }
            catch
            {
            }
        }

        internal static void SetAttributeValue(XmlNode parentNode, String xpath, String attribute_name, String attribute_value)
        {
            try
            {
                XmlNode node = null;
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                {
                    return;
                }
                XmlAttribute attr = null;
                attr = node.Attributes[attribute_name];
                if (attr == null)
                {
                    return;
                }
                attr.Value = attribute_value;
            }
            catch
            {
            }
        }
        #endregion

    }
}
