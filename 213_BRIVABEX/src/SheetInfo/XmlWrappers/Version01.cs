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
            public class Version01 : BaseWrapper
            {
                /// <summary>
                /// Class constructor.
                /// </summary>
                /// <param name="sheet_node">The Sheet node to be wrapped.</param>
                public Version01(XmlNode sheet_node)
                {
                    // Every path below is relative to this node, so the wrapper must be given the
                    // sheet element itself.
                    this.SheetNode = sheet_node;
                }

                /// <summary>
                /// Method to return the Sheet Number.
                /// </summary>
                /// <returns>String containing the sheet number.</returns>
                public string GetSheetNumber()
                {
                    // This layout nests the number under ./Sheet/Number. The Version02 layout
                    // keeps it as a flat ./SheetNumber element.
                    return this.GetNodeInnerText("./Sheet/Number");
                }

                /// <summary>
                /// Method to set the Sheet Number.
                /// </summary>
                /// <param name="sheet_number">The Sheet Number.</param>
                public void SetSheetNumber(string sheet_number)
                {
                    // Writes the nested ./Sheet/Number element.
                    this.SetNodeInnerText("./Sheet/Number", sheet_number);
                }

                /// <summary>
                /// Method to return the Sheet Description.
                /// </summary>
                /// <returns>String containing the description.</returns>
                public string GetSheetDescription()
                {
                    // This layout keeps only a combined description under ./Description/Complete,
                    // with no separate lines and no setter.
                    return this.GetNodeInnerText("./Description/Complete");
                }

                //Sheet Locatation Plot Shape Points
                /// <summary>
                /// Method to return the plot sheet location point for the given point number.
                /// </summary>
                /// <param name="point_number">Point number (1 - 4).</param>
                /// <returns>X, Y, and Z values for the given point.</returns>
                public string GetPlotPoint(int point_number)
                {
                    // The point number selects one of the four corners. The SheetLocation paths
                    // are the same as in the Version02 layout.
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
                    // Coordinates are stored as strings, with no numeric parsing here.
                    this.SetPointXYZ("./SheetLocation/Plot/Shape/Point", point_number, x, y, z);
                }

                /// <summary>
                /// Method to return the State Plane sheet location point for the given point number.
                /// </summary>
                /// <param name="point_number">Point number (1 - 4).</param>
                /// <returns>X, Y, and Z values for the given point.</returns>
                public string GetStatePlanePoint(int point_number)
                {
                    // The state plane corners are kept apart from the plot corners under their own
                    // StatePlane shape.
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
                    // Writes one state plane corner. Callers set all four to describe the sheet
                    // outline.
                    this.SetPointXYZ("./SheetLocation/StatePlane/Shape/Point", point_number, x, y, z);
                }
            }
        }
    }
}
