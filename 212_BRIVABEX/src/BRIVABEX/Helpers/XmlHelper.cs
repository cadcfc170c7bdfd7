/*
 * Static helpers over the System.Xml DOM for checking a document against a template, escaping
 * text, building combo box markup, creating and copying elements and attributes, and reading or
 * writing inner text and attribute values found by XPath. Most getters and setters catch every
 * exception and return "" or do nothing, so a missing node, a missing attribute, a bad XPath and a
 * null argument all look alike to the caller. Overloads that take only a node pass "." as the
 * XPath, so they act on that node itself. The typed getters call GetAttributeValue and fall back
 * to a caller default when parsing fails. CopyNode creates its copy through CreateChildNode.
 */
using System;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;

namespace BRIVABEX.Helpers {
    /// <summary>
    /// 	
    /// A Collection of Methods used in working with the XML Document Object Models.
    /// </summary>
    public class XmlHelper {    
        /// <summary> Create an instance of a XmlHelper. </summary>
        public XmlHelper() {
        }
        
        /// <summary> 
        /// Validate an <see cref="System.Xml.XmlDocument"/> against an <see cref="string"/> of well-formed xml.
        /// </summary>
        /// <param name="xmldoc">The <see cref="System.Xml.XmlDocument"/> to validate.</param>
        /// <param name="xml">The <see cref="string"/> to validate against the the <see cref="System.Xml.XmlDocument"/>.</param>
        public static bool ValidateDocument(XmlDocument xmldoc, string xml) {
            // A null document returns false before the template string is parsed.
            if (xmldoc == null) {
                return false;
            }

            XmlDocument test_doc = new XmlDocument();
            try {
                test_doc.LoadXml(xml);
            }
            catch (Exception exc) {
                // Only the parser's message is carried over, after a fixed prefix.
                throw new Exception("Invalid Template Xml: " + exc.Message);
            }

            // An empty prefix makes the first path "/RootName", so the walk starts at the document
            // root.
            string test_xpath = "";
            XmlNode test_node = test_doc.DocumentElement;
            return ValidateDocument_ProcessNode(xmldoc, test_xpath, test_node);
        }
        private static bool ValidateDocument_ProcessNode(XmlDocument xmldoc, string test_xpath, XmlNode test_node) {
            // The template is matched by element-name paths only. Example: template <A><B
            // x=""/></A> requires "/A", then "/A/B" with an attribute x. Values and text are never
            // compared, and extra elements or attributes in the document are allowed.
            // SelectSingleNode takes the first match, so with repeated siblings only the first is
            // checked for attributes.
            string xpath = test_xpath + "/" + test_node.Name;
            XmlNode node = xmldoc.SelectSingleNode(xpath);
            if (node == null) {
                return false;
            }

            // Each template attribute only has to exist on the matched node; its value does not
            // matter.
            foreach (XmlAttribute test_attr in test_node.Attributes) {
                XmlAttribute attr = node.Attributes[test_attr.Name];
                if (attr == null) {
                    return false;
                }
            }
            
            foreach (XmlNode test_childNode in test_node.ChildNodes) {
                // Text, comment and other non-element template children are skipped.
                if (test_childNode.NodeType==XmlNodeType.Element) {
				    // Recursion depth equals the template depth, and the first failing branch ends
				    // the whole walk with false.
				    bool valid = ValidateDocument_ProcessNode(xmldoc, xpath, test_childNode);
				    if (valid==false) {
					    return false;
				    }
                }
            }
			
			return true;
        }        
        
        /// <summary>
        /// Clean an <see cref="string"/> of <see cref="System.Xml.XmlNode.InnerXml"/>.
        /// </summary>
        public static string CleanXml(string xml) {
            // Assigning InnerText and reading InnerXml back makes the DOM escape markup
            // characters. Example: "a<b & c" comes back as "a&lt;b &amp; c".
            XmlDocument temp_doc = new XmlDocument();
            temp_doc.LoadXml("<Root></Root>");
            XmlNode node = temp_doc.SelectSingleNode("//Root");
            node.InnerText = xml;
            return node.InnerXml;
        }
        
        /// <summary>
        /// Builds &lt;ComboBox selected="..."&gt; with one &lt;Item displaytext="..."
        /// value="..."/&gt; per child node of parentNode. The display text is the inner text of the
        /// child's element named nodeName, and the value is the child's attrName attribute. A child
        /// lacking either throws a NullReferenceException.
        /// </summary>
        public static string GetComboBoxXml(XmlNode parentNode, string attrName, string nodeName) {
            string xml = "";
            // Throws if parentNode has no "selected" attribute. The selected value, the item
            // texts and the values are escaped.
            xml = "<ComboBox selected=\"" + System.Security.SecurityElement.Escape(parentNode.Attributes["selected"].Value) + "\">";
            // Example: a child <Opt id="7"><Name>Red</Name></Opt> with nodeName "Name" and
            // attrName "id" adds <Item displaytext="Red" value="7"/>.
            foreach (XmlNode childNode in parentNode) {
                xml += "<Item displaytext=\"";
                xml += System.Security.SecurityElement.Escape(childNode[nodeName].InnerText) + "\" value=\"";
                xml += System.Security.SecurityElement.Escape(childNode.Attributes[attrName].InnerText) + "\"/>";
            }
            xml += "</ComboBox>";
            return xml;
        }
        
        /// <summary>
        /// The attribute is created in the node's owner document. Appending a name that already
        /// exists replaces the old attribute, so no duplicate appears. The returned object is the
        /// one held by the node's collection.
        /// </summary>
        public static XmlAttribute AppendAttribute(XmlNode node, string attribute_name, string attribute_value) {
            try {
                XmlAttribute attribute = node.OwnerDocument.CreateAttribute(attribute_name);
                if (attribute != null) {
                    attribute.Value = attribute_value;
                    attribute = node.Attributes.Append(attribute);
                    return attribute;
                }
            }
            catch {
                // Any failure, such as a node with no owner document or an invalid name, is
                // reported only as this generic message.
                throw new Exception("Unable to append attribute");
            }
            // Reached only if CreateAttribute returned null.
            return null;
        }
        /// <summary>
        /// Copy an <see cref="System.Xml.XmlNode"/> to another <see cref="System.Xml.XmlNode"/>.
        /// </summary>
        public static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode) {
            return CopyNode(sourceNode, destinationNode, true);
        }
        /// <summary>
        /// Appends a new element named after the source's local name as the last child of
        /// destinationNode, so any prefix is dropped. Children are copied as an InnerXml string and
        /// reparsed, which also works across documents. Exceptions are swallowed, so the returned
        /// node may be only partly filled.
        /// </summary>
        public static XmlNode CopyNode(XmlNode sourceNode, XmlNode destinationNode, bool copyAttributes) {
            XmlNode newNode = null;
            try {
                if (sourceNode == null) {
                    return null;
                }
                if (destinationNode == null) {
                    return null;
                }
                string name = sourceNode.LocalName;
                newNode = CreateChildNode(destinationNode, name);
                if (newNode == null) {
                    return null;
                }
                newNode.InnerXml = sourceNode.InnerXml;
                if (copyAttributes) {
                    CopyAttributes(sourceNode, newNode);
                }
            } catch {}
            return newNode;
        }
        /// <summary>
        /// Runs two passes over the source attributes, both keyed by local name. The first appends
        /// each one; the second writes each value again through the destination's lookup. Each
        /// attribute's failure is caught on its own so the rest still copy.
        /// </summary>
        public static void CopyAttributes(XmlNode sourceNode, XmlNode destinationNode) {
            if ((sourceNode == null) || (sourceNode.Attributes == null) || (sourceNode.Attributes.Count <= 0)) {
                return;
            }
            if (destinationNode == null) {
                return;
            }
            foreach (XmlAttribute attribute in sourceNode.Attributes) {
                try {
                    AppendAttribute(destinationNode, attribute.LocalName, attribute.Value);
                } catch {
                }
            }
            foreach (XmlAttribute attribute in sourceNode.Attributes) {
                try {
                    destinationNode.Attributes[attribute.LocalName].Value = attribute.Value;
                } catch {
                }
            }
        }
        /// <summary>
        /// Copy the <see cref="System.Xml.XmlNode.InnerXml"/> of an <see cref="System.Xml.XmlNode"/>
        ///  to another <see cref="System.Xml.XmlNode"/>.
        /// </summary>
        public static void CopyChildNodes(XmlNode destinationNode, XmlNode sourceNode) {
            // Appends the source children after the existing ones by joining both InnerXml strings
            // and reparsing. Every existing destination child is rebuilt, so references to the old
            // children afterwards point at detached nodes.
            string xml = destinationNode.InnerXml;
            string childNodes = sourceNode.InnerXml;
            xml += childNodes;
            destinationNode.InnerXml = xml;
        }
        
        /// <summary>
        /// Add a <see cref="System.Xml.XmlNode"/> to the <see cref="System.Xml.XmlNode"/> provided.
        /// </summary>
        public static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName) {
            return CreateChildNode(parentNode, childNodeName, true);
        }
        /// <summary>
        /// Add a <see cref="System.Xml.XmlNode"/> to the document node of the <see cref="System.Xml.XmlDocument"/> specified.
        /// </summary>
        public static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName) {
            return CreateChildNode(xmldoc, childNodeName, true);
        }
        /// <summary>
        /// Uses the root element as parent and returns null when the document has no root.
        /// </summary>
        public static XmlNode CreateChildNode(XmlDocument xmldoc, string childNodeName, bool append) {
            XmlNode parentNode = xmldoc.DocumentElement;
            if (parentNode == null) {
                return null;
            }
            return CreateChildNode(parentNode, childNodeName, append);
        }
        /// <summary>
        /// The element is created in the parent's own document. append=true adds it as the last
        /// child, false as the first.
        /// </summary>
        public static XmlNode CreateChildNode(XmlNode parentNode, string childNodeName, bool append) {
            try {
                XmlNode childNode = parentNode.OwnerDocument.CreateElement(childNodeName);
                if (append) {
                    childNode = parentNode.AppendChild(childNode);
                } else {
                    childNode = parentNode.PrependChild(childNode);
                }
                return childNode;
            }
            catch (Exception exc) {
                throw exc;
            }
        }
        /// <summary>
        /// Get the <see cref="System.Xml.XmlDocument.InnerText"/> value at the node 
        ///  of the <see cref="System.Xml.XmlDocument"/> at the <see cref="xpath"/> provided.
        /// </summary>
        public static string GetInnerText(XmlDocument xmldoc, string xpath) {
            // Returns "" when nothing matches, and also after any exception such as a bad XPath or
            // a null document. InnerText joins the text of all descendants.
            string rtn = "";
			try {
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) {
					return "";
				}
				rtn = node.InnerText;
			} catch {
			}
            return rtn;
        }
        public static string GetInnerText(XmlNode parentNode, string xpath) {
            string rtn = "";
			try {
				XmlNode node = parentNode.SelectSingleNode(xpath);
				if (node == null) {
					return "";
				}
				rtn = node.InnerText;
			} catch {
			}
            return rtn;
        }
        /// <summary>
        /// Set the <see cref="System.Xml.XmlDocument.InnerText"/> value at the node 
        ///  of the <see cref="System.Xml.XmlDocument"/> at the <see cref="xpath"/> provided.
        /// </summary>
        public static void SetInnerText(XmlDocument xmldoc, string xpath, string text) {
			try {
				XmlNode node = null;
				// Setting InnerText replaces every child of the matched node with one text node.
				// No match means no change.
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) {
					return;
				}
				node.InnerText = text;
			} catch {
			}
        }
        public static void SetInnerText(XmlNode parentNode, string xpath, string text) {
			try {
				XmlNode node = parentNode.SelectSingleNode(xpath);
				if (node == null) {
					return;
				}
				node.InnerText = text;
			} catch {
			}
        }
		/// <summary>
		/// A null node raises an exception that is swallowed, so nothing happens.
		/// </summary>
		public static void SetInnerText(XmlNode node, string text) {
			try {
				node.InnerText = text;
			} catch {
			}
		}

        public static string GetAttributeValue(XmlNode parentNode, string attribute_name) {
            // "." selects parentNode itself, so the attribute is read directly from it.
            return GetAttributeValue(parentNode, ".", attribute_name);
        }
                
        
        /// <summary>
        /// Get the <see cref="System.Xml.XmlAttribute.Value"/> of the 
        /// <see cref="System.Xml.XmlAttribute" /> specified at the <see cref="System.Xml.XmlNode" />
        /// specified by <see cref="string"/> xpath.
        /// </summary>
        public static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name) {
            // Three cases give "": no matching node, no such attribute, or any exception. One case
            // is a non-element match, whose null Attributes throws inside the try.
            string rtn = "";
			try {
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) {
					return "";
				}
				XmlAttribute attribute = null;
				attribute = node.Attributes[attribute_name];
				if (attribute == null) {
					return "";
				}
				rtn = attribute.Value;
			} catch {
			}
            return rtn;
        }
        public static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name) {
			string rtn = "";
			try {
				XmlNode node = null;
				node = parentNode.SelectSingleNode(xpath);
				if (node == null) {
					return "";
				}
				XmlAttribute attribute = null;
				attribute = node.Attributes[attribute_name];
				if (attribute == null) {
					return "";
				}
				rtn = attribute.Value;
			} catch {
			}
			return rtn;
        }

        /// <summary>
        /// Get the <see cref="System.Xml.XmlAttribute.Value"/> of the 
        /// <see cref="System.Xml.XmlAttribute" /> specified as a <see cref="bool"/>,
        /// or the default value if it cannot be parsed.
        /// </summary>
        public static bool GetAttributeValueAsBool(XmlNode parentNode, string attribute_name, bool default_value) {
            // Convert.ToBoolean accepts only "true" or "false" in any letter case. Example: " True
            // " trims to "True" and gives true. "1", "yes" and "" throw, and the default is used;
            // a missing attribute arrives as "" and also gives the default.
            bool rtn = default_value;
            string strAttr = GetAttributeValue(parentNode, attribute_name);
            strAttr = strAttr.Trim();
            try {
                rtn = Convert.ToBoolean(strAttr);
            } catch { rtn = default_value; }            
            return rtn;
        }
        public static bool GetAttributeValueAsBool(XmlNode parentNode, string xpath, string attribute_name, bool default_value) {
			bool rtn = default_value;
			string strAttr = GetAttributeValue(parentNode, xpath, attribute_name);
			strAttr = strAttr.Trim();
			try {
				rtn = Convert.ToBoolean(strAttr);
			} catch { rtn = default_value; }
			return rtn;
        }

        /// <summary>
        /// Invariant culture means "." is the decimal separator on every machine. Example: "2.5"
        /// gives 2.5. Empty or non-numeric text gives default_value.
        /// </summary>
        public static double GetAttributeValueAsDouble(XmlNode parentNode, string xpath, string attribute_name, double default_value) {
            double rtn = default_value;
            string strAttr = GetAttributeValue(parentNode, xpath, attribute_name);
            strAttr = strAttr.Trim();
            try {
                rtn = Convert.ToDouble(strAttr, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch { rtn = default_value; }
            return rtn;
        }

        public static void SetAttributeValue(XmlNode parentNode, string attribute_name, string attribute_value) {
            // Acts on parentNode itself through ".".
            SetAttributeValue(parentNode, ".", attribute_name, attribute_value);
        }

        /// <summary>
        /// Set the <see cref="System.Xml.XmlAttribute.Value"/> of the 
        /// <see cref="System.Xml.XmlAttribute" /> specified at the <see cref="System.Xml.XmlNode" />
        /// specified by <see cref="string"/> xpath.
        /// </summary>
        public static void SetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name, string attribute_value) {
			try {
				XmlNode node = null;
				node = xmldoc.SelectSingleNode(xpath);
				if (node == null) {
					return;
				}
				XmlAttribute attribute = null;
				attribute = node.Attributes[attribute_name];
				// Only an existing attribute is changed; a missing one is never created.
				if (attribute == null) {
					return;
				}
				attribute.Value = attribute_value;
			} catch {
			}
        }
        public static void SetAttributeValue(XmlNode parentNode, string xpath, string attribute_name, string attribute_value) {
			try {
				XmlNode node = null;
				node = parentNode.SelectSingleNode(xpath);
				if (node == null) {
					return;
				}
				XmlAttribute attribute = null;
				attribute = node.Attributes[attribute_name];
				// Same rule as the document overload: no matching node or no existing attribute
				// leaves everything unchanged.
				if (attribute == null) {
					return;
				}
				attribute.Value = attribute_value;
			} catch {
			}
        }
    }
}
