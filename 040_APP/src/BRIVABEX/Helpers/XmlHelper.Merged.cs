using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace BRIVABEX.Helpers
{
	/// <summary>
	/// The XmlHelper members that the other parts' copies hold and 040's lacks, merged here so the class is
	/// built once (each marked with the part it comes from), and GetNodeIndex, which no copy holds.
	/// </summary>
	internal partial class XmlHelper
	{
		/// <summary>
		/// The node's position among its parent's child elements (0 for the first), or -1 for a null or
		/// parentless node. The callers use it as a combo-box index of the list built from the same elements.
		/// </summary>
		internal static int GetNodeIndex(XmlNode node)
		{
			if (node == null || node.ParentNode == null) return -1;
			int index = 0;
			foreach (XmlNode sibling in node.ParentNode.ChildNodes)
			{
				if (sibling == node) return index;
				if (sibling.NodeType == XmlNodeType.Element) index++;
			}
			return -1;
		}

		// from 063_BRIVABEX
        /// <summary>
        /// Returns the default when the attribute is missing or is not "true" or "false" (matched
        /// ignoring case).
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

		// from 212_BRIVABEX
		public static void SetInnerText(XmlNode node, string text) {
			try {
				node.InnerText = text;
			} catch {
			}
		}

		// from 044_BRIVABEX
		/// <summary>
		/// XPath 1.0 string literals cannot escape quotes, so a value with a single quote is
		/// rebuilt with concat; e.g. O'Neil becomes concat('','O', "'",'Neil').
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

		// from 044_BRIVABEX
		/// <summary>
		/// XmlNode names are read-only, so renaming means building a new element and moving
		/// everything into it; non-element nodes give null.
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

				// A detached node is still returned renamed, but nothing in the document points at
				// it.
				if (oldElem.ParentNode != null)
					oldElem.ParentNode.ReplaceChild(newElem, oldElem);

			return newElem;
			}
			return null;
		}

		// from 212_BRIVABEX
        public static bool GetAttributeValueAsBool(XmlNode parentNode, string xpath, string attribute_name, bool default_value) {
			bool rtn = default_value;
			string strAttr = GetAttributeValue(parentNode, xpath, attribute_name);
			strAttr = strAttr.Trim();
			try {
				rtn = Convert.ToBoolean(strAttr);
			} catch { rtn = default_value; }
			return rtn;
        }

		// from 212_BRIVABEX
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

	}
}
