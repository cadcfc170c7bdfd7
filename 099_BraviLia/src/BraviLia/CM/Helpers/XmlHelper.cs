using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;


namespace BraviLia.CM.Helpers
{
	/// <summary>
	/// Contains the common 'XML' functions.
	/// </summary>
	internal class XmlHelper
	{
		internal XmlHelper()
		{
		}



		/// <summary>
		/// Serializes the object
		/// </summary>
		/// <returns></returns>
		internal static XmlDocument Serialize(object input_object, System.Type object_type)
		{
			// Any failure in serializing or re-parsing makes this return null instead of throwing,
			// so callers must check the result.
			XmlDocument return_doc = new XmlDocument();
			StringWriter swriter = new StringWriter();

			try
			{
				XmlSerializer xs = new XmlSerializer(object_type);
				xs.Serialize(swriter, input_object);
				return_doc.LoadXml(swriter.ToString());

			}
			catch
			{
				return_doc = null;
			}
			try
			{
				// The writer is closed in its own try so that a failure here cannot replace the
				// document already built.
				swriter.Close();
			}
			catch
			{ }
			return return_doc;
		}



		/// <summary>
		/// Returns null when the document cannot be read as object_type. A null xmldoc also ends in
		/// null, because the failure is swallowed.
		/// </summary>
		internal static object Deserialize(XmlDocument xmldoc, System.Type object_type)
		{
			object return_value = null;
			System.IO.StringReader read = null;

			try
			{
				XmlSerializer ser = new XmlSerializer(object_type);
				read = new System.IO.StringReader(xmldoc.OuterXml);
				return_value = ser.Deserialize(read);
			}
			catch
			{
				return_value = null;
			}
			try
			{
				// If the first try failed before the reader was created, read is still null here,
				// and the empty catch absorbs that case.
				read.Close();
			}
			catch
			{ }
			return return_value;

		}

		/// <summary>
		/// A missing file, malformed XML and a type mismatch all give the same null result.
		/// </summary>
		internal static object Deserialize(string fullpath, System.Type object_type)
		{
			try
			{
				XmlDocument xmldoc = new XmlDocument();
				xmldoc.Load(fullpath);
				return Deserialize(xmldoc, object_type);
			}
			catch
			{ }

			return null;

		}

		/// <summary>
		/// Compares two xml documents that it has the same node structure.
		/// </summary>
		/// <param name="xmldoc"></param>
		/// <param name="xml"></param>
		/// <returns></returns>
		internal static bool ValidateDocument(XmlDocument xmldoc, string xml)
		{
			// A null document counts as not matching, but a malformed template throws instead of
			// returning false.
			if (xmldoc == null)
			{
				return false;
			}
			XmlDocument test_doc = new XmlDocument();
			try
			{
				test_doc.LoadXml(xml);
			}
			catch (Exception e)
			{
				throw new Exception("Invalid Template Xml: " + e.Message);
			}

			// Starting from an empty path makes the first XPath absolute, for example "/Root".
			return ValidateDocument_ProcessNode(xmldoc, "", test_doc.DocumentElement);
		}


		private static bool ValidateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node)
		{
			// The XPath is built from element names only, so repeated siblings in the template all
			// check against the first match. With <A><B/><B x="1"/></A>, both B elements test
			// "/A/B".
			test_xpath = test_xpath + "/" + test_node.Name;

			XmlNode node = xmldoc.SelectSingleNode(test_xpath);
			if (node == null)
			{
				return false;
			}
			// Only the presence of each template attribute is required. Values are not compared,
			// and extra attributes in the document are allowed.
			foreach (XmlAttribute attr in test_node.Attributes)
			{
				if (node.Attributes[attr.Name] == null)
				{
					// xsl does not handle result attributes that are not in the original document
					return false;
				}
			}
			// Only element children are followed. Text, comments and other node types in the
			// template are ignored.
			foreach (XmlNode ch in test_node.ChildNodes)
			{
				switch (ch.NodeType)
				{
					case XmlNodeType.Element:
						if (ValidateDocument_ProcessNode(xmldoc, test_xpath, ch) == false)
						{
							return false;
						}
						break;
				}
			}
			return true;
		}

		#region Coresight Helper

		/// <summary>
		/// Compares two xml documents that it has the same node structure.
		/// </summary>
		/// <param name="xmldoc"></param>
		/// <param name="xml"></param>
		/// <returns></returns>
		internal static bool UpdateDocument(XmlDocument xmldoc, string xml)
		{
			// This runs the same structural check as ValidateDocument and leaves xmldoc unchanged.
			if (xmldoc == null)
			{
				return false;
			}
			XmlDocument test_doc = new XmlDocument();
			try
			{
				test_doc.LoadXml(xml);
			}
			catch (Exception e)
			{
				throw new Exception("Invalid Template Xml: " + e.Message);
			}

			return UpdateDocument_ProcessNode(xmldoc, "", test_doc.DocumentElement);
		}

		private static bool UpdateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node)
		{
			test_xpath = test_xpath + "/" + test_node.Name;

			XmlNode node = xmldoc.SelectSingleNode(test_xpath);
			if (node == null)
			{
				return false;
			}
			foreach (XmlAttribute attr in test_node.Attributes)
			{
				if (node.Attributes[attr.Name] == null)
				{
					// xsl does not handle result attributes that are not in the original document
					return false;
				}
			}
			foreach (XmlNode ch in test_node.ChildNodes)
			{
				switch (ch.NodeType)
				{
					case XmlNodeType.Element:
						if (UpdateDocument_ProcessNode(xmldoc, test_xpath, ch) == false)
						{
							return false;
						}
						break;
				}
			}
			return true;
		}

		#endregion


		/// <summary>
		/// replaces symbols, that are otherwise allowed in XML that are interperted as xml
		/// </summary>
		/// <param name="xml"></param>
		/// <returns></returns>
		internal static string CleanXml(string xml)
		{
			XmlDocument xmldoc = new XmlDocument();
			xmldoc.LoadXml("<Root></Root>");
			XmlNode node = xmldoc.SelectSingleNode("//Root");
			// Assigning InnerText escapes markup characters, and InnerXml returns the escaped
			// form. For example, "a<b & c" becomes "a&lt;b &amp; c".
			node.InnerText = xml;
			return node.InnerXml;
		}

		/// <summary>
		/// Creates a generic combox xml string based on the items of parentNode.
		/// The attrName and nodeName provided are searched for within the parentNode's child nodes.
		/// While using the current selected item in the combo box.
		/// </summary>
		/// <param name="parentNode"></param>
		/// <param name="?"></param>
		/// <returns></returns>
		internal static string GetComboBoxXml(XmlNode parentNode, string attrName, string nodeName)
		{
			string comboBoxXml = string.Empty;
			// The parent must carry a "selected" attribute. Every child node must have a nodeName
			// element and an attrName attribute, otherwise this throws. Values are escaped for
			// attributes, giving for example <ComboBox selected="2"><Item displaytext="Stop"
			// value="1"/></ComboBox>.
			comboBoxXml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";
			foreach (XmlNode child in parentNode)
			{
				comboBoxXml += "<Item displaytext=\"";
				comboBoxXml += System.Security.SecurityElement.Escape(child[nodeName].InnerText) + "\" value=\"";
				comboBoxXml += System.Security.SecurityElement.Escape(child.Attributes[attrName].InnerText) + "\"/>";
			}

			comboBoxXml += "</ComboBox>";

			return comboBoxXml;
		}

		/// <summary>
		/// Appends an attribute to a node.
		/// </summary>
		/// <param name="parentNode"></param>
		/// <param name="?"></param>
		/// <returns></returns>
		internal static XmlAttribute AppendAttribute(XmlNode node, string attribute_name, string attribute_value)
		{
			try
			{
				// node must be an element inside a document. Appending an attribute whose name
				// already exists replaces the existing one. Any failure is rethrown without its
				// original message.
				XmlAttribute new_child = node.OwnerDocument.CreateAttribute(attribute_name);
				if (new_child != null)
				{
					new_child.Value = attribute_value;
					new_child = node.Attributes.Append(new_child);
					return new_child;
				}
			}
			catch
			{
				throw new Exception("Unable to append attribute");
			}
			return null;

		}

		/// <summary>
		/// Copies node and all of it's child nodes. And attributes are copied to 
		/// existing attributes specified by the sourceNode.
		/// 
		/// Application: distribute xml between documents based on the structure of 
		/// an xml document. This function is important because certain implementation
		/// of. Net functions do not allow attributes to be created outside of the current
		/// state of the destination node.
		/// </summary>
		/// <param name="sourceNode"></param>
		/// <param name="destinationNode"></param>
		/// <returns></returns>
		internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode)
		{
			return CopyNode(sourceNode, destinationNode, true);
		}

		/// <summary>
		/// Copies node and all of it's child nodes. 
		/// If CopyAttributes is <b>true</b>, attributes are copied to 
		/// existing attributes specified by the sourceNode.
		/// If CopyAttributes is <b>false</b> attributes are not copied.
		/// 
		/// Application: distribute xml between documents based on the structure of 
		/// an xml document. This function is important because certain implementation
		/// of. Net functions do not allow attributes to be created outside of the current
		/// state of the destination node.
		/// </summary>
		/// <param name="sourceNode"></param>
		/// <param name="destinationNode"></param>
		/// <returns></returns>
		internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode, bool copyAttributes)
		{
			XmlNode new_node = null;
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
				// The element is created by local name in the destination's document, so the
				// source prefix and namespace are dropped.
				string node_name = sourceNode.LocalName;
				// The new element is appended before its content is set. If a later step fails, it
				// is still returned, attached and possibly empty.
				new_node = CreateChildNode(destinationNode, node_name);
				if (new_node == null)
				{
					return null;
				}

				// Re-parsing InnerXml inside the destination document moves the children across
				// documents without importing nodes. Undeclared prefixes make this fail silently.
				new_node.InnerXml = sourceNode.InnerXml;
				if (copyAttributes)
				{
					CopyAttributes(sourceNode, new_node);

				}
			}
			catch
			{ }

			return new_node;
		}

		/// <summary>
		/// copies the attribute values of the source node to the destination nodes attributes.
		/// </summary>
		/// <param name="sourceNode"></param>
		/// <param name="destinationNode"></param>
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

			// Each attribute is attempted separately, so one failure does not stop the rest.
			// Attributes are matched by local name.
			foreach (XmlAttribute attr in sourceNode.Attributes)
			{
				try
				{
					AppendAttribute(destinationNode, attr.LocalName, attr.Value);
				}
				catch
				{
				}

			}

			// The second pass sets each value by name on the destination, whatever the first pass
			// did.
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
		/// Appends the sources node inner xml to the destination node's inner xml.
		/// </summary>
		/// <param name="destinationNode"></param>
		/// <param name="sourceNode"></param>
		internal static void CopyChildNodes(XmlNode destinationNode, XmlNode sourceNode)
		{
			// Re-assigning InnerXml rebuilds all existing children as new nodes. References held
			// to the old children become detached.
			string innerText = destinationNode.InnerXml;
			string newChildText = sourceNode.InnerXml;

			innerText += newChildText;
			destinationNode.InnerXml = innerText;

		}

		/// <summary>
		/// Creates a new child node of the parent node.
		/// </summary>
		/// <param name="parentNode"></param>
		/// <param name="childNodeName"></param>
		/// <returns></returns>
		internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName)
		{
			return CreateChildNode(parentNode, childNodeName, true);
		}

		internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName)
		{
			return CreateChildNode(xmldoc, childNodeName, true);

		}

		internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName, bool append)
		{
			// An empty document has no root, so null is returned and no root is created.
			XmlNode parent = xmldoc.DocumentElement;
			if (parent == null)
			{
				return null;
			}
			return CreateChildNode(parent, childNodeName, append);
		}


		internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName, bool append)
		{
			try
			{
				// The element is created through OwnerDocument so that it belongs to the parent's
				// document. Passing an XmlDocument as parentNode fails here, and the XmlDocument
				// overload exists for that case. An invalid name throws.
				XmlNode new_child = parentNode.OwnerDocument.CreateElement(childNodeName);
				if (append)
				{
					return parentNode.AppendChild(new_child);
				}
				else
				{
					return parentNode.PrependChild(new_child);
				}
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Gets the inner text of the specified node.
		/// </summary>
		/// <param name="xmldoc"></param>
		/// <param name="xpath"></param>
		/// <returns></returns>
		internal static string GetInnerText(XmlDocument xmldoc, string xpath)
		{
			// A missing node, an invalid XPath and an empty node all return an empty string.
			string inner_text = string.Empty;
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null)
				{
					return string.Empty;
				}
				inner_text = node.InnerText;
			}
			catch
			{ }
			return inner_text;
		}


		internal static string GetInnerText(XmlNode parentNode, string xpath)
		{
			string inner_text = string.Empty;
			try
			{
				XmlNode node = parentNode.SelectSingleNode(xpath);

				if (node == null)
				{
					return string.Empty;
				}

				inner_text = node.InnerText;
			}
			catch
			{ }
			return inner_text;
		}
		/// <summary>
		/// Sets the inner Text of a node using an xpath.
		/// The xpath cannot be "."
		/// </summary>
		/// <param name="xmldoc"></param>
		/// <param name="xpath"></param>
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
				// Setting InnerText replaces all children of the node with a single text node. A
				// missing node leaves the document unchanged.
				node.InnerText = text;
			}
			catch
			{ }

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
			catch
			{}
		}


		internal static void SetInnerText(XmlNode parentNode, string text)
		{
			try
			{
				parentNode.InnerText = text;
			}
			catch
			{ }

		}

		/// <summary>
		/// Gets the specified attributes Bool value.
		/// </summary>
		/// <param name="parentNode"></param>
		/// <param name="xpath"></param>
		/// <param name="attribute_name"></param>
		/// <returns></returns>
		internal static bool GetAttributeBoolValue(XmlNode parentNode, string attribute_name, bool default_value)
		{
			bool return_value = default_value;
			try
			{
				// bool.Parse accepts "true" or "False" in any case. "1", "yes" and a missing
				// attribute (an empty string) give default_value.
				return_value = bool.Parse(GetAttributeValue(parentNode, attribute_name));
				
			}
			catch
			{ }
			return return_value;
		}

		/// <summary>
		/// Gets the specified attributes Double value from xml.
		/// </summary>
		/// <param name="parentNode"></param>
		/// <param name="xpath"></param>
		/// <param name="attribute_name"></param>
		/// <returns></returns>
		internal static double GetAttributeValueAsDouble(XmlDocument doc, string xpath, string attribute_name, double default_value)
		{
			double value = default_value;
			try
			{
				// double.Parse uses the current culture, so the expected decimal separator follows
				// the user's locale. An unparsable or missing value gives default_value.
				value = double.Parse(GetAttributeValue(doc, xpath, attribute_name));
			}
			catch
			{ }
			return value;
		}


		/// <summary>
		/// Gets the value of an atrribute.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="attribute_name"></param>
		/// <returns></returns>
		internal static string GetAttributeValue(XmlNode parentNode, string attribute_name)
		{
			// "." selects parentNode itself.
			return GetAttributeValue(parentNode, ".", attribute_name);
		}

		internal static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name)
		{
			string value = "";
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null)
				{
					return string.Empty;
				}
				XmlAttribute attr = null;
				// Non-element nodes have null Attributes. The resulting exception is caught and
				// gives an empty string, the same as a missing attribute.
				attr = node.Attributes[attribute_name];
				if (attr == null)
				{
					return string.Empty;
				}
				value = attr.Value;
			}
			catch
			{ }
			return value;
		}

		internal static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name)
		{
			string value = string.Empty;
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode(xpath);
				if (node == null)
				{
					return string.Empty;
				}
				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null)
				{
					return string.Empty;
				}
				value = attr.Value;
			}
			catch
			{ }
			return value;
		}





		/// <summary>
		/// Sets the value of an atrribute from the specified node with the specified value.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="attribute_name"></param>
		/// <returns></returns>
		internal static void SetAttributeValue(XmlNode parentNode, string attribute_name, string attribute_value)
		{
			SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
		}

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
				XmlAttribute attr = null;
				// Attributes are never created here, and a missing one is left missing.
				// AppendAttribute adds new attributes.
				attr = node.Attributes[attribute_name];
				if (attr == null)
				{
					return;
				}

				//exists set value.
				attr.Value = attribute_value;
			}
			catch
			{ }
		}

		/// <summary>
		/// Sets the value of an attribute using an xml path.
		/// If the specified attribute does not exist nothing is changed.
		/// xml path must resolve to a single node or xml element.
		/// </summary>
		/// <param name="parentNode"></param>
		/// <param name="xpath"></param>
		/// <param name="attribute_name"></param>
		/// <param name="attribute_value"></param>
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
				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null)
				{
					return;
				}

				//exists set value.
				attr.Value = attribute_value;
			}
			catch
			{ }
		}
	}
}
