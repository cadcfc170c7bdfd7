/*
 * Wraps one sheet's XML metadata node and reads and writes its fields through XPath queries
 * relative to that node, swallowing lookup failures so most getters return empty strings or false.
 * The constructor reads ./SheetType once and sets two format flags; when either is set, the
 * sheet-field getters and GetSheetType read values from ./AdHocPoints/Point children instead of
 * ./DataFields. Otherwise each multi-line field is assembled by GetSheetDataField from DataField
 * nodes that GetSheetDataFieldNodes selects and SortDatafieldNodes orders by y, with ad hoc values
 * filling any line no node supplied. SetSheetDataField sends an edited SheetDataField back,
 * mirroring it into ad hoc fields and then into the DataField nodes chosen by the same selection.
 * SheetDataField and DatafieldTextLine carry the lines, their ReadOnly, TextNotFound and AdHoc
 * flags, and the node cap between these steps.
 */
using System;
using System.Xml;
using System.Collections;

using Bentley.Interop.MicroStationDGN;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata
{
  /// <summary>
  /// XmlHelper class for sharing Model Name and sheet type information.
  /// </summary>
  internal class SheetNodeWrapper
  {

    #region fields
    /// <summary>
    /// Used only by GetFullFilePath to resolve the project-relative file path.
    /// </summary>
    internal Application App = null;

    /// <summary>
    /// Context node for every relative XPath in this class; its parent holds the file location and
    /// the sibling SheetMetadata nodes.
    /// </summary>
    internal XmlNode SheetNode = null;

    /// <summary>
    /// Set by the constructor when ./SheetType reads USERVERSION01 in any case, and the next flag
    /// for USERVERSION02; either one routes the getters to ad hoc point fields, and the constructor
    /// sets at most one since it compares one string against two different values.
    /// </summary>
    internal bool UserSheetVersion01 = false;
    internal bool UserSheetVersion02 = false;
    #endregion fields


    #region constructors
    /// <summary>
    /// Constructor for SheetNode class.
    /// Takes the associated sheet node as the parameter.
    /// </summary>
    /// <param name="sheet_node">Sheet node.</param>
    internal SheetNodeWrapper(Application app, XmlNode sheet_node)
    {
      this.App = app;
      this.SheetNode = sheet_node;

      // The flags are still false here, so GetSheetType reads the ./SheetType text rather than the
      // ad hoc SheetType field; a missing node yields "" and leaves both flags false. After
      // construction the same call reads the ad hoc field instead.
      string sheet_type = this.GetSheetType().ToUpper();
      if (sheet_type == "USERVERSION01")
        this.UserSheetVersion01 = true;
      if (sheet_type == "USERVERSION02")
        this.UserSheetVersion02 = true;
    }
    #endregion constructors


    #region instance operations
    /// <summary>
    /// "." selects SheetNode itself, so this reads its own model attribute, or "" when that
    /// attribute is absent.
    /// </summary>
    internal string GetModelName()
    {
      string model_name = GetNodeAttributeValue(".", "model");
      return model_name;
    }

    /// <summary>
    /// Only overwrites an existing model attribute; if SheetNode lacks it, the null reference is
    /// swallowed and nothing changes.
    /// </summary>
    internal void SetModelName(string model_name)
    {
      SetNodeAttributeValue(".", "model", model_name);
    }

    /// <summary>
    /// Writes "True" or "False", spellings GetMarked accepts through its upper-case comparison.
    /// </summary>
    internal void SetMarked(bool marked)
    {
      if (marked)
      {
        this.SetNodeAttributeValue(".", "marked", "True");
      }
      else
        this.SetNodeAttributeValue(".", "marked", "False");
    }

    /// <summary>
    /// Updates the text of an existing ComponentFolder child only; a missing child is silently
    /// ignored.
    /// </summary>
    internal void SetComponentFolder(string folder_name)
    {
      SetNodeInnerText(@"./ComponentFolder", folder_name);
    }


    /// <summary>
    /// A missing attribute yields "", so unmarked is the default; "true" in any case counts as
    /// marked.
    /// </summary>
    internal bool GetMarked()
    {
      string marked_value = this.GetNodeAttributeValue(".", "marked");
      if (marked_value.ToUpper() == "TRUE")
      {
        return true;
      }
      else
        return false;
    }

    internal string GetEngineeringRecord()
    {
      return GetNodeInnerText(@"./EngineeringRecord");
    }
    internal void SetEngineeringRecord(string cell_id)
    {
      SetNodeInnerText(@"./EngineeringRecord", cell_id);
    }

    internal string GetFileNumber()
    {
      return GetNodeInnerText(@"./FileNumber");
    }

    /// <summary>
    /// The file path lives beside the sheet node, under its parent at FileLocation/FilePath, and is
    /// resolved by App.GetAbsolutePath against App.ProjectFolderPath; a missing parent or path
    /// node, or any exception from that call, yields "".
    /// </summary>
    internal string GetFullFilePath()
    {
      string full_file_path = "";
      try
      {
        XmlNode parent_node = this.SheetNode.ParentNode;
        string project_relative_effective_path = parent_node.SelectSingleNode(@"./FileLocation/FilePath").InnerText;
				full_file_path = this.App.GetAbsolutePath(this.App.ProjectFolderPath, project_relative_effective_path);
      }
      catch { }
      return full_file_path;
    }

    /// <summary>
    /// For user-version sheets the type comes from the ad hoc SheetType field, and a blank or
    /// whitespace value defaults to "01-PLAN SHEET"; other sheets use the ./SheetType text, "" when
    /// absent.
    /// </summary>
    internal string GetSheetType()
    {
      if (this.UserSheetVersion01 || this.UserSheetVersion02)
      {
        string sheet_type = this.GetAdHocPointFieldValue("SheetType");
        if (sheet_type.Trim().Length <= 0)
        {
          sheet_type = "01-PLAN SHEET";
        }
        return sheet_type;
      }
      else
        return GetNodeInnerText(@"./SheetType");
    }

    /// <summary>
    /// Each numbered getter builds the whole field and takes one line; index 1 is valid because
    /// GetCounty always builds two lines.
    /// </summary>
    internal string GetCounty1()
    {
      return this.GetCounty().TextLines[0].Text;
    }

    internal string GetCounty2()
    {
      return this.GetCounty().TextLines[1].Text;
    }

    internal string GetFPI1()
    {
      return this.GetFPI().TextLines[0].Text;
    }

    internal string GetFPI2()
    {
      return this.GetFPI().TextLines[1].Text;
    }

    /// <summary>
    /// SHEETNUMBER is built with one line, so only index 0 exists.
    /// </summary>
    internal string GetSheetNumber1()
    {
      return this.GetSheetNumber().TextLines[0].Text;
    }

    internal string GetRoadNumber1()
    {
      return this.GetRoadNumber().TextLines[0].Text;
    }

    internal string GetProjectDescription1()
    {
      return this.GetProjectDescription().TextLines[0].Text;
    }
    internal string GetProjectDescription2()
    {
      return this.GetProjectDescription().TextLines[1].Text;
    }

    /// <summary>
    /// Joins the two lines with one space only when both are non-empty, e.g. "SR 5" and "WIDENING"
    /// give "SR 5 WIDENING", while "" and "WIDENING" give "WIDENING" with no leading space. Lines
    /// are used as returned, without trimming.
    /// </summary>
    internal string GetProjectDescriptionComplete()
    {
      string desc_line1 = this.GetProjectDescription1();
      string desc_line2 = this.GetProjectDescription2();

      string project_desc = "";
      if (desc_line1.Length > 0)
        project_desc = desc_line1;

      if (desc_line2.Length > 0)
      {
        if (project_desc.Length > 0)
          project_desc += " ";
        project_desc += desc_line2;
      }

      return project_desc;
    }

    internal string GetSheetDescription1()
    {
      return this.GetSheetDescription().TextLines[0].Text;
    }
    internal string GetSheetDescription2()
    {
      return this.GetSheetDescription().TextLines[1].Text;
    }
    /// <summary>
    /// Same joining rule as GetProjectDescriptionComplete, applied to the two sheet description
    /// lines.
    /// </summary>
    internal string GetSheetDescriptionComplete()
    {
      string desc_line1 = this.GetSheetDescription1();
      string desc_line2 = this.GetSheetDescription2();

      string sheet_desc = "";
      if (desc_line1.Length > 0)
        sheet_desc = desc_line1;

      if (desc_line2.Length > 0)
      {
        if (sheet_desc.Length > 0)
          sheet_desc += " ";
        sheet_desc += desc_line2;
      }

      return sheet_desc;
    }

    #region dataField nodes


    /// <summary>
    /// Any failure, such as no node matching xpath or no attribute of that name, is caught and
    /// returns "".
    /// </summary>
    protected string GetNodeAttributeValue(string xpath, string attribute_name)
    {
      string attribute_value = "";
      try
      {
        XmlNode att_node = SheetNode.SelectSingleNode(xpath);
        attribute_value = att_node.Attributes[attribute_name].Value;
      }
      catch { }

      return attribute_value;
    }

    /// <summary>
    /// Assigns only to an attribute that already exists; a missing node or attribute throws inside
    /// the try and the write is dropped without notice.
    /// </summary>
    protected void SetNodeAttributeValue(string xpath, string attribute_name, string attribute_value)
    {
      try
      {
        XmlNode att_node = SheetNode.SelectSingleNode(xpath);
        att_node.Attributes[attribute_name].Value = attribute_value;
      }
      catch { }
    }


    /// <summary>
    /// SelectSingleNode returns the first match in document order; a null result throws on
    /// InnerText and the catch returns "". InnerText includes the text of all descendants.
    /// </summary>
    private string GetNodeInnerText(string xpath)
    {
      string node_text = @"";

      try
      {
        XmlNode text_node = SheetNode.SelectSingleNode(xpath);
        return text_node.InnerText;
      }
      catch { }

      return node_text;
    }

    /// <summary>
    /// Setting InnerText replaces any child nodes of the target with a single text node; a missing
    /// target leaves the document unchanged.
    /// </summary>
    private void SetNodeInnerText(string xpath, string innertext)
    {
      try
      {
        XmlNode text_node = SheetNode.SelectSingleNode(xpath);
        text_node.InnerText = innertext;
      }
      catch { }
    }


    internal string GetPlotCoordinates(int point_number)
    {
      string coordinates = "";

      try
      {
        string point_xpath = "./PlotCoordinates/Point[@order='" + point_number.ToString().Trim() + "']";
        XmlNode point_node = SheetNode.SelectSingleNode(point_xpath);
        coordinates = GetPointStringFromXYZAttributes(point_node);
      }
      catch { }

      return coordinates;
    }

    /// <summary>
    /// Raises the cap to six so up to six ENGINEERINGRECORD nodes come back in the order
    /// GetSheetDataFieldNodes gives; the result is null when none exist, and the six lines are not
    /// filled here.
    /// </summary>
    internal XmlNode[] GetEngineeringRecordText()
    {
      SheetDataField datafield = new SheetDataField("ENGINEERINGRECORD", 6);
      datafield.MaxNodeCount = 6;
      return GetSheetDataFieldNodes(ref datafield);
    }


    /// <summary>
    /// Same lookup as GetPlotCoordinates but under ./StatePlaneCoordinates.
    /// </summary>
    internal string GetStatePlaneCoordinates(int point_number)
    {
      string coordinates = "";

      try
      {
        string point_xpath = "./StatePlaneCoordinates/Point[@order='" + point_number.ToString().Trim() + "']";
        XmlNode point_node = SheetNode.SelectSingleNode(point_xpath);
        coordinates = GetPointStringFromXYZAttributes(point_node);
      }
      catch { }
      return coordinates;
    }

    /// <summary>
    /// Formats "x, y, z" from trimmed attributes, substituting zero text for any blank component;
    /// for x="12.5", y="", z="3" the result is "12.5, 0.0000, 3". All three attributes are read
    /// before anything is built, so a null node or any missing attribute returns "".
    /// </summary>
    private string GetPointStringFromXYZAttributes(XmlNode point_node)
    {
      string coord_string = "";

      try
      {
        string coord_x = point_node.Attributes["x"].Value.Trim();
        string coord_y = point_node.Attributes["y"].Value.Trim();
        string coord_z = point_node.Attributes["z"].Value.Trim();

        if (coord_x.Length > 0)
          coord_string = coord_x + ", ";
        else
          coord_string = "0.000, ";

        if (coord_y.Length > 0)
          coord_string = coord_string + coord_y + ", ";
        else
          coord_string += "0.0000, ";

        if (coord_z.Length > 0)
          coord_string += coord_z;
        else
          coord_string += "0.0000";
      }
      catch { }

      return coord_string;
    }

    /// <summary>
    /// fieldname is appended to the path unescaped, and only the first matching element under the
    /// first AdHocPoints/Point is read, giving "" when absent.
    /// </summary>
    internal string GetAdHocPointFieldValue(string fieldname)
    {
      string xpath = "./AdHocPoints/Point/" + fieldname;
      return GetNodeInnerText(xpath);
    }

    /// <summary>
    /// Writes only into an existing element and never creates the ad hoc field.
    /// </summary>
    internal void SetAdHocPointFieldValue(string fieldname, string fieldvalue)
    {
      string xpath = "./AdHocPoints/Point/" + fieldname;
      SetNodeInnerText(xpath, fieldvalue);
    }

    /// <summary>
    /// Selects every SheetMetadata child of this sheet's parent, which covers this sheet too when
    /// its element has that name, and gives each the same marked value.
    /// </summary>
    internal void SetAllSheetsMarked(bool marked)
    {
      XmlNode parent_node = this.SheetNode.ParentNode;
      string xpath = @"./SheetMetadata";
      XmlNodeList sheet_nodes = parent_node.SelectNodes(xpath);
      foreach (XmlNode sheet_node in sheet_nodes)
      {
        if (marked)
        {
          XmlHelper.SetAttributeValue(sheet_node, "marked", "True");
        }
        else
          XmlHelper.SetAttributeValue(sheet_node, "marked", "False");
      }
    }

    /// <summary>
    /// User-version sheets take the value only from the ad hoc SheetNumber field and keep it
    /// editable; other sheets use the DataField nodes and fall back to the ad hoc field only when
    /// no node supplied the line.
    /// </summary>
    internal SheetDataField GetSheetNumber()
    {
      SheetDataField datafield;

      if (this.UserSheetVersion01 || this.UserSheetVersion02)
      {
        datafield = new SheetDataField("SHEETNUMBER", 1);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("SheetNumber");
        datafield.TextLines[0].ReadOnly = false;
        datafield.TextLines[0].AdHoc = true;
        return datafield;
      }

      datafield = GetSheetDataField("SHEETNUMBER", 1);
      // TextNotFound stays true when GetSheetDataField finds no SHEETNUMBER nodes; the fallback
      // then also clears any ReadOnly flag.
      if (datafield.TextLines[0].TextNotFound)
      {
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("SheetNumber");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
      }


      return datafield;
    }

    internal SheetDataField GetSheetDescription()
    {
      SheetDataField datafield;

      if (UserSheetVersion01 || UserSheetVersion02)
      {
        datafield = new SheetDataField("SHEETDESCRIPTION", 2);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("SheetDescription1");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("SheetDescription2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
        return datafield;
      }

      datafield = GetSheetDataField("SHEETDESCRIPTION", 2);
      if (datafield.TextLines[0].TextNotFound)
      {
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("SheetDescription1");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
      }
      if (datafield.TextLines[1].TextNotFound)
      {
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("SheetDescription2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
      }

      return datafield;
    }

    internal SheetDataField GetRoadNumber()
    {
      SheetDataField datafield;

      if (UserSheetVersion01 || UserSheetVersion02)
      {
        datafield = new SheetDataField("ROADNUMBER", 1);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("RoadNumber");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
        return datafield;
      }

      datafield = GetSheetDataField("ROADNUMBER", 1);
      if (datafield.TextLines[0].TextNotFound)
      {
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("RoadNumber");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
      }

      return datafield;
    }

    internal SheetDataField GetFPI()
    {
      SheetDataField datafield;

      if (UserSheetVersion01)
      {
        datafield = new SheetDataField("FPI", 2);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("FPI");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
        return datafield;
      }
      if (UserSheetVersion02)
      {
        datafield = new SheetDataField("FPI", 2);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("FPI");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("FPI2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
        return datafield;
      }

      datafield = GetSheetDataField("FPI", 2);
      if (datafield.TextLines[0].TextNotFound)
      {
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("FPI");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
      }
      if (datafield.TextLines[1].TextNotFound)
      {
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("FPI2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
      }

      return datafield;
    }

    /// <summary>
    /// Same three-way split as GetFPI, with County and County2 as the ad hoc fields.
    /// </summary>
    internal SheetDataField GetCounty()
    {
      SheetDataField datafield;
      if (this.UserSheetVersion01)
      {
        datafield = new SheetDataField("COUNTY", 2);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("County");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
        return datafield;
      }

      if (this.UserSheetVersion02)
      {
        datafield = new SheetDataField("COUNTY", 2);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("County");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("County2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
        return datafield;
      }

      datafield = GetSheetDataField("COUNTY", 2);
      if (datafield.TextLines[0].TextNotFound)
      {
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("County");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
      }
      if (datafield.TextLines[1].TextNotFound)
      {
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("County2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
      }

      return datafield;
    }



    /// <summary>
    /// Case-insensitive match on "YES"; a missing Plot field reads as "" and gives false.
    /// </summary>
    internal bool GetPlot()
    {
      string plot_value = GetAdHocPointFieldValue("Plot");
      if (plot_value.ToUpper() == "YES")
      {
        return true;
      }
      else
        return false;
    }

    /// <summary>
    /// Writes lowercase yes or no, which GetPlot reads back through its upper-case comparison.
    /// </summary>
    internal void SetPlot(bool plot)
    {
      if (plot)
      {
        SetAdHocPointFieldValue("Plot", "yes");
      }
      else
        SetAdHocPointFieldValue("Plot", "no");
    }

    internal void SetComponentOverride(string component_id)
    {
      SetAdHocPointFieldValue("ComponentOverride", component_id);
    }


    /// <summary>
    /// bool.Parse accepts "True" or "False" in any case with surrounding whitespace; blank or other
    /// text throws and is treated as false.
    /// </summary>
    internal bool GetObsolete()
    {
      string xpath = @"./Obsolete";
      string obsolete_value = GetNodeInnerText(xpath);
      bool obsolete = false;

      try
      {
        obsolete = bool.Parse(obsolete_value);
      }
      catch { }

      return obsolete;
    }

    /// <summary>
    /// Reads the reference attribute of the Obsolete child with the same parse-or-false rule as
    /// GetObsolete.
    /// </summary>
    internal bool GetObsoleteReference()
    {
      string xpath = @"./Obsolete";
      string isreference_value = GetNodeAttributeValue(xpath, "reference");
      bool isreference = false;

      try
      {
        isreference = bool.Parse(isreference_value);
      }
      catch { }

      return isreference;
    }


    /// <summary>
    /// Keeps two stores in step: the Obsolete child receives "True" or "False" from bool.ToString,
    /// and the ad hoc Obsolete field receives yes or no. Each write happens only where that element
    /// already exists.
    /// </summary>
    internal void SetObsolete(bool obsolete)
    {
      string xpath = @"./Obsolete";
      string obsolete_value = obsolete.ToString();
      SetNodeInnerText(xpath, obsolete_value);
      if (obsolete)
      {
        SetAdHocPointFieldValue("Obsolete", "yes");
      }
      else
        SetAdHocPointFieldValue("Obsolete", "no");
    }

    internal string GetSheetRevision()
    {
      return this.GetAdHocPointFieldValue("SheetRevision");
    }

    internal void SetSheetRevision(string sheet_revision)
    {
      this.SetAdHocPointFieldValue("SheetRevision", sheet_revision);
    }


    internal string GetPrintStyle()
    {
      return this.GetAdHocPointFieldValue("PrintStyle");
    }

    internal void SetPrintStyle(string print_style)
    {
      this.SetAdHocPointFieldValue("PrintStyle", print_style);
    }

    internal string GetComponentOverride()
    {
      return this.GetAdHocPointFieldValue("ComponentOverride");
    }


    internal string GetDigitalSignature()
    {
      string xpath = @"./DigitalSignature";
      string signature = GetNodeInnerText(xpath);
      return signature;
    }

    /// <summary>
    /// Parses the reference attribute of DigitalSignature the same way; a missing node or attribute
    /// gives false.
    /// </summary>
    internal bool GetDigitalSignatureReference()
    {
      string xpath = @"./DigitalSignature";
      string isreference_value = GetNodeAttributeValue(xpath, "reference");
      bool isreference = false;

      try
      {
        isreference = bool.Parse(isreference_value);
      }
      catch { }

      return isreference;
    }

    /// <summary>
    /// Copies the same signature text into both the DigitalSignature child and the ad hoc
    /// DigitalSignature field.
    /// </summary>
    internal void SetDigitalSignature(string signature)
    {
      string xpath = @"./DigitalSignature";
      SetNodeInnerText(xpath, signature);
      SetAdHocPointFieldValue("DigitalSignature", signature);
    }

     /// <summary>
     /// USERVERSION01 sheets get two empty read-only lines, which makes SetSheetDataField return at
     /// once for this field on such sheets. USERVERSION02 sheets read both lines from the ad hoc
     /// fields; other sheets use DataField nodes with per-line ad hoc fallback.
     /// </summary>
     internal SheetDataField GetProjectDescription()
    {
      SheetDataField datafield;

      if (UserSheetVersion01)
      {
        datafield = new SheetDataField("PROJECTDESCRIPTION", 2);
        datafield.TextLines[0].Text = "";
        datafield.TextLines[0].ReadOnly = true;
        datafield.TextLines[1].Text = "";
        datafield.TextLines[1].ReadOnly = true;
        return datafield;
      }
      if (UserSheetVersion02)
      {
        datafield = new SheetDataField("PROJECTDESCRIPTION", 2);
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("ProjectDescription1");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("ProjectDescription2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
        return datafield;
      }

      datafield = GetSheetDataField("PROJECTDESCRIPTION", 2);
      if (datafield.TextLines[0].TextNotFound)
      {
        datafield.TextLines[0].Text = GetAdHocPointFieldValue("ProjectDescription1");
        datafield.TextLines[0].AdHoc = true;
        datafield.TextLines[0].ReadOnly = false;
      }
      if (datafield.TextLines[1].TextNotFound)
      {
        datafield.TextLines[1].Text = GetAdHocPointFieldValue("ProjectDescription2");
        datafield.TextLines[1].AdHoc = true;
        datafield.TextLines[1].ReadOnly = false;
      }

      return datafield;
    }
    #endregion


    #region border block
    /// <summary>
    /// Adds a Cell under ./BorderText whose Text children each pair a find key with its
    /// replacement. rev is normalised through int.Parse, so "03" becomes "3" and the keys are 3A
    /// for rev_date, 3B for rev_by, 3C for rev_description and 3D for the triangle, replaced by
    /// "3[%TRIANGLE%]". If rev is not an integer the prefix is empty and the keys are plain A to D.
    /// </summary>
    internal void SetRevisionBlockText(int sheet_number, string rev, string rev_date, string rev_by, string rev_description)
    {

      int rev_count = 0;
      string rev_string = "";
      try
      {
        rev_count = int.Parse(rev);
        rev_string = rev_count.ToString();
      }
      catch { }
      string rev_date_find_character = rev_string + "A";
      string rev_by_find_character = rev_string + "B";
      string rev_description_find_character = rev_string + "C";
      string rev_triangle_find_character = rev_string + "D";
      string trianlge_replacement_text = rev_string + @"[%TRIANGLE%]";

      XmlNode borderText = SheetNode.SelectSingleNode(@"./BorderText");
      XmlNode cell_node = XmlHelper.CreateChildNode(borderText, "Cell");
      string datafields_xpath = @"./DataFields/";
      XmlNode sheetby_datafield_node = null;
      // Sheet 1 looks for a KEYSHEETBYFIELD DataField and other sheets for PLANSHEETBYFIELD; when
      // that field is absent the cell_id gets the NoBy variant.
      if (sheet_number == 1)
      {
        datafields_xpath += @"DataField[@name='KEYSHEETBYFIELD']";
        sheetby_datafield_node = SheetNode.SelectSingleNode(datafields_xpath);
        if (sheetby_datafield_node == null)
          XmlHelper.AppendAttribute(cell_node, "cell_id", "KeySheetRevisionTextBlockCellNoBy");
        else
          XmlHelper.AppendAttribute(cell_node, "cell_id", "KeySheetRevisionTextBlockCell");
      }
      else
      {
        datafields_xpath += @"DataField[@name='PLANSHEETBYFIELD']";
        sheetby_datafield_node = SheetNode.SelectSingleNode(datafields_xpath);
        if (sheetby_datafield_node == null)
          XmlHelper.AppendAttribute(cell_node, "cell_id", "RevisionTextBlockCellNoBy");
        else
          XmlHelper.AppendAttribute(cell_node, "cell_id", "RevisionTextBlockCell");
      }

      XmlNode text_node = XmlHelper.CreateChildNode(cell_node, "Text");
      XmlHelper.AppendAttribute(text_node, "find", rev_date_find_character);
      XmlHelper.AppendAttribute(text_node, "replace", rev_date);

      text_node = XmlHelper.CreateChildNode(cell_node, "Text");
      XmlHelper.AppendAttribute(text_node, "find", rev_by_find_character);
      XmlHelper.AppendAttribute(text_node, "replace", rev_by);

      text_node = XmlHelper.CreateChildNode(cell_node, "Text");
      XmlHelper.AppendAttribute(text_node, "find", rev_description_find_character);
      XmlHelper.AppendAttribute(text_node, "replace", rev_description);

      text_node = XmlHelper.CreateChildNode(cell_node, "Text");
      XmlHelper.AppendAttribute(text_node, "find", rev_triangle_find_character);
      XmlHelper.AppendAttribute(text_node, "replace", trianlge_replacement_text);

    }
    #endregion border block


    /// <summary>
    /// Writes an edited field back. Values for known field names are mirrored into ad hoc fields on
    /// every sheet, and user-version sheets stop there; other sheets then write into the DataField
    /// nodes chosen by GetSheetDataFieldNodes.
    /// </summary>
    internal void SetSheetDataField(SheetDataField datafield)
    {
      #region if no data in the datafield, do not change anything.
      // A field whose every line is read-only has nothing to write, so it returns before touching
      // ad hoc or DataField storage; fields of other line counts, such as the six-line engineering
      // record, skip this check.
      if (datafield.TextLines.Length == 1)
      {
        if (datafield.TextLines[0].ReadOnly)
          return;
      }

      if (datafield.TextLines.Length == 2)
      {
        if (datafield.TextLines[0].ReadOnly && datafield.TextLines[1].ReadOnly)
          return;
      }
      #endregion

      #region special parsing for user adhoc XML format
      // Names are compared exactly, so only the upper-case names the getters create are mirrored;
      // the two-line names index TextLines[1] and need a two-line field.
      if (datafield.Name=="SHEETNUMBER") 
        SetAdHocPointFieldValue("SheetNumber", datafield.TextLines[0].Text);
      if (datafield.Name=="COUNTY")
      {
        SetAdHocPointFieldValue("County", datafield.TextLines[0].Text);
        SetAdHocPointFieldValue("County2", datafield.TextLines[1].Text);
      }
      if (datafield.Name=="FPI")
      {
        SetAdHocPointFieldValue("FPI", datafield.TextLines[0].Text);
        SetAdHocPointFieldValue("FPI2", datafield.TextLines[1].Text);
      }
      if (datafield.Name=="ROADNUMBER") 
        SetAdHocPointFieldValue("RoadNumber", datafield.TextLines[0].Text);
      if (datafield.Name == "SHEETDESCRIPTION")
      {
        SetAdHocPointFieldValue("SheetDescription1", datafield.TextLines[0].Text);
        SetAdHocPointFieldValue("SheetDescription2", datafield.TextLines[1].Text);
      }
       if (datafield.Name == "PROJECTDESCRIPTION")
      {
         SetAdHocPointFieldValue("ProjectDescription1", datafield.TextLines[0].Text);
         SetAdHocPointFieldValue("ProjectDescription2", datafield.TextLines[1].Text);
      }
      // User-version sheets keep these values only in ad hoc points, so the DataField nodes are
      // not touched.
      if (this.UserSheetVersion01 || this.UserSheetVersion02)
        return;
      #endregion


      #region parsing for regular DataField XML format

      // May set datafield.ReferenceFile when no node has filenumber='0', and returns null when
      // none match.
      XmlNode[] datafield_nodes = this.GetSheetDataFieldNodes(ref datafield);
      if (datafield_nodes == null)
      {
        return;
      }


      if (datafield_nodes.Length <= 0)
        return;

      // Every node written here must already carry text and update attributes; no try guards these
      // assignments, so a missing one throws to the caller.
      if (datafield_nodes.Length == 1)
      {
        if (datafield.TextLines.Length == 1)
        {
          if (!datafield.TextLines[0].ReadOnly)
          {
            datafield_nodes[0].Attributes["text"].Value = datafield.TextLines[0].Text;
            datafield_nodes[0].Attributes["update"].Value = "yes";
          }
          return;
        }
        else //this part is for when there are two lines of text and there is only one datafield node.
        {
          if (datafield.TextLines[0].Text.Length <= 0 && datafield.TextLines[1].Text.Length > 0 && !datafield.TextLines[1].ReadOnly)
          {
            datafield_nodes[0].Attributes["text"].Value = datafield.TextLines[1].Text;
            datafield_nodes[0].Attributes["update"].Value = "yes";
          }
          else
            if (!datafield.TextLines[0].ReadOnly)
            {
              datafield_nodes[0].Attributes["text"].Value = datafield.TextLines[0].Text;
              datafield_nodes[0].Attributes["update"].Value = "yes";
            }
          return;

        }
      }

      // From here there are at least two nodes; the nodes that may receive line text are cleared
      // first so a line written to a different node leaves no stale text behind.
      if (!datafield.TextLines[0].ReadOnly)
      {
        datafield_nodes[0].Attributes["text"].Value = "";
        datafield_nodes[0].Attributes["update"].Value = "yes";
      }
      // A one-line field skips clearing node 1.
      if (datafield.TextLines.Length > 1 && !datafield.TextLines[1].ReadOnly)
      {
        datafield_nodes[1].Attributes["text"].Value = "";
        datafield_nodes[1].Attributes["update"].Value = "yes";
      }

      if (datafield_nodes.Length == 2)
      {
        if (datafield.TextLines.Length == 1)
        {
          if (!datafield.TextLines[0].ReadOnly)
          {
            datafield_nodes[0].Attributes["text"].Value = datafield.TextLines[0].Text;
            datafield_nodes[0].Attributes["update"].Value = "yes";
          }
          return;
        }
        else  //this part is for two datafield_nodes and two text lines
        {
          if (datafield.TextLines[0].Text.Length > 0)
          {
            if (!datafield.TextLines[0].ReadOnly)
            {
              datafield_nodes[1].Attributes["text"].Value = datafield.TextLines[0].Text;
              datafield_nodes[1].Attributes["update"].Value = "yes";
            }
            if (!datafield.TextLines[1].ReadOnly)
            {
              datafield_nodes[0].Attributes["text"].Value = datafield.TextLines[1].Text;
              datafield_nodes[0].Attributes["update"].Value = "yes";
            }
          }
          else
          {
            if (!datafield.TextLines[0].ReadOnly)
            {
              datafield_nodes[0].Attributes["text"].Value = "";
              datafield_nodes[0].Attributes["update"].Value = "yes";
            }
            if (!datafield.TextLines[1].ReadOnly)
            {
              datafield_nodes[1].Attributes["text"].Value = datafield.TextLines[1].Text;
              datafield_nodes[1].Attributes["update"].Value = "yes";
            }
          }
          return;

        }
      }

      // Reached only with three or more nodes, which needs MaxNodeCount above 2 since
      // GetSheetDataFieldNodes caps the count there. Node 2 is blanked regardless of ReadOnly, and
      // both lines are indexed below, so the field must have two lines.
      datafield_nodes[2].Attributes["text"].Value = "";
      datafield_nodes[2].Attributes["update"].Value = "yes";

      #region a datafield with 3 or more nodes
      if (datafield.TextLines[0].Text.Length > 0 && datafield.TextLines[1].Text.Length > 0)
      {
        if (!datafield.TextLines[0].ReadOnly)
        {
          datafield_nodes[2].Attributes["text"].Value = datafield.TextLines[0].Text;
          datafield_nodes[2].Attributes["update"].Value = "yes";
        }
        if (!datafield.TextLines[1].ReadOnly)
        {
          datafield_nodes[0].Attributes["text"].Value = datafield.TextLines[1].Text;
          datafield_nodes[0].Attributes["update"].Value = "yes";
        }
      }
      else if (datafield.TextLines[0].Text.Length > 0)
      {
        if (!datafield.TextLines[0].ReadOnly)
        {
          datafield_nodes[1].Attributes["text"].Value = datafield.TextLines[0].Text;
          datafield_nodes[1].Attributes["update"].Value = "yes";
        }
      }
      else
      {
        if (!datafield.TextLines[1].ReadOnly)
        {
          datafield_nodes[1].Attributes["text"].Value = datafield.TextLines[1].Text;
          datafield_nodes[1].Attributes["update"].Value = "yes";
        }
      }
      #endregion

      #endregion

    }

    private SheetDataField GetSheetDataField(string datafield_name, int datafield_linecount)
    {
      #region get single or double line sheet datafield
      int i = 0;

      SheetDataField datafield = new SheetDataField(datafield_name, datafield_linecount);

      XmlNode[] datafield_nodes = this.GetSheetDataFieldNodes(ref datafield);

      if (datafield_nodes == null)
        return datafield;

      if (datafield_nodes.Length <= 0)
        return datafield;


      string[] datafield_node_text_values = new string[datafield_nodes.Length];
      for (i = 0; i < datafield_nodes.Length; i++)
      {
        // Every node must carry a text attribute; values are trimmed, and a missing attribute
        // throws out of this method.
        datafield_node_text_values[i] = datafield_nodes[i].Attributes["text"].Value.Trim();
      }

      //if there is only one XmlNode for the given datafield
      //then it is totally independent of whether it is designated for single line or two line data fields.
      datafield.TextLines[0].Text = datafield_node_text_values[0];
      // A one-line field keeps node 0 even when more nodes were returned.
      datafield.TextLines[0].TextNotFound = false;

      //following 2 cases: two line datafield with just two nodes... two line datafield with three nodes
      if (datafield_linecount == 2 && datafield_nodes.Length == 2)
      {
        if (datafield_node_text_values[1].Length > 0)
        {
          datafield.TextLines[0].Text = datafield_node_text_values[1];
          datafield.TextLines[1].Text = datafield_node_text_values[0];
        }
        else
        {
          datafield.TextLines[0].Text = datafield_node_text_values[0];
          datafield.TextLines[1].Text = "";
        }

        datafield.TextLines[1].TextNotFound = false;
      }
      if (datafield_linecount == 2 && datafield_nodes.Length > 2)
      {
        if (datafield_node_text_values[0].Length > 0 || datafield_node_text_values[2].Length > 0)
        {
          if (datafield_node_text_values[0].Length > 0)
          {
            datafield.TextLines[1].Text = datafield_node_text_values[0];
            datafield.TextLines[0].Text = datafield_node_text_values[2];
          }
          else
          {
            datafield.TextLines[0].Text = datafield_node_text_values[2];
            datafield.TextLines[1].Text = "";
          }
        }
        else
        {
          datafield.TextLines[0].Text = datafield_node_text_values[1];
          datafield.TextLines[1].Text = "";
        }

        datafield.TextLines[1].TextNotFound = false;
      }
      #endregion


      #region if this is a reference file and there are non-empty text values, make the text field readonly
      // Dashes and spaces alone do not count as text, so a reference line of "- -" leaves the
      // field editable while "A-1" locks it.
      bool lines_have_text = false;
      if (datafield.ReferenceFile)
      {
        for (i = 0; i < datafield.TextLines.Length; i++)
        {
          string datafield_line = datafield.TextLines[i].Text.Trim();
          datafield_line = datafield_line.Trim('-', ' ');
          if (datafield_line.Length > 0)
          {
            lines_have_text = true;
            break;
          }
        }
      }
      // Only raises ReadOnly, never clears a flag already set.
      for (i = 0; i < datafield.TextLines.Length; i++)
      {
        if (!datafield.TextLines[i].ReadOnly)
          datafield.TextLines[i].ReadOnly = lines_have_text;
      }
      if ((datafield.TextLines.Length > 1) && (datafield_node_text_values.Length == 1))
        datafield.TextLines[1].ReadOnly = true;
      #endregion

      return datafield;
    }


    /// <summary>
    /// Internal routine for getting the sheet's datafield XmlNodes
    /// Will return at most datafield.MaxNodeCount of the best XmlNodes for a datafield.
    /// </summary>
    /// <param name="datafield">DataField Name.</param>
    /// <returns>XmlNode of the DataField</returns>
    private XmlNode[] GetSheetDataFieldNodes(ref SheetDataField datafield)
    {
      // A non-positive cap returns null, which callers treat like no nodes.
      if (datafield.MaxNodeCount <= 0)
        return null;

      //check first for the datafields nodes that are not from reference files, indicated by an attibutevalue for the "filenumber" of "0".
      string datafield_xpath = @"./DataFields/DataField[@name='" + datafield.Name + @"' and @filenumber='0']";
      XmlNodeList datafield_nodes = this.SheetNode.SelectNodes(datafield_xpath);

      // Nodes with filenumber='0' take priority; only when none exist is every node of that name
      // accepted and the field flagged as from reference files, which GetSheetDataField uses for
      // its read-only rule. The name goes into the XPath literal as is.
      if (datafield_nodes == null || datafield_nodes.Count <= 0)
      {
        datafield_xpath = @"./DataFields/DataField[@name='" + datafield.Name + @"']";
        datafield_nodes = this.SheetNode.SelectNodes(datafield_xpath);
        if (datafield_nodes != null && datafield_nodes.Count > 0)
        {
          datafield.ReferenceFile = true;
        }
        else
          return null;
      }

      if (datafield_nodes.Count <= 0)
        return null;

      // A single match is returned whatever the cap, without sorting.
      if (datafield_nodes.Count == 1)
        return new XmlNode[] { datafield_nodes[0] };


      ArrayList sorted_datafield_nodes = this.SortDatafieldNodes(datafield_nodes);

      // With a cap of 1 the node with the lowest y after sorting is returned.
      if (datafield.MaxNodeCount == 1)
        return new XmlNode[] { (XmlNode)sorted_datafield_nodes[0] };

      //get the number to return, it's either datafield.maxnodecount
      //or the total number of known nodes, whichever is less.
      int number_of_return_nodes = 0;
      if (sorted_datafield_nodes.Count > datafield.MaxNodeCount)
        number_of_return_nodes = datafield.MaxNodeCount;
      else
        number_of_return_nodes = sorted_datafield_nodes.Count;

      //get the first found primary_location="top" or "bottom", and use it for entire comparison,
      //will not mix and match.
      string known_primary_location = "BOTTOM";
      // The scan covers only the nodes that will be returned; any value other than exactly
      // "BOTTOM" switches the order to TOP.
      for (int known = 0; known < number_of_return_nodes; known++)
      {
        XmlNode node = (XmlNode)sorted_datafield_nodes[known];
        string primary_location = XmlHelper.GetAttributeValue(node, "primary_location");
        if (primary_location != "BOTTOM")
        {
          known_primary_location = "TOP";
          break;
        }
      }

      //set up the return value, the number is either datafield.maxnodecount
      //or the total number of known nodes, whichever is less.
      XmlNode[] return_nodes = new XmlNode[number_of_return_nodes];
      // TOP keeps ascending y order and BOTTOM reverses it. For sorted y values 10, 20, 30 and a
      // cap of 2, TOP returns the nodes at 10 then 20 and BOTTOM returns 20 then 10; the
      // truncation keeps the lowest-y nodes either way.
      for (int known = 0; known < number_of_return_nodes; known++)
      {
        if (known_primary_location == "TOP")
        {
          return_nodes[known] = (XmlNode)sorted_datafield_nodes[known];
        }
        else    //the primary location is at the bottom
        {
          return_nodes[number_of_return_nodes - known - 1] = (XmlNode)sorted_datafield_nodes[known];
        }
      }

      return return_nodes;
    }

    /// <summary>
    /// return the datafield nodes sorted by increased y value
    /// in their return order.
    /// </summary>
    private ArrayList SortDatafieldNodes(XmlNodeList datafield_nodes)
    {
      // Builds the list by insertion, each node going before the first entry with a larger y. y is
      // read with double.Parse under the current culture, so a missing or non-numeric value throws
      // out of this method; the first node's y is parsed only when a later node is compared with
      // it.
      ArrayList sorted = new ArrayList();

      foreach (XmlNode node in datafield_nodes)
      {
        int known_count = sorted.Count;

        if (known_count <= 0)
          sorted.Add(node);
        else
        {
          string node_componentid = XmlHelper.GetAttributeValue(node, "component");
          string node_y = XmlHelper.GetAttributeValue(node, "y");
          double node_y_value = double.Parse(node_y);

          bool add_node = true;
          for (int i = 0; i < known_count; i++)
          {
            XmlNode node_i = (XmlNode)sorted[i];
            string node_i_componentid = XmlHelper.GetAttributeValue(node_i, "component");
            string node_i_text = XmlHelper.GetAttributeValue(node_i, "text");
            string node_i_y = XmlHelper.GetAttributeValue(node_i, "y");
            double node_i_y_value = double.Parse(node_i_y);

            if (node_y_value < node_i_y_value)
            {
              sorted.Insert(i, node);
              add_node = false;
              break;
            }
            else if (node_y_value == node_i_y_value)
            {
              // A node at the same y as an entry is not appended: an entry with both component and
              // text is kept, and otherwise a new node with a component replaces it in place.
              add_node = false;
              if (node_i_componentid.Length > 0 && node_i_text.Length > 0)
              {
                break;
              }
              else if (node_componentid.Length > 0)
              {
                sorted[i] = node;
                break;
              }
            }
          }
          if (add_node)
            sorted.Add(node);
        }
      }
      return sorted;
    }


    #endregion
  }


  #region helper classes
  /// <summary>
  /// SheetDataField class, common sheet dataFields
  /// have a text value and a flag for whether the text was found in an xml node
  /// collected plurally, these can be interpreted as a single or two line text field.
  /// </summary>
  public class SheetDataField
  {
    #region fields
    /// <summary>
    /// Default cap of two nodes per field; GetSheetDataFieldNodes returns at most this many, and
    /// GetEngineeringRecordText raises it to six.
    /// </summary>
    public int MaxNodeCount = 2;
    /// <summary>
    /// Set by GetSheetDataFieldNodes when the field's nodes lack filenumber='0'; drives the
    /// read-only rule in GetSheetDataField.
    /// </summary>
    public bool ReferenceFile = false;
    private DatafieldTextLine[] textlines = null;
    private string name = "";
    #endregion fields


    #region constructors
    /// <summary>
    /// Leaves TextLines null, so LineCount reports 0 until TextLines is assigned.
    /// </summary>
    public SheetDataField() { }

    /// <summary>
    /// Each line starts with empty text, TextNotFound true and editable.
    /// </summary>
    public SheetDataField(string name, int linecount)
    {
      this.name = name;
      this.textlines = new DatafieldTextLine[linecount];
      for (int i = 0; i < linecount; i++)
      {
        this.textlines[i] = new DatafieldTextLine();
      }
    }
    #endregion


    #region properties
    public string Name
    {
      get { return this.name; }
      set { this.name = value; }
    }
    public DatafieldTextLine[] TextLines
    {
      get { return this.textlines; }
      set { this.textlines = value; }
    }

    public int LineCount
    {
      get
      {
        int textlines_length = 0;
        if (this.textlines != null)
          textlines_length = this.textlines.Length;
        return textlines_length;
      }
    }
    #endregion

  }

  /// <summary>
  /// Holds one line of a SheetDataField with the flags the getters and SetSheetDataField consult.
  /// </summary>
  public class DatafieldTextLine
  {
    public string Text = "";
    /// <summary>
    /// Starts true and is cleared by GetSheetDataField for lines it fills from nodes; the getters
    /// use it to decide the ad hoc fallback.
    /// </summary>
    public bool TextNotFound = true;
    /// <summary>
    /// SetSheetDataField skips read-only lines, and skips the whole write when every line of a one-
    /// or two-line field is read-only.
    /// </summary>
    public bool ReadOnly = false;
    /// <summary>
    /// Marks a line whose text came from an ad hoc point field rather than a DataField node.
    /// </summary>
    public bool AdHoc = false;
  }
  #endregion helper classes
}
