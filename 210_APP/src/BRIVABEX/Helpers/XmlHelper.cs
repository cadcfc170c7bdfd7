using System;
using System.IO;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Xml.Serialization;

namespace BRIVABEX.Helpers
{
	internal class XmlHelper
	{
		internal XmlHelper()
		{}

		/// <summary>
		/// Any serialization failure returns null rather than throwing, so callers must null-check
		/// the result.
		/// </summary>
		internal static XmlDocument Serialize (object input_object, Type object_type)
		{
			XmlDocument xmldoc = new XmlDocument();
			StringWriter text_writer = new StringWriter();
			try
			{
				XmlSerializer xmlserializer = new XmlSerializer (object_type);
				xmlserializer.Serialize (text_writer, input_object);
				xmldoc.LoadXml (text_writer.ToString());
			}
			catch
			{
				xmldoc = null;
			}

			try
			{
				text_writer.Close();
			}
			catch
			{}

			return xmldoc;
		}

		/// <summary>
		/// On failure this returns null. A null xmldoc also leads to null, because the exception is
		/// caught and the null reader's Close is swallowed.
		/// </summary>
		internal static object Deserialize (XmlDocument xmldoc, Type object_type)
		{
			object return_object = null;
			StringReader string_reader = null;
			try
			{
				XmlSerializer xmlserializer = new XmlSerializer (object_type);
				string_reader = new StringReader (xmldoc.OuterXml);
				return_object = xmlserializer.Deserialize (string_reader);
			}
			catch
			{
				return_object = null;
			}

			try
			{
				string_reader.Close();
			}
			catch
			{}

			return return_object;
		}

		internal static object Deserialize (string fullpath, Type object_type)
		{
			try
			{
				XmlDocument xmldoc = new XmlDocument();
				// With a null resolver, external DTDs and entities are not fetched while loading.
				xmldoc.XmlResolver = null;
				xmldoc.Load (fullpath);
				return Deserialize (xmldoc, object_type);
			}
			catch
			{}

			return null;
		}
		/*--------------------------------------------------------------------
		| ValidateDocument
		|
		| compares the xml of two documents and returns true if
		| all attributes and node-names are present in the xmldoc
		---------------------------------------------------------------------*/
		internal static bool ValidateDocument (XmlDocument xmldoc, string xml)
		{
			if (xmldoc == null) return false;

			// Create an Xml Document for the xml string
			XmlDocument test_xmldoc = new XmlDocument ();
			try
			{
				test_xmldoc.LoadXml (xml);
			}
			catch (Exception ex)
			{
				throw new Exception ("Invalid Template Xml: " + ex.Message);
			}

			return ValidateDocument_ProcessNode (xmldoc, "", test_xmldoc.DocumentElement);
		}

		/// <summary>
		/// The XPath is built from element names only, for example /Root/Child/Leaf. It therefore
		/// matches the first node with each name, not the sibling at the same position. Attributes
		/// are checked only for presence, never for value.
		/// </summary>
		private static bool ValidateDocument_ProcessNode (XmlDocument xmldoc, string test_xpath, XmlNode test_node)
		{
			test_xpath += "/" + test_node.Name;
			XmlNode node = xmldoc.SelectSingleNode (test_xpath);
			if (node == null) return false;

			// check the attributes
			foreach (XmlAttribute test_attr in test_node.Attributes)
			{
				XmlAttribute attr = node.Attributes[test_attr.Name];
				if (attr == null)
				{
					return false;
				}
			}

			// check for child elements
			foreach (XmlNode child in test_node.ChildNodes)
			{
				if (child.NodeType == XmlNodeType.Element)
				{
					bool result = ValidateDocument_ProcessNode (xmldoc, test_xpath, child);
					if (result == false) return false;
				}
			}
			return true;
		}

		/*--------------------------------------------------------------------
		| CleanXml
		---------------------------------------------------------------------*/
		internal static string CleanXml (string xml)
		{
			// Assigning InnerText and reading InnerXml escapes markup. For example, "a<b&c"
			// becomes "a&lt;b&amp;c".
			XmlDocument xmldoc = new XmlDocument();
			xmldoc.LoadXml ("<Root></Root>");

			XmlNode node = xmldoc.SelectSingleNode ("//Root");
			node.InnerText = xml;
			return node.InnerXml;
		}


		/*--------------------------------------------------------------------
		| GetComboBoxXml
		| builds the combo-box xml from a source node
		---------------------------------------------------------------------*/
		internal static string GetComboBoxXml (XmlNode parentNode, string attrName, string nodeName)
		{
			string cmbXml = "";

			// The parent must have a "selected" attribute. Every child must have the nodeName
			// element and the attrName attribute, or a NullReferenceException is thrown. Values
			// are escaped.
			cmbXml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";

			foreach (XmlNode node in parentNode)
			{
				cmbXml = cmbXml + "<Item displaytext=\"";
				cmbXml = cmbXml + System.Security.SecurityElement.Escape(node[nodeName].InnerText) + "\" value=\"";
				cmbXml = cmbXml + System.Security.SecurityElement.Escape(node.Attributes[attrName].InnerText) + "\"/>";
			}

			cmbXml = cmbXml + "</ComboBox>";

			return cmbXml;
		} // end of GetComboBoxXml() -----------------------------------------
 

		/*--------------------------------------------------------------------
		| AppendAttribute
		---------------------------------------------------------------------*/
		internal static XmlAttribute AppendAttribute (XmlNode node, string attribute_name, string attribute_value)
		{
			try
			{
				XmlAttribute attr = node.OwnerDocument.CreateAttribute (attribute_name);
				if (attr!= null) 
				{
					attr.Value = attribute_value;
					// Attributes.Append replaces an existing attribute with the same name.
					attr = node.Attributes.Append (attr);
					return attr; // end of successful try
				}
			}
			catch
			{
				// Every failure is rethrown as a generic message, and the inner cause is lost.
				throw new Exception ("Unable to append attribute");
			}
			return null;
		}


		/*--------------------------------------------------------------------
		| CopyNode
		|
		| Copy a node from a source document to a desitnation document
		---------------------------------------------------------------------*/
		internal static XmlNode CopyNode (XmlNode sourceNode, XmlNode destinationNode)
		{
			return CopyNode (sourceNode, destinationNode, true);
		} // END of CopyNode() -----------------------------------------------

		/*--------------------------------------------------------------------
		| CopyNode (overloaded with copyAttributes bool specifier)
		|
		| Copy a node from a source document to a destination document
		---------------------------------------------------------------------*/
		internal static XmlNode CopyNode (XmlNode sourceNode, XmlNode destinationNode, bool copyAttributes)
		{
			XmlNode newNode = null;

			try
			{
				if (sourceNode == null) return null;
				if (destinationNode == null) return null;

				// Get the Node name for the
				string sourceNodeName = sourceNode.LocalName;

				// Create the Node in the Destination Document
				newNode = CreateChildNode (destinationNode, sourceNodeName);
				// The copied node always takes only the local name, so a source prefix or
				// namespace is dropped.
				if (newNode == null) return null;

				// SET the value on the child node in the destinationNode
				newNode.InnerXml = sourceNode.InnerXml;

				// Copy the Attributes for the Node
				if (copyAttributes)
					CopyAttributes (sourceNode, newNode);
			}
			catch {}

			return newNode;
		} // END of CopyNode() -----------------------------------------------


		/*--------------------------------------------------------------------
		| CopyAttributes
		|
		| Copy the attributes from a source document to a destination document
		---------------------------------------------------------------------*/
		internal static void CopyAttributes (XmlNode sourceNode, XmlNode destinationNode)
		{
			if (sourceNode == null) return;
			if (sourceNode.Attributes == null) return;
			if (sourceNode.Attributes.Count <= 0) return;
			if (destinationNode == null) return;

			// Clone the Attributes to the destinationNode
			foreach (XmlAttribute attr in sourceNode.Attributes)
			{
				try
				{
					AppendAttribute (destinationNode, attr.LocalName, attr.Value);
				}
				catch {}
			}

			// The second pass sets the values again, covering attributes whose append above failed
			// but which already existed on the destination.
			foreach (XmlAttribute attr in sourceNode.Attributes)
			{
				try
				{
					destinationNode.Attributes[attr.LocalName].Value = attr.Value;
				}
				catch {}
			}
		} // END of CopyAttributes() -----------------------------------------

		/*--------------------------------------------------------------------
		| CopyChildNodes
		|
		| Copy the Fiels from source to destination document
		---------------------------------------------------------------------*/
		internal static void CopyChildNodes (XmlNode destinationNode, XmlNode sourceNode)
		{
			string xml = destinationNode.InnerXml;
			string new_xml = sourceNode.InnerXml;
			xml = xml + new_xml;
			// The result is source children appended after the existing ones. The whole subtree is
			// reparsed, so existing node references under destinationNode become detached.
			destinationNode.InnerXml = xml;
		} // END of CopyChildNodes -------------------------------------------


		/*--------------------------------------------------------------------
		| CreateChildNode
		|
		| Create a Child node in a parent node
		---------------------------------------------------------------------*/
		internal static XmlNode CreateChildNode (XmlNode parentNode, string childNodeName)
		{
			return CreateChildNode(parentNode, childNodeName, true);
		}

		/*--------------------------------------------------------------------
		| CreateChildNode (overloaded function with append bool)
		---------------------------------------------------------------------*/
		internal static XmlNode CreateChildNode (XmlDocument xmldoc, string childNodeName)
		{
			return CreateChildNode (xmldoc, childNodeName, true);
		}

		/*--------------------------------------------------------------------
		| CreateChildNode (overloaded function with append bool)
		---------------------------------------------------------------------*/
		internal static XmlNode CreateChildNode (XmlDocument xmldoc, string childNodeName, bool append)
		{
			XmlNode root = xmldoc.DocumentElement;
			if (root == null) return null;
			return CreateChildNode (root, childNodeName, append);
		} // END of CreateChildNode () --------------------------------------

		/*--------------------------------------------------------------------
		| CreateChildNode (overloaded function with append bool)
		---------------------------------------------------------------------*/
		internal static XmlNode CreateChildNode (XmlNode parentNode, string childNodeName, bool append)
		{
			try
			{
				// Create a new element node.
				XmlNode childNode = parentNode.OwnerDocument.CreateElement (childNodeName);

				// append the node to end of the parent node's children (append == true)
				if (append)
					return parentNode.AppendChild (childNode);
				else
					return parentNode.PrependChild (childNode);
			}
			catch (Exception ex)
			{
				// `throw ex` resets the stack trace, so it points here. A null parent or an
				// invalid name surfaces from this line.
				throw ex;
			}
		} // END of CreateChildNode() ----------------------------------------


		/*--------------------------------------------------------------------
		| GetInnerText
		---------------------------------------------------------------------*/
		internal static string GetInnerText (XmlDocument xmldoc, string xpath)
		{
			string cstr_empty = "";
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode (xpath);
				if (node == null) return "";
				cstr_empty = node.InnerText;
			}
			catch {}
			return cstr_empty;
		} // END of GetInnerText() -------------------------------------------

		/*--------------------------------------------------------------------
		| GetInnerText
		---------------------------------------------------------------------*/
		internal static string GetInnerText (XmlNode parentNode, string xpath)
		{
			string cstr_empty = "";
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode (xpath);
				if (node == null) return "";
				cstr_empty = node.InnerText;
			}
			catch {}
			return cstr_empty;
		} // END of GetInnerText() -------------------------------------------

		/*--------------------------------------------------------------------
		| SetInnerText
		---------------------------------------------------------------------*/
		internal static void SetInnerText (XmlDocument xmldoc, string xpath, string text)
		{
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode (xpath);
				if (node == null) return;
				node.InnerText = text;
			}
			catch {}
		} // END of SetInnerText() -------------------------------------------

		/*--------------------------------------------------------------------
		| SetInnerText
		|
		| set the inner text of an Xml node
		---------------------------------------------------------------------*/
		internal static void SetInnerText (XmlNode parentNode, string xpath, string text)
		{
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode (xpath);
				if (node == null) return;
				node.InnerText = text;
			}
			catch {}
		} // END of SetInnerText() -------------------------------------------

		/*--------------------------------------------------------------------
		| SetInnerText
		---------------------------------------------------------------------*/
		internal static void SetInnerText (XmlNode node, string text)
		{
			try
			{
				node.InnerText = text;
			}
			catch {}
		} // END of SetInnerText() -------------------------------------------

		/*--------------------------------------------------------------------
		| GetAttributeValue (overloaded with the node param)
		---------------------------------------------------------------------*/
		internal static string GetAttributeValue (XmlNode parentNode, string attribute_name)
		{
			// "." selects parentNode itself, so this reads the node's own attribute.
			return GetAttributeValue (parentNode, ".", attribute_name);
		}

		/*--------------------------------------------------------------------
		| GetAttributeValue
		|
		| get the value for an Xml Attribute
		---------------------------------------------------------------------*/
		internal static string GetAttributeValue (XmlDocument xmldoc, string xpath, string attribute_name)
		{
			string cstr_empty = "";
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode (xpath);
				if (node == null) return "";

				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null) return "";
				cstr_empty = attr.Value;
			}
			catch {}
			return cstr_empty;
		}
		/*--------------------------------------------------------------------
		| GetAttributeValue
		|
		| get the value for an Xml Attribute
		---------------------------------------------------------------------*/
		internal static string GetAttributeValue (XmlNode parentNode, string xpath, string attribute_name)
		{
			string cstr_empty = "";
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode (xpath);
				if (node == null) return "";

				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null) return "";
				cstr_empty = attr.Value;
			}
			catch {}
			return cstr_empty;
		}

		/*--------------------------------------------------------------------
		| GetAttributeValueAsBool
		|
		| Try to parse an value as a boolean.
		| returns the default_value if the parsing fails.
		---------------------------------------------------------------------*/
		internal static bool GetAttributeValueAsBool (XmlNode parentNode, string attribute_name, bool default_value)
		{
			bool return_value = default_value;
			String attr_value = GetAttributeValue (parentNode, attribute_name);
			attr_value = attr_value.Trim();
			try
			{
				return_value = Boolean.Parse (attr_value);
			}
			catch
			{
				return_value = default_value;
			}
			return return_value;
		} // END of GetAttributeValueAsBool() ---------------------------------
		/*--------------------------------------------------------------------
		| GetAttributeValueAsBool
		|
		| Try to parse an value as a boolean.
		| returns the default_value if the parsing fails.
		---------------------------------------------------------------------*/
		internal static bool GetAttributeValueAsBool (XmlNode parentNode, string xpath, string attribute_name, bool default_value)
		{
			bool return_value = default_value;
			String attr_value = GetAttributeValue (parentNode, xpath, attribute_name);
			attr_value = attr_value.Trim();
			try
			{
				return_value = Boolean.Parse (attr_value);
			}
			catch
			{
				return_value = default_value;
			}
			return return_value;
		} // END of GetAttributeValueAsBool() ---------------------------------

		/*--------------------------------------------------------------------
		| GetAttributeValueAsDouble
		|
		| Try to parse an value as a double.
		| returns the default_value if the parsing fails.
		---------------------------------------------------------------------*/
		internal static double GetAttributeValueAsDouble (XmlNode parentNode, string xpath, string attribute_name, double default_value)
		{
			double return_value = default_value;
			String attr_value = GetAttributeValue (parentNode, xpath, attribute_name);
			attr_value = attr_value.Trim();
			try
			{
				// This parse uses the invariant culture, so "1.5" reads as 1.5 under any current
				// culture.
				return_value = Double.Parse (attr_value, System.Globalization.CultureInfo.InvariantCulture);
			}
			catch
			{
				return_value = default_value;
			}
			return return_value;
		} // END of GetAttributeValueAsDouble() ---------------------------------


		/*--------------------------------------------------------------------
		| SetAttributeValue (overloaded with the node param)
		---------------------------------------------------------------------*/
		internal static void SetAttributeValue (XmlNode parentNode, string attribute_name, string attribute_value)
		{
			SetAttributeValue (parentNode, ".", attribute_name, attribute_value);
		}
		/*--------------------------------------------------------------------
		| SetAttributeValue
		|
		| set the value for an Xml Attribute
		---------------------------------------------------------------------*/
		internal static void SetAttributeValue (XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode node = null;
				node = xmldoc.SelectSingleNode (xpath);
				if (node == null) return;

				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				// A missing attribute is never created here. The call silently does nothing, so
				// use AppendAttribute to add one.
				if (attr == null) return;
				attr.Value = attribute_value;
			}
			catch {}
		}
		/*--------------------------------------------------------------------
		| SetAttributeValue
		|
		| set the value for an Xml Attribute
		---------------------------------------------------------------------*/
		internal static void SetAttributeValue (XmlNode parentNode, string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode node = null;
				node = parentNode.SelectSingleNode (xpath);
				if (node == null) return;

				XmlAttribute attr = null;
				attr = node.Attributes[attribute_name];
				if (attr == null) return;
				attr.Value = attribute_value;
			}
			catch {}
		} // END of SetAttributeValue() ---------------------------------
	} // END of class XmlHelper() ---------------------------------------------
} // END of namespace BRIVABEX.Helpers! -----------------------------------------
