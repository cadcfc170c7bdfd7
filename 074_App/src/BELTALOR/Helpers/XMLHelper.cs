/*
 * Wraps System.Xml for serializing objects to and from XmlDocument, checking a document against a
 * template's element and attribute shape, escaping text for XML and XPath, building combo-box XML,
 * copying and creating nodes, and reading or writing node text and attributes by XPath. Most
 * getters and setters swallow exceptions: reads return "", leave a ref value unchanged or fall
 * back to a default, and writes do nothing when the node or attribute is missing. Setters only
 * change attributes that already exist, so AppendAttribute or CopyAttributes is used to add them.
 * ValidateDocument, AppendAttribute, CreateChildNode and GetComboBoxXml can throw instead.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace BELTALOR.Helpers
{
    class XmlHelper
    {
        internal XmlHelper()
        {
        }
        /// <summary>
        /// Serializes through a StringWriter and reparses the text, so any serializer or parse
        /// failure yields null instead of an exception.
        /// </summary>
        internal static XmlDocument Serialize(object input_object, Type object_type)
        {
            XmlDocument xmldoc = new XmlDocument();
            StringWriter writer = new StringWriter();
            try
            {
                XmlSerializer serializer = new XmlSerializer(object_type);
                serializer.Serialize(writer, input_object);
                xmldoc.LoadXml(writer.ToString());
            }
            catch
            {
                xmldoc = null;
            }
            // Closed outside the first try so that it is closed on both the success and the
            // failure path.
            try
            {
                writer.Close();
            }
            catch
            {

            }
            return xmldoc;
        }
        /// <summary>
        /// Round-trips through the OuterXml text, so a null xmldoc or a type mismatch returns null.
        /// If the reader was never created, its Close throws a NullReferenceException, which the
        /// second catch absorbs.
        /// </summary>
        internal static object Deserialize(XmlDocument xmldoc, Type object_type)
        {
            object res = null;
            StringReader reader = null;
            try
            {
                XmlSerializer serializer = new XmlSerializer(object_type);
                reader = new StringReader(xmldoc.OuterXml);
                res = serializer.Deserialize(reader);
            }
            catch
            {
                res = null;
            }
            try
            {
                reader.Close();
            }
            catch
            {

            }
            return res;
        }
        /// <summary>
        /// Loads the file at fullpath and defers to the document overload; load errors also return
        /// null.
        /// </summary>
        internal static object Deserialize(string fullpath, Type object_type)
        {
            try
            {
                XmlDocument xmldoc = new XmlDocument();
                xmldoc.Load(fullpath);
                return Deserialize(xmldoc, object_type);
            }
            catch { }
            return null;
        }

        /// <summary>
        /// Checks that every element and attribute in the template xml is present in xmldoc at the
        /// same path of names, ignoring values and any extra content. A null xmldoc gives false,
        /// while a malformed template throws with an Invalid Template Xml message.
        /// </summary>
        internal static bool ValidateDocument(XmlDocument xmldoc, string xml)
        {
            if (xmldoc == null) return false;
            XmlDocument test = new XmlDocument();
            try
            {
                test.LoadXml(xml);
            }
            catch (Exception e)
            {
                throw new Exception("Invalid Template Xml: " + e.Message);
            }

            return ValidateDocument_ProcessNode(xmldoc, "", test.DocumentElement);
        }

        private static bool ValidateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node)
        {
            // The XPath is built from element names from the root down, e.g. a template Root
            // holding Item is checked as /Root/Item. SelectSingleNode takes the first match, so
            // with repeated siblings only the first instance of each path is checked.
            test_xpath = test_xpath + "/" + test_node.Name;
            XmlNode node = xmldoc.SelectSingleNode(test_xpath);
            if (node == null) return false;

            //go through the atributes
            foreach (XmlAttribute t in test_node.Attributes)
            {
                XmlAttribute a = node.Attributes[t.Name];
                if (a == null)
                {
                    return false;
                }
            }
            // Only element children recurse, so text, comments and whitespace in the template are
            // ignored.
            foreach (XmlNode n in test_node.ChildNodes)
            {
                if (n.NodeType == XmlNodeType.Element)
                {
                    bool res = ValidateDocument_ProcessNode(xmldoc, test_xpath, n);
                    if (!res)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Escapes text for XML by assigning it as the InnerText of a scratch element and reading
        /// back InnerXml, e.g. a&lt;b&amp;c becomes a&amp;lt;b&amp;amp;c.
        /// </summary>
        internal static string CleanXml(string xml)
        {
            XmlDocument x = new XmlDocument();
            x.LoadXml("<Root></Root>");
            XmlNode n = x.SelectSingleNode("//Root");
            n.InnerText = xml;
            return n.InnerXml;
        }

        /// <summary>
        /// Quotes a value as an XPath string literal. XPath 1.0 has no escape inside quotes, so a
        /// value containing apostrophes is split at each one and rebuilt with concat, with every
        /// apostrophe put back as a double-quoted literal; e.g. it's gives concat('','it',
        /// "'",'s').
        /// </summary>
        internal static string CleanXpath(string input)
        {
            if (!input.Contains("'"))
            {
                return "'" + input + "'";
            }
            else
            {
                //clean single quotes
                string[] s = input.Split(new char[] { '\'' });
                string newname = "concat('" + "'";
                for (int i = 0; i < s.Length; i++)
                {
                    newname += ",'" + s[i] + "'";
                    if (i < s.Length - 1)
                    {
                        newname += ", \"'\"";
                    }

                }
                newname += ")";
                return newname;
            }
        }

        /// <summary>
        /// Every child of parentNode must have a nodeName child element and an attrName attribute,
        /// and parentNode must have a "selected" attribute, or this throws. Values are escaped.
        /// </summary>
        internal static string GetComboBoxXml(XmlNode parentNode, string attrName, string nodeName)
        {
            string xml = "";

            // The output holds one Item per child of parentNode, with displaytext taken from the
            // text of that child's nodeName element and value from its attrName attribute.
            xml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";

            foreach (XmlNode n in parentNode)
            {
                xml += "<Item displaytext=\"";
                xml += System.Security.SecurityElement.Escape(n[nodeName].InnerText) + "\" value=\"";
                xml += System.Security.SecurityElement.Escape(n.Attributes[attrName].InnerText) + "\"/>";
            }

            xml += "</ComboBox>";
            return xml;
        }
        /// <summary>
        /// Creates the attribute in the node's own document and returns the attribute actually
        /// stored; appending a name that already exists replaces the old attribute. Any failure,
        /// such as a node with no owner document, is rethrown as a generic Unable to append
        /// attribute exception.
        /// </summary>
        internal static XmlAttribute AppendAttribute(XmlNode node, string attribute_name, string attribute_value)
        {
            try
            {
                XmlAttribute a;
                a = node.OwnerDocument.CreateAttribute(attribute_name);
                if (a != null)
                {
                    a.Value = attribute_value;
                    a = node.Attributes.Append(a);
                    return a;
                }
            }
            catch
            {
                throw new Exception("Unable to append attribute");
            }
            return null;
        }
        internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode)
        {
            return CopyNode(sourceNode, destinationNode, true);
        }
        /// <summary>
        /// Appends under destinationNode a new element with the source's LocalName and no
        /// namespace, then copies the inner XML and, optionally, the attributes. Null inputs return
        /// null; other exceptions are swallowed, returning the node created so far, which may be
        /// empty.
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

                string newName = sourceNode.LocalName;
                newNode = CreateChildNode(destinationNode, newName);
                if (newNode == null)
                {
                    return null;
                }
                // Setting InnerXml reparses the source markup inside the destination document, so
                // the children become new nodes there.
                newNode.InnerXml = sourceNode.InnerXml;

                if (copyAttributes)
                {
                    CopyAttributes(sourceNode, newNode);
                }

            }
            catch
            {

            }
            return newNode;

        }
        /// <summary>
        /// Adds each source attribute by local name, then in a second pass assigns every value
        /// again by name; a failure on one attribute is skipped so the rest still copy. Nothing
        /// happens when either node is null or the source has no attributes.
        /// </summary>
        internal static void CopyAttributes(XmlNode sourceNode, XmlNode destinationNode)
        {
            if ((sourceNode == null || sourceNode.Attributes == null) || sourceNode.Attributes.Count <= 0)
            {
                return;
            }
            if (destinationNode == null)
            {
                return;
            }
            foreach (XmlAttribute a in sourceNode.Attributes)
            {
                try
                {
                    XmlHelper.AppendAttribute(destinationNode, a.LocalName, a.Value);
                }
                catch
                {
                }

            }
            //populate values
            foreach (XmlAttribute a in sourceNode.Attributes)
            {
                try
                {
                    destinationNode.Attributes[a.LocalName].Value = a.Value;
                }
                catch
                {
                }
            }
        }
        /// <summary>
        /// The destination is the first argument. The source's inner markup is appended after the
        /// destination's content by rebuilding the destination's InnerXml from text, so the
        /// destination's existing children are replaced by reparsed copies.
        /// </summary>
        internal static void CopyChildNodes(XmlNode destinationNode, XmlNode sourceNode)
        {
            string destInner = destinationNode.InnerXml;
            string sourceInner = sourceNode.InnerXml;
            destInner += sourceInner;
            destinationNode.InnerXml = destInner;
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
        /// Uses the document element as parent; a document without a root gives null.
        /// </summary>
        internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName, bool append)
        {
            XmlNode n = xmldoc.DocumentElement;
            if (n == null)
            {
                return null;
            }
            return CreateChildNode(n, childNodeName, append);
        }
        /// <summary>
        /// Creates an element in the parent's document and inserts it as the last child, or as the
        /// first child when append is false, then returns the inserted node; exceptions are
        /// rethrown.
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
                return parentNode.PrependChild(childNode);
            }
            catch (Exception ex) { throw ex; }
        }
        /// <summary>
        /// Returns the InnerText of the first XPath match, or "" when nothing matches or the query
        /// throws, e.g. on an invalid expression.
        /// </summary>
        internal static string GetInnerText(XmlDocument xmldoc, string xpath)
        {
            string res = "";
            try
            {
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return "";
                }
                res = n.InnerText;
            }
            catch
            {

            }
            return res;
        }
        /// <summary>
        /// The xpath is evaluated relative to parentNode, so "." means the node itself.
        /// </summary>
        internal static string GetInnerText(XmlNode parentNode, string xpath)
        {
            string res = "";
            try
            {
                XmlNode n = parentNode.SelectSingleNode(xpath);
                if (n == null)
                {
                    return "";
                }
                res = n.InnerText;
            }
            catch
            {

            }
            return res;
        }
        /// <summary>
        /// Replaces all children of the first match with a single text node; when nothing matches
        /// or the query fails, nothing is written.
        /// </summary>
        internal static void SetInnerText(XmlDocument xmldoc, string xpath, string text)
        {
            try
            {
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                n.InnerText = text;
            }
            catch
            {

            }
        }
        /// <summary>
        /// The xpath is relative to parentNode, and a path that matches nothing writes nothing.
        /// </summary>
        internal static void SetInnerText(XmlNode parentNode, string xpath, string text)
        {
            try
            {
                XmlNode n = parentNode.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                n.InnerText = text;
            }
            catch
            {

            }
        }
        /// <summary>
        /// Sets text directly on the given node; a null node is ignored because the exception is
        /// caught.
        /// </summary>
        internal static void SetInnerText(XmlNode parentNode, string text)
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
        /// Results come back through a ref parameter, so on a missing document, node or attribute,
        /// or any exception, attributeValue keeps whatever the caller passed in, and that value
        /// acts as the default.
        /// </summary>
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, string attributeName, ref string attributeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                attributeValue = n.Attributes[attributeName].Value;
            }
            catch
            {

            }
        }
        /// <summary>
        /// Reads the first match's full InnerText, which includes the text of all its descendants.
        /// </summary>
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref string nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                nodeValue = n.InnerText;
            }
            catch
            {

            }

        }
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref int nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                // Non-integer text makes int.Parse throw, which is swallowed and leaves nodeValue
                // as it was passed in.
                nodeValue = int.Parse(n.InnerText);
            }
            catch
            {

            }
        }
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref double nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                // double.Parse uses the current culture, so the text must use this machine's
                // decimal separator.
                nodeValue = double.Parse(n.InnerText);
            }
            catch
            {

            }
        }
        internal static void GetNodeValue(XmlDocument xmldoc, string xpath, ref bool nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                // Boolean.Parse accepts only true or false in any letter case with surrounding
                // whitespace, so 1 or yes leaves nodeValue unchanged.
                nodeValue = Boolean.Parse(n.InnerText);
            }
            catch
            {

            }
        }
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, string nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                n.InnerText = nodeValue;
            }
            catch
            {

            }
        }
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, int nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                n.InnerText = nodeValue.ToString();
            }
            catch
            {

            }
        }
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, double nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                // ToString uses the current culture, matching the double.Parse in GetNodeValue on
                // the same machine.
                n.InnerText = nodeValue.ToString();
            }
            catch
            {

            }
        }
        internal static void SetNodeValue(XmlDocument xmldoc, string xpath, bool nodeValue)
        {
            try
            {
                if (xmldoc == null)
                {
                    return;
                }
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                // Writes True or False, which Boolean.Parse reads back whatever the letter case.
                n.InnerText = nodeValue.ToString();
            }
            catch
            {

            }
        }
        /// <summary>
        /// A missing node, a missing attribute or text other than true or false all give
        /// default_value, because GetAttributeValue then returns "" or unparsable text and
        /// bool.Parse throws.
        /// </summary>
        internal static bool GetAttributeValueAsBool(XmlNode parentNode, string attribute_name, bool default_value)
        {
            bool res = default_value;
            try
            {
                string s = XmlHelper.GetAttributeValue(parentNode, attribute_name);
                res = bool.Parse(s);
            }
            catch
            {

            }
            return res;
        }
        internal static bool GetAttributeValueAsBool(XmlDocument xmldoc, string xpath, string attribute_name, bool default_value)
        {
            bool res = default_value;
            try
            {
                string s = XmlHelper.GetAttributeValue(xmldoc, xpath, attribute_name);
                res = bool.Parse(s);
            }
            catch
            {

            }
            return res;
        }
        /// <summary>
        /// Absent or unparsable values likewise give default_value, and parsing uses the current
        /// culture.
        /// </summary>
        internal static double GetAttributeValueAsDouble(XmlDocument doc, string xpath, string attribute_name, double default_value)
        {
            double res = default_value;
            try
            {
                string s = XmlHelper.GetAttributeValue(doc, xpath, attribute_name);
                res = double.Parse(s);
            }
            catch
            {

            }
            return res;
        }
        /// <summary>
        /// "." selects parentNode itself, so this reads an attribute directly on that node.
        /// </summary>
        internal static string GetAttributeValue(XmlNode parentNode, string attribute_name)
        {
            return XmlHelper.GetAttributeValue(parentNode, ".", attribute_name);
        }
        /// <summary>
        /// Returns "" for a missing node or attribute, which cannot be told apart from an attribute
        /// whose value is empty.
        /// </summary>
        internal static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name)
        {
            string ret = "";
            try
            {
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return "";
                }
                XmlAttribute a = null;
                a = n.Attributes[attribute_name];
                if (a == null)
                {
                    return "";
                }
                ret = a.Value;
            }
            catch
            {

            }
            return ret;
        }
        internal static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name)
        {
            string ret = "";
            try
            {
                XmlNode n = null;
                n = parentNode.SelectSingleNode(xpath);
                if (n == null)
                {
                    return "";
                }
                XmlAttribute a = null;
                a = n.Attributes[attribute_name];
                if (a == null)
                {
                    return "";
                }
                ret = a.Value;
            }
            catch
            {

            }
            return ret;
        }
        internal static void SetAttributeValue(XmlNode parentNode, string attribute_name, string attribute_value)
        {
            SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
        }
        /// <summary>
        /// Only overwrites an attribute that already exists; if the node or attribute is missing,
        /// nothing is written and no error is reported, so AppendAttribute is needed to add one.
        /// </summary>
        internal static void SetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value)
        {
            try
            {
                XmlNode n = null;
                n = xmldoc.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                XmlAttribute a = null;
                a = n.Attributes[attribute_name];
                if (a == null)
                {
                    return;
                }
                a.Value = attribute_value;
            }
            catch
            {

            }
        }
        internal static void SetAttributeValue(XmlNode parentNode, string xpath, string attribute_name, string attribute_value)
        {
            try
            {
                XmlNode n = null;
                n = parentNode.SelectSingleNode(xpath);
                if (n == null)
                {
                    return;
                }
                XmlAttribute a = null;
                a = n.Attributes[attribute_name];
                if (a == null)
                {
                    return;
                }
                a.Value = attribute_value;
            }
            catch
            {

            }
        }

    }
}
