/*
 * Wraps System.Xml and XmlSerializer with small helpers. They convert objects to and from XML,
 * rename and copy elements, and check a document against a template's structure. They also escape
 * text for XML and XPath, and read or write element text and attributes at an XPath. Most helpers
 * catch errors and fall back to null, "" or doing nothing. The setters never create missing
 * elements or attributes, so callers rely on the target already existing, which ValidateDocument
 * can confirm first.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.IO;

namespace BRIVABEX.Helpers
{
	internal class XmlHelper
	{
		internal XmlHelper()
		{
		}


		/// <summary>
		/// Serializes into a string and reparses it into a new document; any failure returns null.
		/// </summary>
		internal static XmlDocument Serialize(object input_object, Type object_type)
		{
			XmlDocument xmldoc = new XmlDocument();
			StringWriter stringWriter = new StringWriter();

			try
			{
				XmlSerializer serializer = new XmlSerializer(object_type);
				serializer.Serialize(stringWriter, input_object);
				xmldoc.LoadXml(stringWriter.ToString());
			}
			catch (Exception exc)
			{
				xmldoc = null;
			}

			try { stringWriter.Close(); }
			catch { }
			return xmldoc;
		}


		/// <summary>
		/// Round-trips through OuterXml; any failure, including a null document, returns null.
		/// </summary>
		internal static object Deserialize(XmlDocument xmldoc, Type object_type)
		{
			object output_object = null;
			StringReader stringReader = null;

			try
			{
				XmlSerializer serializer = new XmlSerializer(object_type);
				stringReader = new StringReader(xmldoc.OuterXml);
				output_object = serializer.Deserialize(stringReader);
			}
			catch (Exception exc)
			{
				output_object = null;
			}

			try { stringReader.Close(); }
			catch { }

			return output_object;
		}


		/// <summary>
		/// Loads with no resolver, so external DTDs and entities are not fetched; any load or
		/// deserialization failure returns null.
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
			catch
			{
			}
			return null;
		}


		/// <summary>
		/// XML nodes cannot be renamed in place, so a new element is created in the same document,
		/// given the old attributes and children, and swapped into the parent. Each attribute is
		/// removed before it is set because an attribute belongs to one element at a time, and
		/// AppendChild moves an existing child. Non-elements return null.
		/// </summary>
		internal static XmlNode RenameNode(XmlNode node, string new_name)
		{
			if (node.NodeType == XmlNodeType.Element)
			{
				XmlElement oldElem = (XmlElement)node;
				//create a new element
				XmlElement newElem = node.OwnerDocument.CreateElement(new_name);

				//copy all the attributes from the old element to the new element, attributes are XmlNodes
				while (oldElem.HasAttributes)
					newElem.SetAttributeNode(oldElem.RemoveAttributeNode(oldElem.Attributes[0]));

				//move the children
				while (oldElem.HasChildNodes)
					newElem.AppendChild(oldElem.FirstChild);

				if (oldElem.ParentNode != null)
					oldElem.ParentNode.ReplaceChild(newElem, oldElem);

			return newElem;
			}
			return null;
		}

		/// <summary>
		/// A null document gives false; a template that does not parse throws.
		/// </summary>
		internal static bool ValidateDocument(XmlDocument xmldoc, string xml)
		{
			if (xmldoc == null) return false;

			XmlDocument xmldoc_reference = new XmlDocument();
			try { xmldoc_reference.LoadXml(xml); }
			catch (Exception exc) { throw new Exception("Invalid Template Xml: " + exc.Message); }
			return ValidateDocument_ProcessNode(xmldoc, "", xmldoc_reference.DocumentElement);
		}

		/// <summary>
		/// Builds the absolute path of element names from the template root down. Each path must
		/// find a node, and that node must carry each of the template's attribute names. Extra
		/// document content is ignored, and for repeated elements only the first match per path is
		/// checked. Only element children of the template are followed.
		/// </summary>
		private static bool ValidateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node)
		{
			test_xpath = test_xpath + "/" + test_node.Name;
			XmlNode query_node = xmldoc.SelectSingleNode(test_xpath);
			if (query_node == null) return false;
			XmlAttribute attr2;
			foreach (XmlAttribute attr1 in test_node.Attributes)
			{
				attr2 = query_node.Attributes[attr1.Name];
				if (attr2 == null) return false;
			}
			bool assertion_passed;
			foreach (XmlNode node1 in test_node.ChildNodes)
			{
				if (node1.NodeType == XmlNodeType.Element)
				{
					assertion_passed = ValidateDocument_ProcessNode(xmldoc, test_xpath, node1);
					if (!assertion_passed)
					{
						return false;
					}
				}
			}
			return true;
		}



		/// <summary>
		/// Assigning the text as InnerText and reading back InnerXml returns it with &amp;, &lt;
		/// and &gt; escaped for element content.
		/// </summary>
		internal static string CleanXml(string xml)
		{
			XmlDocument xmldoc = new XmlDocument();
			xmldoc.LoadXml("<Root></Root>");
			XmlNode node = xmldoc.SelectSingleNode("//Root");
			node.InnerText = xml;
			return node.InnerXml;
		}

		/// <summary>
		/// Returns an XPath string literal. Text without an apostrophe is wrapped in single quotes;
		/// otherwise it is split at each apostrophe and rejoined with concat, so "it's" becomes
		/// concat('','it', "'",'s').
		/// </summary>
		internal static string CleanXpath(string input)
		{
			if (input.Contains("'") == false) return "'" + input + "'";
			string ret;
			string[] strarray = input.Split(new char[] { '\'' });
			ret = "concat(''";
			for (int i = 0; i < strarray.Length; i++)
			{
				ret = ret + ",'" + strarray[i] + "'";
				if (i < (strarray.Length - 1)) ret += ", \"'\"";
			}
			ret += ")";
			return ret;
		}

    
		/// <summary>
		/// Values are escaped for use in attributes; every child of parentNode must have the
		/// nodeName child and the attrName attribute, or this throws.
		/// </summary>
		internal static string GetComboBoxXml(XmlNode parentNode, string attrName, string nodeName)
		{
			string xml = "";
			xml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";
			// Each child becomes one Item: displaytext comes from its nodeName child and value
			// from its attrName attribute.
			foreach (XmlNode node in parentNode)
			{
				xml += "<Item displaytext=\"";
				xml += System.Security.SecurityElement.Escape(node[nodeName].InnerText) + "\" value=\"";
				xml += System.Security.SecurityElement.Escape(node.Attributes[attrName].InnerText) + "\"/>";
			}
			xml += "</ComboBox>";
			return xml;
		}
    
		/// <summary>
		/// Attributes.Append replaces an existing attribute of the same name; any failure is
		/// rethrown as a generic exception.
		/// </summary>
		internal static XmlAttribute AppendAttribute(XmlNode node, string attribute_name, string attribute_value)
		{
			try
			{
				XmlAttribute attr;
				attr = node.OwnerDocument.CreateAttribute(attribute_name);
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

		internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode)
		{
			return CopyNode(sourceNode, destinationNode, true);
		}
		/// <summary>
		/// Adds a child to destinationNode named after the source's local name, copies the source's
		/// inner XML into it, then optionally copies its attributes. Errors are swallowed, so the
		/// returned node may be only partly filled; null is returned when either argument is null.
		/// </summary>
		internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode, bool copyAttributes)
		{
			XmlNode newNode = null;
			try
			{
				if (sourceNode == null) return null;
				if (destinationNode == null) return null;
				string after_name = sourceNode.LocalName;
				//create new node
				newNode = CreateChildNode(destinationNode, after_name);
				if (newNode == null) return null;
				//copy all the child nodes
				newNode.InnerXml = sourceNode.InnerXml;
				//copy all the attributes
				if (copyAttributes == true) CopyAttributes(sourceNode, newNode);
			}
			catch { }
			return newNode;
		}

		/// <summary>
		/// The first pass appends each source attribute by local name, ignoring failures. The
		/// second pass assigns each value to the destination attribute with that name.
		/// </summary>
		internal static void CopyAttributes(XmlNode sourceNode, XmlNode destinationNode)
		{
			if (sourceNode == null || sourceNode.Attributes == null || sourceNode.Attributes.Count <= 0) return;
			if (destinationNode == null) return;

			foreach (XmlAttribute a in sourceNode.Attributes)
			{
				try { AppendAttribute(destinationNode, a.LocalName, a.Value); }
				catch { }
			}

			foreach (XmlAttribute a in sourceNode.Attributes)
			{
				try { destinationNode.Attributes[a.LocalName].Value = a.Value; }
				catch { }
			}
		}


		/// <summary>
		/// Destination comes first. The source's inner XML is appended as text and the combined
		/// string is reparsed, which rebuilds the destination's existing children as new nodes.
		/// </summary>
		internal static void CopyChildNodes(XmlNode destinationNode, XmlNode sourceNode)
		{
			string xml = destinationNode.InnerXml;
			string xml2 = sourceNode.InnerXml;
			xml += xml2;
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
		/// Returns null when the document has no root element; otherwise the child goes under the
		/// root.
		/// </summary>
		internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName, bool append)
		{
			XmlNode docelem = xmldoc.DocumentElement;
			if (docelem == null) return null;
			return CreateChildNode(docelem, childNodeName, append);
		}

		/// <summary>
		/// The element is created in the parent's owning document and added last or first;
		/// exceptions reach the caller.
		/// </summary>
		internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName, bool append)
		{
			try
			{
				XmlNode childNode = parentNode.OwnerDocument.CreateElement(childNodeName);
				if (append) return parentNode.AppendChild(childNode);
				else return parentNode.PrependChild(childNode);
			}
			catch (Exception exc) { throw exc; }
		}
		/// <summary>
		/// Returns the combined text of the first matching node, or "" when nothing matches or the
		/// query fails.
		/// </summary>
		internal static string GetInnerText(XmlDocument xmldoc, string xpath)
		{
			string ret_value = "";
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) return "";
				ret_value = node.InnerText;
			}
			catch { }
			return ret_value;
		}
    
		internal static string GetInnerText(XmlNode parentNode, string xpath)
		{
			string ret_value = "";
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode(xpath);
				if (node == null) return "";
				ret_value = node.InnerText;
			}
			catch { }
			return ret_value;
		}
    

    /// <summary>
    /// Replaces all content of the first matching node with text; a missing node or a failure is
    /// ignored.
    /// </summary>
    internal static void SetInnerText(XmlDocument xmldoc, string xpath, string text)
		{
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) return;
				node.InnerText = text;
			}
			catch { }
		}
    
    internal static void SetInnerText(XmlNode parentNode, string xpath, string text)
		{
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode(xpath);
				if (node == null) return;
				node.InnerText = text;
			}
			catch { }
		}

		/// <summary>
		/// bool.Parse accepts only "true" or "false" in any case, so anything else, including ""
		/// for a missing attribute, yields default_value.
		/// </summary>
		internal static bool GetAttributeBoolValue(XmlNode parentNode, string attribute_name, bool default_value)
		{
			bool attr_boolvalue = default_value;
			try
			{
				string attr_value = GetAttributeValue(parentNode, attribute_name);
				attr_boolvalue = bool.Parse(attr_value);
			}
			catch { }
			return attr_boolvalue;
		}
		/// <summary>
		/// The path "." selects parentNode itself.
		/// </summary>
		internal static string GetAttributeValue(XmlNode parentNode, string attribute_name)
		{
			return GetAttributeValue(parentNode, ".", attribute_name);
		}
    
		internal static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name)
		{
			string ret_value = "";
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) return "";
				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null) return "";
				ret_value = attr.Value;
			}
			catch { }
			return ret_value;
		}
    
		internal static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name)
		{
			string ret_value = "";
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode(xpath);
				if (node == null) return "";
				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null) return "";
				ret_value = attr.Value;
			}
			catch { }
			return ret_value;
		}

		internal static void SetAttributeValue(XmlNode parentNode, string attribute_name, string attribute_value)
		{
			SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
		}
    
		/// <summary>
		/// Only an attribute that already exists is updated; nothing is created.
		/// </summary>
		internal static void SetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) return;
				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null) return;
				attr.Value = attribute_value;
			}
			catch { }
		}
    
		internal static void SetAttributeValue(XmlNode parentNode, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode(xpath);
				if (node == null) return;
				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null) return;
				attr.Value = attribute_value;
			}
			catch { }
		}

	}
}
