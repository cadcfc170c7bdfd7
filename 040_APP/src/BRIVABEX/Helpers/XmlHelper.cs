/*
 * Wraps System.Xml with XmlSerializer round trips through in-memory strings, XPath-based getters
 * and setters on a document or node, node and attribute copying, and a structural check of a
 * document against a template. When the XPath finds nothing or anything throws, most getters
 * return "" or a caller-supplied default and the setters return silently, so a caller cannot tell
 * a missing node from an empty one. CopyNode builds on CreateChildNode and CopyAttributes, which
 * in turn uses AppendAttribute. The typed attribute getters parse whatever GetAttributeValue
 * returns, so a missing attribute ends as the default.
 */
using System;
using System.Xml;
using System.IO;
using System.Xml.Serialization;
using System.Data.OleDb;
using System.Windows.Forms;

namespace BRIVABEX.Helpers
{
	/// <summary>
	/// Summary description for XmlHelper.
	/// </summary>
	internal partial class XmlHelper
	{
		#region Constructor/Init
		internal XmlHelper()
		{
		}
		#endregion

		#region serialize/deserialize()
		/// <summary>
		/// Serializes into a StringWriter and reparses that text, so the result is a separate
		/// XmlDocument. Any serializer or parse failure returns null rather than throwing.
		/// </summary>
		internal static XmlDocument Serialize(object input_object, Type object_type) 
		{
			XmlDocument ret_doc = new XmlDocument();

			StringWriter output_string = new StringWriter();

			try 
			{
				// Create an instance of the XmlSerializer class;
				// specify the type of object to serialize.
				XmlSerializer serializer = new XmlSerializer(object_type);

				// Serialize the object, and close the TextWriter.
				serializer.Serialize(output_string, input_object);

				ret_doc.LoadXml(output_string.ToString());
     
			}  
			catch 
			{
				ret_doc = null;
			}
			
			try{output_string.Close();}catch{}

			return ret_doc;
		}

		/// <summary>
		/// Reads the document back through its OuterXml string; a null document, a type mismatch or
		/// content that does not fit the type all return null.
		/// </summary>
		internal static object Deserialize(XmlDocument xmldoc, Type object_type)
		{
			object ret_obj = null;
			StringReader input_string = null;

			try 
			{
				// Create an instance of the XmlSerializer class;
				// specify the type of object to be deserialized.
				XmlSerializer serializer = new XmlSerializer(object_type);

				input_string = new StringReader(xmldoc.OuterXml);

				/* Use the Deserialize method to restore the object's state. */

				ret_obj = serializer.Deserialize(input_string);

			}  
			catch 
			{				
				ret_obj = null;
			}
			
			// Close is wrapped because input_string is still null when the failure happened before
			// the reader was made.
			try{input_string.Close();}catch{}

			return ret_obj;
		}

		/// <summary>
		/// Loads from a path with XmlResolver set to null, so external DTDs and entities are not
		/// fetched; a missing or malformed file returns null.
		/// </summary>
		internal static object Deserialize(string fullpath, Type object_type)
		{
			try
			{
				XmlDocument input_xmldoc = new XmlDocument();
				input_xmldoc.XmlResolver = null;
				input_xmldoc.Load(fullpath);
				return Deserialize(input_xmldoc, object_type);
			}
			catch{}

			return null;
		}

		/// <summary>
		/// Checks shape, not values: every element of the template must exist at the same absolute
		/// path in xmldoc and carry each of the template's attribute names. For example, the
		/// template &lt;A x=""&gt;&lt;B/&gt;&lt;/A&gt; requires /A with an x attribute, plus /A/B.
		/// A malformed template throws with its parse message, and a null xmldoc returns false.
		/// </summary>
		internal static bool ValidateDocument(XmlDocument xmldoc, string xml)
		{
			if(xmldoc == null){return false;}

			XmlDocument test_doc = new XmlDocument();
			test_doc.XmlResolver = null;
			try
			{
				test_doc.LoadXml(xml);
			}
			catch(Exception ex)
			{
				throw new Exception("Invalid Template Xml: " + ex.Message);
			}

			XmlNode test_node = test_doc.DocumentElement;

			return ValidateDocument_ProcessNode(xmldoc, "", test_node);
		}

		private static bool ValidateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node)
		{
			// The path grows by one step per nesting level from the root. SelectSingleNode takes
			// the first match, so among same-named siblings only the first one in xmldoc is
			// checked.
			test_xpath = test_xpath + "/" + test_node.Name;
				 
			XmlNode node = xmldoc.SelectSingleNode(test_xpath);
			if(node == null){return false;}

			foreach(XmlAttribute attr in test_node.Attributes)
			{
				XmlAttribute at = node.Attributes[attr.Name];
				if(at == null){return false;}
			}

			foreach(XmlNode childNode in test_node.ChildNodes)
			{
				// Text, comments and other non-element children carry no structure to require.
				if(childNode.NodeType != XmlNodeType.Element){continue;}
				if(ValidateDocument_ProcessNode(xmldoc, test_xpath, childNode) == false)
				{
					return false;
				}
			}

			return true;
		}


		#endregion
		#region CleanXml()
		/// <summary>
		/// Assigning InnerText and reading InnerXml back makes the DOM escape markup, so
		/// "a&lt;b&amp;c" comes out as "a&amp;lt;b&amp;amp;c", ready to embed in XML text.
		/// </summary>
		internal static string CleanXml(string xml)
		{
			XmlDocument eatme = new XmlDocument();
			eatme.LoadXml("<Root></Root>");
			XmlNode root2 = eatme.SelectSingleNode("//Root");
			root2.InnerText = xml;
			return root2.InnerXml;
		}
		#endregion

		/// <summary>
		/// Builds the ComboBox XML by joining strings, escaping each value first. It throws if
		/// parentNode has no "selected" attribute, or if a child is missing nodeName or attrName.
		/// </summary>
		internal static string GetComboBoxXml(XmlNode parentNode, string attrName, string nodeName)
		{
			string xml_shell = "";
			xml_shell = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";

			// Iterating an XmlNode visits every child node, not only elements. For each child,
			// nodeName is looked up as a child element, while attrName is read as an attribute.
			foreach(XmlNode node in parentNode)
			{
				xml_shell = xml_shell + "<Item displaytext=\"";
				xml_shell = xml_shell + System.Security.SecurityElement.Escape(node[nodeName].InnerText) + "\" value=\"";
				xml_shell = xml_shell + System.Security.SecurityElement.Escape(node.Attributes[attrName].InnerText) + "\"/>";
			}
			
			xml_shell += "</ComboBox>";

			return xml_shell;
		}
		#region AppendAttribute()
		/// <summary>
		/// Appending to the attribute collection replaces any existing attribute of the same name,
		/// so this method also updates. Any exception, such as one from a null node, is rethrown
		/// with a generic message. Null is returned only if CreateAttribute gives null.
		/// </summary>
		internal static XmlAttribute AppendAttribute(XmlNode node, string attribute_name, string attribute_value)
		{
			try
			{
				XmlAttribute att = node.OwnerDocument.CreateAttribute(attribute_name);
				if(att != null)
				{
					att.Value = attribute_value;
					att = node.Attributes.Append(att);
					return att;
				}
			}
			catch
			{
				throw new System.Exception("Unable to append attribute");
			}

			return null;
		}
		#endregion
		#region CopyNode() & CopyAttributes()
		internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode)
		{
			return CopyNode(sourceNode, destinationNode, true);
		}
		/// <summary>
		/// Appends a new element named with the source's LocalName, so any prefix is dropped, under
		/// destinationNode. It then copies the children through InnerXml, then the attributes.
		/// Errors are swallowed: a null argument returns null, and if a later step throws, the node
		/// already appended is still returned.
		/// </summary>
		internal static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode, bool copyAttributes)
		{
			XmlNode ret_node = null;
			
			try
			{
				if(sourceNode == null){return null;}
				if(destinationNode == null){return null;}

				string localName = sourceNode.LocalName;

				ret_node = CreateChildNode(destinationNode, localName);
				
				if(ret_node == null){return null;}
				ret_node.InnerXml = sourceNode.InnerXml;

				if(copyAttributes)
				{
					CopyAttributes(sourceNode, ret_node);
				}

			}
			catch{}

			return ret_node;
		}
		/// <summary>
		/// The first pass appends each attribute by local name and catches each failure, so one bad
		/// attribute does not stop the rest. The second pass sets values by name on whatever
		/// attribute now has that name, so an existing same-named attribute still ends with the
		/// source value.
		/// </summary>
		internal static void CopyAttributes(XmlNode sourceNode, XmlNode destinationNode)
		{
			if(sourceNode == null || sourceNode.Attributes == null || sourceNode.Attributes.Count <= 0){return;}
			if(destinationNode == null){return;}

			foreach(XmlAttribute attrib in sourceNode.Attributes)
			{
				try
				{
					AppendAttribute(destinationNode, attrib.LocalName, attrib.Value);
				}
				catch{}
			}
			foreach(XmlAttribute attrib in sourceNode.Attributes)
			{
				try
				{
					destinationNode.Attributes[attrib.LocalName].Value = attrib.Value;
				}
				catch{}
			}
		}
		#endregion
		#region CopyChildNodes()
		/// <summary>
		/// Concatenates the two inner XML strings and reparses them into destinationNode, which
		/// comes first in the argument list. Its existing children are rebuilt as new objects, so
		/// references held to them no longer point into the tree.
		/// </summary>
		internal static void CopyChildNodes(XmlNode destinationNode,  XmlNode sourceNode)
		{
			string o_xml = destinationNode.InnerXml;
			string r_xml = sourceNode.InnerXml;
			o_xml += r_xml;
			destinationNode.InnerXml = o_xml;
		}
		#endregion
		#region CreateChildNode()
		internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName)
		{
			return CreateChildNode(parentNode, childNodeName, true);
		}
		internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName)
		{
			return CreateChildNode(xmldoc, childNodeName, true);
		}
		/// <summary>
		/// An XmlDocument's own OwnerDocument is null, so document callers are routed to the root
		/// element; a document with no root gives null.
		/// </summary>
		internal static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName, bool append)
		{
			XmlNode parentNode = xmldoc.DocumentElement;
			if(parentNode == null){return null;}
			return CreateChildNode(parentNode, childNodeName, append);
		}
		/// <summary>
		/// With append the new node goes after the last child; otherwise it goes before the first.
		/// Exceptions, such as one from an invalid element name, reach the caller.
		/// </summary>
		internal static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName, bool append)
		{
			// appends or prepends a child node with the node name given.
			// Returns newly created node.

			try
			{
				XmlNode newNode = parentNode.OwnerDocument.CreateElement(childNodeName);
				if(append)
				{
					return parentNode.AppendChild(newNode);
				}

				return parentNode.PrependChild(newNode);
			}
			catch(Exception ex)
			{
				throw(ex);
			}
		}
		#endregion
		#region GetInnerText()
		/// <summary>
		/// Returns "" both for a missing node and for a bad XPath, which the catch absorbs.
		/// </summary>
		internal static string GetInnerText(XmlDocument xmldoc, string xpath)
		{
			string text = "";

			try
			{
				XmlNode selectedNode = null;

				selectedNode = xmldoc.SelectSingleNode(xpath);
			
				if(selectedNode == null){return "";}
			
				text = selectedNode.InnerText;
			}
			catch
			{
			}

			return text;
		}
		
		internal static string GetInnerText(XmlNode parentNode, string xpath)
		{
			string text = "";

			try
			{
				XmlNode selectedNode = null;

				selectedNode = parentNode.SelectSingleNode(xpath);
			
				if(selectedNode == null){return "";}
			
				text = selectedNode.InnerText;
			}
			catch{}

			return text;
		}
		#endregion
		#region GetInnerTextAsBool()
		/// <summary>
		/// Uses bool.Parse, so only "true" or "false" in any case count. Unlike
		/// StringHelper.ToBool, "1", "" or a missing node leave the default.
		/// </summary>
		internal static bool GetInnerTextAsBool(XmlDocument xmldoc, string xpath, bool default_value)
		{
			bool ret = default_value;

			try
			{
				XmlNode selectedNode = null;

				selectedNode = xmldoc.SelectSingleNode(xpath);
			
				if(selectedNode != null)
				{
					ret = bool.Parse(selectedNode.InnerText);
				}
			}
			catch
			{
			}

			return ret;
		}
		#endregion
		#region SetInnerText()
		/// <summary>
		/// Setting InnerText replaces all of the node's children with one text node; a missing node
		/// or a bad XPath changes nothing.
		/// </summary>
		internal static void SetInnerText(XmlDocument xmldoc, string xpath, string text)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = xmldoc.SelectSingleNode(xpath);
			
				if(selectedNode == null){return;}
			
				selectedNode.InnerText = text;
			}
			catch
			{
			}
		}

		internal static void SetInnerText(XmlNode parentNode, string xpath, string text)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = parentNode.SelectSingleNode(xpath);
			
				if(selectedNode == null){return;}
			
				selectedNode.InnerText = text;
			}
			catch
			{
			}
		}
		#endregion
		#region SetInnerXml()
		/// <summary>
		/// The xml is parsed into the selected node's children; a bad XPath or malformed xml is
		/// swallowed.
		/// </summary>
		internal static void SetInnerXml(XmlDocument xmldoc, string xpath, string xml)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = xmldoc.SelectSingleNode(xpath);
			
				if(selectedNode == null){return;}
			
				selectedNode.InnerXml = xml;
			}
			catch
			{
			}
		}
		internal static void SetInnerXml(XmlNode parent_node, string xpath, string xml)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = parent_node.SelectSingleNode(xpath);
			
				if(selectedNode == null){return;}
			
				selectedNode.InnerXml = xml;
			}
			catch
			{
			}
		}
		#endregion
		
		#region Get/SetAttributeValues()
		/// <summary>
		/// A missing attribute yields "" from GetAttributeValue, which bool.Parse rejects, so the
		/// default comes back.
		/// </summary>
		internal static bool GetAttributeValueAsBool(XmlNode parentNode, string attribute_name, bool default_value)
		{
			bool ret = default_value;

			try
			{
				ret = bool.Parse(GetAttributeValue(parentNode, attribute_name));
			}
			catch{}

			return ret;
		}
		internal static bool GetAttributeValueAsBool(XmlDocument xmldoc, string xpath, string attribute_name, bool default_value)
		{
			bool ret = default_value;

			try
			{
				ret = bool.Parse(GetAttributeValue(xmldoc, xpath, attribute_name));
			}
			catch{}

			return ret;
		}
		internal static int GetAttributeValueAsInt(XmlNode xmlnode, string attribute_name, int default_value)
		{
			return GetAttributeValueAsInt(xmlnode, ".", attribute_name, default_value);
		}
		/// <summary>
		/// Runs int.Parse on the attribute text: "12" gives 12, while "", "1.5" or "abc" give
		/// default_value.
		/// </summary>
		internal static int GetAttributeValueAsInt(XmlNode xmlnode, string xpath, string attribute_name, int default_value)
		{
			int ret = default_value;

			try
			{
				ret = int.Parse(GetAttributeValue(xmlnode, xpath, attribute_name));
			}
			catch{}

			return ret;
		}
		internal static int GetAttributeValueAsInt(XmlDocument xmldoc, string xpath, string attribute_name, int default_value)
		{
			int ret = default_value;

			try
			{
				ret = int.Parse(GetAttributeValue(xmldoc, xpath, attribute_name));
			}
			catch{}

			return ret;
		}

		/// <summary>
		/// The XPath "." selects parentNode itself.
		/// </summary>
		internal static string GetAttributeValue(XmlNode parentNode, string attribute_name)
		{
			return GetAttributeValue(parentNode, ".", attribute_name);
		}
		/// <summary>
		/// Returns "" when the XPath selects nothing or the attribute is absent. A selected node
		/// with no attribute collection, such as a text node, throws inside and also yields "".
		/// </summary>
		internal static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name)
		{
			string attrib_value = "";

			try
			{
				XmlNode selectedNode = null;

				selectedNode = xmldoc.SelectSingleNode(xpath);

				if(selectedNode == null){return "";}

				XmlAttribute attribute = null;

				attribute = selectedNode.Attributes[attribute_name];

				if(attribute == null){return "";}

				attrib_value = attribute.Value;
			}
			catch
			{
			}

			return attrib_value;
		}
		internal static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name)
		{
			string attrib_value = "";

			try
			{
				XmlNode selectedNode = null;

				selectedNode = parentNode.SelectSingleNode(xpath);

				if(selectedNode == null){return "";}

				XmlAttribute attribute = null;

				attribute = selectedNode.Attributes[attribute_name];

				if(attribute == null){return "";}

				attrib_value = attribute.Value;
			}
			catch{}

			return attrib_value;
		}

		internal static void SetAttributeValue(XmlNode parentNode, string attribute_name, string attribute_value)
		{
			SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
		}
		/// <summary>
		/// Only updates an attribute that already exists and leaves a missing one absent;
		/// ForceAttributeValue creates it instead.
		/// </summary>
		internal static void SetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = xmldoc.SelectSingleNode(xpath);

				if(selectedNode == null){return;}

				XmlAttribute attribute = null;

				attribute = selectedNode.Attributes[attribute_name];
				
				if(attribute == null){return;}

				attribute.Value = attribute_value;
			}
			catch
			{
			}
		}
		internal static void SetAttributeValue(XmlNode parentNode, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = parentNode.SelectSingleNode(xpath);

				if(selectedNode == null){return;}

				XmlAttribute attribute = null;

				attribute = selectedNode.Attributes[attribute_name];
				
				if(attribute == null){return;}

				attribute.Value = attribute_value;
			}
			catch{}
		}

		/// <summary>
		/// Like SetAttributeValue, but creates and appends the attribute when the selected node
		/// lacks it.
		/// </summary>
		internal static void ForceAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = xmldoc.SelectSingleNode(xpath);

				if(selectedNode == null){return;}

				XmlAttribute attribute = null;

				attribute = selectedNode.Attributes[attribute_name];
				if(attribute == null) 
				{
					// not found. create new attribute.
					attribute = selectedNode.OwnerDocument.CreateAttribute(attribute_name);	
					if(attribute == null){return;}

					attribute.Value = attribute_value;
					selectedNode.Attributes.Append(attribute);
					return;
				}
				
				attribute.Value = attribute_value;
			}
			catch
			{
			}
		}
		internal static void ForceAttributeValue(XmlNode parent_node, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode selectedNode = null;

				selectedNode = parent_node.SelectSingleNode(xpath);

				if(selectedNode == null){return;}

				XmlAttribute attribute = null;

				attribute = selectedNode.Attributes[attribute_name];
				if(attribute == null) 
				{
					// not found. create new attribute.
					attribute = selectedNode.OwnerDocument.CreateAttribute(attribute_name);	
					if(attribute == null){return;}

					attribute.Value = attribute_value;
					selectedNode.Attributes.Append(attribute);
					return;
				}
				
				attribute.Value = attribute_value;
			}
			catch
			{
			}
		}

		#endregion
	}
}
