/*
 * Reads and writes fields of one sheet element in an XML document through XPath paths relative to
 * that element. BaseWrapper holds the element in SheetNode and supplies get and set helpers for
 * child text, attributes and ordered x/y/z points. Each of these helpers catches all exceptions,
 * so a missing node or attribute yields "" on read and no change on write. Version03 stores the
 * element passed to its constructor and maps each sheet field to a fixed child path through these
 * helpers. The setters edit existing nodes only, except SetEngineeringRecord, which adds its child
 * when it is absent.
 */
using System;
using System.Xml;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.XmlWrappers.NavigatorIndex.SheetNode
{
	public class BaseWrapper
	{
		/// <summary>
		/// Must be set before any helper is used; while it is null, every read returns "" and every
		/// write does nothing, because the exception is swallowed.
		/// </summary>
		public XmlNode SheetNode;

		public BaseWrapper()
		{}

		/// <summary>
		/// Uses the first node the XPath selects; its InnerText includes the text of all its
		/// descendants.
		/// </summary>
		protected string GetNodeInnerText(string xpath)
		{
			string result = "";
			try
			{
				XmlNode node = SheetNode.SelectSingleNode(xpath);
				if(null != node)
				{
					result = node.InnerText;
				}
			}
			catch
			{}
			return result;
		}

		protected void SetNodeInnerText(string xpath, string inner_text)
		{
			try
			{
				XmlNode node = SheetNode.SelectSingleNode(xpath);
				if(null != node)
				{
					node.InnerText = inner_text;
				}
			}
			catch
			{}
		}

		/// <summary>
		/// A missing attribute throws inside the try, so the result stays "".
		/// </summary>
		protected string GetNodeAttributeValue(string xpath, string attribute_name)
		{
			string result = "";
			try
			{
				XmlNode node = SheetNode.SelectSingleNode(xpath);
				if(null != node)
				{
					result = node.Attributes[attribute_name].Value;
				}
			}
			catch
			{}
			return result;
		}

		/// <summary>
		/// Only changes an attribute that already exists; the attribute is never created.
		/// </summary>
		protected void SetNodeAttributeValue(string xpath, string attribute_name, string attribute_value)
		{
			try
			{
				XmlNode node = SheetNode.SelectSingleNode(xpath);
				if(null != node)
				{
					node.Attributes[attribute_name].Value = attribute_value;
				}
			}
			catch
			{}
		}

		protected void SetPointXYZ(string base_xpath, int point_number, string x, string y, string z)
		{
			try
			{
				base_xpath = base_xpath.Trim();
				base_xpath = base_xpath.TrimEnd(new Char[] {'/'});
				string pn = point_number.ToString().Trim();
				string xpath = base_xpath + "[@order='" + pn + "']";
				XmlNode node = SheetNode.SelectSingleNode(xpath);
				SetXYZAttributes(node, x, y, z);
			}
			catch
			{}
		}

		protected string GetPointXYZ(string base_xpath, int point_number)
		{
			string result = "";
			try
			{
				base_xpath = base_xpath.Trim();
				base_xpath = base_xpath.TrimEnd(new Char[] {'/'});
				string pn = point_number.ToString().Trim();
				string xpath = base_xpath + "[@order='" + pn + "']";
				XmlNode node = SheetNode.SelectSingleNode(xpath);
				result = GetXYZAttributes(node);
			}
			catch
			{}
			return result;
		}

		/// <summary>
		/// Null or blank coordinates are written as "0.0000". The three attributes must already
		/// exist and are assigned in x, y, z order, so a missing y or z stops the update after the
		/// earlier ones are set.
		/// </summary>
		protected void SetXYZAttributes(XmlNode point_node, string x, string y, string z)
		{
			try
			{
				if(null == x) x = "";
				if(null == y) y = "";
				if(null == z) z = "";

				x = x.Trim();
				y = y.Trim();
				z = z.Trim();

				if(x.Length <= 0) x = "0.0000";
				if(y.Length <= 0) y = "0.0000";
				if(z.Length <= 0) z = "0.0000";

				point_node.Attributes["x"].Value = x;
				point_node.Attributes["y"].Value = y;
				point_node.Attributes["z"].Value = z;
			}
			catch
			{}
		}

		/// <summary>
		/// Formats the point as "x, y, z" with a default for each blank value. All three attributes
		/// are read before the result is built, so a missing node or attribute returns "".
		/// </summary>
		protected string GetXYZAttributes(XmlNode point_node)
		{
			string result = "";
			try
			{
				string x = point_node.Attributes["x"].Value.Trim();
				string y = point_node.Attributes["y"].Value.Trim();
				string z = point_node.Attributes["z"].Value.Trim();
				if(x.Length > 0)
					result = x + ", ";
				else
					result = "0.000, ";
				if(y.Length > 0)
					result = result + y + ", ";
				else
					result += "0.0000, ";
				if(z.Length > 0)
					result += z;
				else
					result += "0.0000";
			}
			catch
			{}
			return result;
		}
	}

	#region version 0.3 wrapper
	public class Version03 : BaseWrapper
	{
		public Version03(XmlNode sheet_node)
		{
			SheetNode = sheet_node;
		}

		public string GetSheetNumber()
		{
			return GetNodeInnerText("./SheetNumber");
		}

		public void SetSheetNumber(string sheet_number)
		{
			SetNodeInnerText("./SheetNumber", sheet_number);
		}

		public string GetSheetRevision()
		{
			return GetNodeInnerText("./SheetRevision");
		}

		public void SetSheetRevision(string sheet_revision)
		{
			SetNodeInnerText("./SheetRevision", sheet_revision);
		}

		/// <summary>
		/// True only when the Plot text equals "yes" in any letter case; a missing element reads as
		/// "" and gives false.
		/// </summary>
		public bool GetPlot()
		{
			string plot_value = GetNodeInnerText("./Plot");
			if(plot_value.ToUpper() == "YES")
				return true;
			return false;
		}

		/// <summary>
		/// Writes lowercase "yes" or "no", which GetPlot reads back case-insensitively.
		/// </summary>
		public void SetPlot(bool plot)
		{
			if(true == plot)
			{
				SetNodeInnerText("./Plot", "yes");
			}
			else
			{
				SetNodeInnerText("./Plot", "no");
			}
		}

		public bool GetObsolete()
		{
			string obsolete_value = GetNodeInnerText("./Obsolete");
			if(obsolete_value.ToUpper() == "YES")
				return true;
			return false;
		}

		public void SetObsolete(bool obsolete)
		{
			if(true == obsolete)
			{
				SetNodeInnerText("./Obsolete", "yes");
			}
			else
			{
				SetNodeInnerText("./Obsolete", "no");
			}
		}

		public string GetDigitalSignature()
		{
			return GetNodeInnerText("./DigitalSignature");
		}

		public void SetDigitalSignature(string signature)
		{
			SetNodeInnerText("./DigitalSignature", signature);
		}

		public string GetPrintStyle()
		{
			return GetNodeInnerText("./PrintStyle");
		}

		public void SetPrintStyle(string print_style)
		{
			SetNodeInnerText("./PrintStyle", print_style);
		}

		public string GetEngineeringRecord()
		{
			return GetNodeInnerText("./EngineeringRecord");
		}

		/// <summary>
		/// Unlike the other setters, this one asks XmlHelper.CreateChildNode for an
		/// EngineeringRecord child when none exists. Each step swallows its own exceptions, and
		/// nothing is written if no node is found or made.
		/// </summary>
		public void SetEngineeringRecord(string erecord_id)
		{
			XmlNode erec_node = null;

			try
			{
				erec_node = SheetNode.SelectSingleNode("./EngineeringRecord");
			}
			catch
			{}

			if(null == erec_node)
			{
				try
				{
					erec_node = XmlHelper.CreateChildNode(SheetNode, "EngineeringRecord");
				}
				catch
				{}
			}

			if(null != erec_node)
			{
				try
				{
					erec_node.InnerText = erecord_id;
				}
				catch
				{}
			}
		}

		public string GetSheetDescription()
		{
			return GetNodeInnerText("./SheetDescription");
		}

		public string GetSheetDescriptionLine1()
		{
			return GetNodeAttributeValue("./SheetDescription", "line1");
		}

		public string GetSheetDescriptionLine2()
		{
			return GetNodeAttributeValue("./SheetDescription", "line2");
		}
		/// <summary>
		/// Both lines are trimmed first, so neither may be null. Each line is stored in its own
		/// attribute, and the element text becomes the non-empty lines joined by a space: "Main "
		/// and " St" give "Main St", while an empty line1 gives just "St".
		/// </summary>
		public void SetSheetDescription(string line1, string line2)
		{
			string line_value = "";

			line1 = line1.Trim();
			line2 = line2.Trim();

			if(line1.Length > 0)
			{
				line_value = line1;
			}

			if(line2.Length > 0)
			{
				if(line_value.Length > 0)
				{ line_value += " "; }
				line_value += line2;
			}

			SetNodeAttributeValue("./SheetDescription", "line1", line1);
			SetNodeAttributeValue("./SheetDescription", "line2", line2);
			SetNodeInnerText("./SheetDescription", line_value);
		}

		public string GetProjectDescription()
		{
			return GetNodeInnerText("./ProjectDescription");
		}

		public string GetProjectDescriptionLine1()
		{
			return GetNodeAttributeValue("./ProjectDescription", "line1");
		}

		public string GetProjectDescriptionLine2()
		{
			return GetNodeAttributeValue("./ProjectDescription", "line2");
		}

		/// <summary>
		/// Applies the same storage rule as SetSheetDescription to the ProjectDescription element.
		/// </summary>
		public void SetProjectDescription(string line1, string line2)
		{
			string line_value = "";

			line1 = line1.Trim();
			line2 = line2.Trim();

			if(line1.Length > 0)
			{
				line_value = line1;
			}

			if(line2.Length > 0)
			{
				if(line_value.Length > 0)
				{ line_value += " "; }
				line_value += line2;
			}

			SetNodeAttributeValue("./ProjectDescription", "line1", line1);
			SetNodeAttributeValue("./ProjectDescription", "line2", line2);
			SetNodeInnerText("./ProjectDescription", line_value);
		}

		public string GetCounty1()
		{
			return GetNodeInnerText("./County1");
		}

		public string GetCounty2()
		{
			return GetNodeInnerText("./County2");
		}

		public void SetCounty1(string county1)
		{
			SetNodeInnerText("./County1", county1);
		}

		public void SetCounty2(string county2)
		{
			SetNodeInnerText("./County2", county2);
		}

		/// <summary>
		/// Sets both county elements; each is skipped on its own if its element is absent.
		/// </summary>
		public void SetCounty(string county1, string county2)
		{
			SetNodeInnerText("./County1", county1);
			SetNodeInnerText("./County2", county2);
		}

		public string GetFPI1()
		{
			return GetNodeInnerText("./FPI1");
		}

		public string GetFPI2()
		{
			return GetNodeInnerText("./FPI2");
		}

		public void SetFPI1(string FPI1)
		{
			SetNodeInnerText("./FPI1", FPI1);
		}

		public void SetFPI2(string FPI2)
		{
			SetNodeInnerText("./FPI2", FPI2);
		}

		public void SetFPI(string FPI1, string FPI2)
		{
			SetNodeInnerText("./FPI1", FPI1);
			SetNodeInnerText("./FPI2", FPI2);
		}

		public string GetStateRoadNumber()
		{
			return GetNodeInnerText("./StateRoadNumber");
		}

		public void SetStateRoadNumber(string state_road_number)
		{
			SetNodeInnerText("./StateRoadNumber", state_road_number);
		}

		public string GetSheetComponent()
		{
			return GetNodeInnerText("./SheetComponent");
		}

		public string GetSheetComponentSequence()
		{
			return GetNodeAttributeValue("./SheetComponent", "sequence");
		}

		public void SetSheetComponent(string sheet_component)
		{
			SetNodeInnerText("./SheetComponent", sheet_component);
		}

		public void SetSheetComponentSequence(string sheet_component_sequence)
		{
			SetNodeAttributeValue("./SheetComponent", "sequence", sheet_component_sequence);
		}

		public string GetSheetType()
		{
			return GetNodeInnerText("./SheetType");
		}

		public void SetSheetType(string sheet_type)
		{
			SetNodeInnerText("./SheetType", sheet_type);
		}

		/// <summary>
		/// Returns the point as "x, y, z", or "" when no Point under the plot shape has that order
		/// value.
		/// </summary>
		public string GetPlotPoint(int point_number)
		{
			return GetPointXYZ("./SheetLocation/Plot/Shape/Point", point_number);
		}

		public void SetPlotPoint(int point_number, string x, string y, string z)
		{
			SetPointXYZ("./SheetLocation/Plot/Shape/Point", point_number, x, y, z);
		}

		public string GetStatePlanePoint(int point_number)
		{
			return GetPointXYZ("./SheetLocation/StatePlane/Shape/Point", point_number);
		}

		public void SetStatePlanePoint(int point_number, string x, string y, string z)
		{
			SetPointXYZ("./SheetLocation/StatePlane/Shape/Point", point_number, x, y, z);
		}
	}
	#endregion
}
