using System;
using System.Xml;

namespace BRIVABEX.SheetInfo.XmlWrappers
{
    namespace NavigatorIndex
    {
        namespace SheetNode
        {
            /// <summary>
            /// Class that extends the BaseWrapper class
            /// for the Sheet node in the navigator index.
            /// </summary>
            public class Version02 : BaseWrapper
            {
                /// <summary>
                /// Class constructor.
                /// </summary>
                /// <param name="sheet_node">The Sheet node to be wrapped.</param>
                public Version02(XmlNode sheet_node)
                {
                    // Every getter and setter resolves its XPath relative to this node, so the
                    // wrapper must be given the SheetMetadata element itself and not the document
                    // or a parent.
                    this.SheetNode = sheet_node;
                }

                /// <summary>
                /// Method to return the Sheet Number.
                /// </summary>
                /// <returns>String containing the sheet number.</returns>
                public string GetSheetNumber()
                {
                    // This layout keeps each field as a flat child element (./SheetNumber), unlike
                    // the Version01 layout, which nests it under ./Sheet/Number.
                    return this.GetNodeInnerText("./SheetNumber");
                }

                /// <summary>
                /// Method to set the Sheet Number.
                /// </summary>
                /// <param name="sheet_number">The Sheet Number.</param>
                public void SetSheetNumber(string sheet_number)
                {
                    this.SetNodeInnerText("./SheetNumber", sheet_number);
                }

                /// <summary>
                /// Method to return the Obsolete flag.
                /// </summary>
                /// <returns>Boolean value.</returns>
                public bool GetObsolete()
                {
                    string val = this.GetNodeInnerText("./Obsolete");
                    // Any case of "yes" counts as true. Any other text, including "no" or an empty
                    // string, reads as false.
                    if (val.ToUpper() == "YES") return true;
                    return false;
                }

                /// <summary>
                /// Method to set the Obsolete flag.
                /// </summary>
                /// <param name="obsolete">Boolean value.</param>
                public void SetObsolete(bool obsolete)
                {
                    // Writes lowercase "yes" or "no". The getter accepts either case, so files
                    // written with other casing still read correctly.
                    if (obsolete) this.SetNodeInnerText("./Obsolete", "yes");
                    else this.SetNodeInnerText("./Obsolete", "no");
                }

                /// <summary>
                /// Method to return the Digital Signature flag.
                /// </summary>
                /// <returns>Boolean value.</returns>
                public bool GetDigitalSignature()
                {
                    string val = this.GetNodeInnerText("./DigitalSignature");
                    // Same rule as the Obsolete flag: only "yes" in any case gives true.
                    if (val.ToUpper() == "YES") return true;
                    return false;
                }

                /// <summary>
                /// Method to set the Digital Signature flag.
                /// </summary>
                /// <param name="digital_signature">Boolean value.</param>
                public void SetDigitalSignature(bool digital_signature)
                {
                    // Stored as lowercase "yes" or "no" text, not as an XML boolean.
                    if (digital_signature) this.SetNodeInnerText("./DigitalSignature", "yes");
                    else this.SetNodeInnerText("./DigitalSignature", "no");
                }

                /// <summary>
                /// Method to return the Sheet Description (complete) value.
                /// </summary>
                /// <returns>String containing the Sheet Description (complete) value.</returns>
                public string GetSheetDescription()
                {
                    // This is the combined text built by SetSheetDescription. The separate lines
                    // are kept as the line1 and line2 attributes of the same element.
                    return this.GetNodeInnerText("./SheetDescription");
                }

                /// <summary>
                /// Method to return the Sheet Description Line 1 value.
                /// </summary>
                /// <returns>String containing the Sheet Description Line 1 value.</returns>
                public string GetSheetDescriptionLine1()
                {
                    // Returns the trimmed first line exactly as SetSheetDescription stored it.
                    return this.GetNodeAttributeValue("./SheetDescription", "line1");
                }

                /// <summary>
                /// Method to return the Sheet Description Line 2 value.
                /// </summary>
                /// <returns>String containing the Sheet Description Line 2 value.</returns>
                public string GetSheetDescriptionLine2()
                {
                    return this.GetNodeAttributeValue("./SheetDescription", "line2");
                }

                /// <summary>
                /// Method to set the Sheet Description.
                /// </summary>
                /// <param name="line1">Line 1 of the descriptionn.</param>
                /// <param name="line2">Line 2 of the descriptionn.</param>
                public void SetSheetDescription(string line1, string line2)
                {
                    // The inner text holds both lines joined by one space and is kept in step with
                    // the line1 and line2 attributes. For example, " Plan " and "Profile" give
                    // line1 "Plan", line2 "Profile" and text "Plan Profile".
                    string desc = "";
                    // Both arguments must be non-null because Trim is called on them directly. The
                    // trimmed values are also the ones stored in the attributes.
                    line1 = line1.Trim();
                    line2 = line2.Trim();
                    if (line1.Length > 0) desc = line1;
                    if (line2.Length > 0)
                    {
                        // The space is added only when both lines are non-empty. An empty line1
                        // with line2 "Profile" gives "Profile" with no leading space, and two
                        // empty lines give an empty description.
                        if (desc.Length > 0) desc = desc + " ";
                        desc = desc + line2;
                    }
                    // The attributes are written before the combined text, so all three values on
                    // the element are updated by one call.
                    this.SetNodeAttributeValue("./SheetDescription", "line1", line1);
                    this.SetNodeAttributeValue("./SheetDescription", "line2", line2);
                    this.SetNodeInnerText("./SheetDescription", desc);
                }

                /// <summary>
                /// Method to return the Project Description (complete) value.
                /// </summary>
                /// <returns>String containing the Project Description (complete) value.</returns>
                public string GetProjectDescription()
                {
                    // This is the combined text built by SetProjectDescription from the two
                    // trimmed lines.
                    return this.GetNodeInnerText("./ProjectDescription");
                }

                /// <summary>
                /// Method to return the Project Description Line 1 value.
                /// </summary>
                /// <returns>String containing the Project Description Line 1 value.</returns>
                public string GetProjectDescriptionLine1()
                {
                    return this.GetNodeAttributeValue("./ProjectDescription", "line1");
                }

                /// <summary>
                /// Method to return the Project Description Line 2 value.
                /// </summary>
                /// <returns>String containing the Project Description Line 2 value.</returns>
                public string GetProjectDescriptionLine2()
                {
                    return this.GetNodeAttributeValue("./ProjectDescription", "line2");
                }

                /// <summary>
                /// Method to set the Project Description.
                /// </summary>
                /// <param name="line1">Line 1 of the descriptionn.</param>
                /// <param name="line2">Line 2 of the descriptionn.</param>
                public void SetProjectDescription(string line1, string line2)
                {
                    // This joins the lines the same way as the sheet description. "Main St" and ""
                    // gives "Main St", and "A" and "B" gives "A B". Null lines throw when Trim is
                    // called.
                    string desc = "";
                    line1 = line1.Trim();
                    line2 = line2.Trim();
                    if (line1.Length > 0) desc = line1;
                    if (line2.Length > 0)
                    {
                        if (desc.Length > 0) desc = desc + " ";
                        desc = desc + line2;
                    }
                    this.SetNodeAttributeValue("./ProjectDescription", "line1", line1);
                    this.SetNodeAttributeValue("./ProjectDescription", "line2", line2);
                    this.SetNodeInnerText("./ProjectDescription", desc);
                }

                /// <summary>
                /// Method to return the County 1 value.
                /// </summary>
                /// <returns>String containing the County 1 value.</returns>
                public string GetCounty1()
                {
                    // County 1 and County 2 are separate child elements, not attributes of a
                    // single County node.
                    return this.GetNodeInnerText("./County1");
                }

                /// <summary>
                /// Method to return the County 2 value.
                /// </summary>
                /// <returns>String containing the County 2 value.</returns>
                public string GetCounty2()
                {
                    return this.GetNodeInnerText("./County2");
                }

                /// <summary>
                /// Method to set the County 1 value.
                /// </summary>
                /// <param name="county1">String containing the County 1 value.</param>
                public void SetCounty1(string county1)
                {
                    this.SetNodeInnerText("./County1", county1);
                }

                /// <summary>
                /// Method to set the CountY 2 value.
                /// </summary>
                /// <param name="county2">String containing the CountY 2 value.</param>
                public void SetCounty2(string county2)
                {
                    this.SetNodeInnerText("./County2", county2);
                }

                /// <summary>
                /// Method to set the County values.
                /// </summary>
                /// <param name="county1">String containing the County 1 value.</param>
                /// <param name="county2">String containing the County 2 value.</param>
                public void SetCounty(string county1, string county2)
                {
                    // Writes both counties in one call, with the same result as calling SetCounty1
                    // and then SetCounty2.
                    this.SetNodeInnerText("./County1", county1);
                    this.SetNodeInnerText("./County2", county2);
                }

                /// <summary>
                /// Method to return the FPI 1 value.
                /// </summary>
                /// <returns>String containing the FPI 1 value.</returns>
                public string GetFPI1()
                {
                    // The two FPI values are stored as separate elements in the same way as the
                    // counties.
                    return this.GetNodeInnerText("./FPI1");
                }

                /// <summary>
                /// Method to return the FPI 2 value.
                /// </summary>
                /// <returns>String containing the FPI 2 value.</returns>
                public string GetFPI2()
                {
                    return this.GetNodeInnerText("./FPI2");
                }

                /// <summary>
                /// Method to set the FPI 1 value.
                /// </summary>
                /// <param name="FPI1">String containing the FPI 1 value.</param>
                public void SetFPI1(string FPI1)
                {
                    this.SetNodeInnerText("./FPI1", FPI1);
                }

                /// <summary>
                /// Method to set the FPI 2 value.
                /// </summary>
                /// <param name="FPI2">String containing the FPI 2 value.</param>
                public void SetFPI2(string FPI2)
                {
                    this.SetNodeInnerText("./FPI2", FPI2);
                }

                /// <summary>
                /// Method to set the FPI values.
                /// </summary>
                /// <param name="FPI1">String containing the FPI 1 value.</param>
                /// <param name="FPI2">String containing the FPI 2 value.</param>
                public void SetFPI(string FPI1, string FPI2)
                {
                    // Sets both FPI elements. Either value may be empty, and no joining is done,
                    // unlike the descriptions.
                    this.SetNodeInnerText("./FPI1", FPI1);
                    this.SetNodeInnerText("./FPI2", FPI2);
                }

                /// <summary>
                /// Method to return the State Road Number.
                /// </summary>
                /// <returns>String containing the State Road Number.</returns>
                public string GetStateRoadNumber()
                {
                    return this.GetNodeInnerText("./StateRoadNumber");
                }

                /// <summary>
                /// Method to set the State Road Number.
                /// </summary>
                /// <param name="state_road_number">The State Road Number.</param>
                public void SetStateRoadNumber(string state_road_number)
                {
                    this.SetNodeInnerText("./StateRoadNumber", state_road_number);
                }

                /// <summary>
                /// Method to return the Sheet Component.
                /// </summary>
                /// <returns>String containing the Sheet Component.</returns>
                public string GetSheetComponent()
                {
                    // Returns only the element text. The sequence is an attribute of the same
                    // element and is read with GetSheetComponentSequence.
                    return this.GetNodeInnerText("./SheetComponent");
                }

                /// <summary>
                /// Method to return the Sheet Component Sequence.
                /// </summary>
                /// <returns>String containing the Sheet Component Sequence.</returns>
                public string GetSheetComponentSequence()
                {
                    // The sequence is kept as a string attribute, so no numeric check or ordering
                    // is applied here.
                    return this.GetNodeAttributeValue("./SheetComponent", "sequence");
                }

                /// <summary>
                /// Method to set the Sheet Component.
                /// </summary>
                /// <param name="sheet_component">The Sheet Component.</param>
                public void SetSheetComponent(string sheet_component)
                {
                    // Setting the text of the SheetComponent element leaves its sequence attribute
                    // in place.
                    this.SetNodeInnerText("./SheetComponent", sheet_component);
                }

                /// <summary>
                /// Method to set the Sheet Component Sequence.
                /// </summary>
                /// <param name="sheet_component_sequence">The Sheet Component Sequence.</param>
                public void SetSheetComponentSequence(string sheet_component_sequence)
                {
                    // The sequence is written independently of the component text, so callers set
                    // both when a sheet moves to another component.
                    this.SetNodeAttributeValue("./SheetComponent", "sequence", sheet_component_sequence);
                }

                /// <summary>
                /// Method to return the Sheet Type.
                /// </summary>
                /// <returns>String containing the Sheet Type.</returns>
                public string GetSheetType()
                {
                    return this.GetNodeInnerText("./SheetType");
                }

                /// <summary>
                /// Method to set the Sheet Type.
                /// </summary>
                /// <param name="sheet_type">The Sheet Type.</param>
                public void SetSheetType(string sheet_type)
                {
                    this.SetNodeInnerText("./SheetType", sheet_type);
                }

                //Sheet Locatation Plot Shape Points
                /// <summary>
                /// Method to return the plot sheet location point for the given point number.
                /// </summary>
                /// <param name="point_number">Point number (1 - 4).</param>
                /// <returns>X, Y, and Z values for the given point.</returns>
                public string GetPlotPoint(int point_number)
                {
                    // The point number selects one of the four corner Point nodes of the plot
                    // shape. GetPointXYZ returns that point's X, Y and Z as one string.
                    return this.GetPointXYZ("./SheetLocation/Plot/Shape/Point", point_number);
                }

                /// <summary>
                /// Method to set the plot sheet location point for the given point number.
                /// </summary>
                /// <param name="point_number">Point number (1 - 4).</param>
                /// <param name="x">X value for the given point.</param>
                /// <param name="y">Y value for the given point.</param>
                /// <param name="z">Z value for the given point.</param>
                public void SetPlotPoint(int point_number, string x, string y, string z)
                {
                    // Coordinates are passed and stored as strings, so no numeric parsing or
                    // rounding happens here.
                    this.SetPointXYZ("./SheetLocation/Plot/Shape/Point", point_number, x, y, z);
                }

                /// <summary>
                /// Method to return the State Plane sheet location point for the given point number.
                /// </summary>
                /// <param name="point_number">Point number (1 - 4).</param>
                /// <returns>X, Y, and Z values for the given point.</returns>
                public string GetStatePlanePoint(int point_number)
                {
                    // The state plane shape has its own four points under StatePlane, separate
                    // from the plot shape under Plot.
                    return this.GetPointXYZ("./SheetLocation/StatePlane/Shape/Point", point_number);
                }

                /// <summary>
                /// Method to set the State Plane sheet location point for the given point number.
                /// </summary>
                /// <param name="point_number">Point number (1 - 4).</param>
                /// <param name="x">X value for the given point.</param>
                /// <param name="y">Y value for the given point.</param>
                /// <param name="z">Z value for the given point.</param>
                public void SetStatePlanePoint(int point_number, string x, string y, string z)
                {
                    // Writes one corner of the state plane shape. All four are set in turn to
                    // describe the full sheet outline.
                    this.SetPointXYZ("./SheetLocation/StatePlane/Shape/Point", point_number, x, y, z);
                }
            }
        }
    }
}
