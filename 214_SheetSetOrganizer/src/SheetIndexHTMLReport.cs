/*
 * Writes an HTML sheet index for a project. CreateSheetIndexHTMLFile deletes any existing file at
 * ProjectRoot\sheetNDXName, has CreateSheetNdxContentsString build the whole page in memory, and
 * writes it in one pass. The builder reads the project properties XML under the project root's
 * _meta_info folder. It emits a table of contents of distinct component names, then project
 * description tables, then one link per non-obsolete sheet under a heading anchor for its
 * component. Both methods read ProjectRoot from Program.mainForm, so that form must exist before
 * either is called. Any exception during delete, build or write is caught and reported as false.
 */
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Common.Xml;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

namespace SheetSetOrganizer
{
    class SheetIndexHTMLReport
    {
        /// <summary>
        /// Actually calls functions to generate the HTML file, and create it.
        /// </summary>
        public bool CreateSheetIndexHTMLFile(List<ECSO_SheetData> sheetDataList, string sheetNDXName, bool IsStrungProject)
        {
            StringBuilder sbSheetNdxContents = new StringBuilder() { };
            // The report goes directly into the project root; a root R and a name N give R\N.
            string sheetNdxFilePath = SheetSetOrganizer.Program.mainForm.ProjectRoot + @"\" + sheetNDXName;

            try
            {
                // Deleting first matters because FileMode.OpenOrCreate does not truncate, so
                // shorter content written over an existing larger file would leave the tail of the
                // old report behind.
                if (File.Exists(sheetNdxFilePath))
                    File.Delete(sheetNdxFilePath);

                // Building happens inside the try, so a missing or unreadable properties file also
                // ends in a false return; by then an old report has already been deleted.
                sbSheetNdxContents = CreateSheetNdxContentsString(sheetDataList, IsStrungProject);

                using (FileStream fileStream = new FileStream(sheetNdxFilePath, FileMode.OpenOrCreate, FileAccess.Write))
                {
                    using (StreamWriter fileWriter = new StreamWriter(fileStream))
                    {
                        fileWriter.Write(sbSheetNdxContents);
                        fileWriter.Flush();
                    }
                }
            }
            catch (Exception e)
            {
                e.Message.ToString();
                // False covers every failure path, including delete, deserialization, building and
                // writing; the exception itself is not passed on.
                return false;
            }

            return true;
        }

        /// <summary>
        /// Builds the HTML contents.
        /// </summary>
        private StringBuilder CreateSheetNdxContentsString(List<ECSO_SheetData> sheetDataList, bool isStrungProject)
        {
            // Deserialization of the fixed ProjectProperties.xml path throws to the caller's catch
            // if the file is missing or malformed.
            ProjectPropertiesXmlData projProperties = ProjectPropertiesXmlData.DeserializeProjectPropertiesXMLFile(SheetSetOrganizer.Program.mainForm.ProjectRoot + @"\_meta_info\ProjectProperties.xml");
            StringBuilder sbReportString = new StringBuilder();
            // Holds distinct component names in first-seen order; for sheets in components A, B,
            // A, C it becomes A, B, C.
            List<string> compKeysOrderedList = new List<string>();

            // Order the sheets
            foreach (ECSO_SheetData sheetData in sheetDataList)
            {
                if (!compKeysOrderedList.Contains(sheetData.ComponentName))
                {
                    compKeysOrderedList.Add(sheetData.ComponentName);
                }
            }

            // Add the HTML tags

            sbReportString.Append("<!DOCTYPE HTML PUBLIC \"-//W3C//DTD HTML 4.0 Transitional//EN\">\n");
            sbReportString.Append("<html>\n");
            sbReportString.Append("<head>\n");
            sbReportString.Append("<title>Project Index</title>\n");
            sbReportString.Append("</head>\n");
            sbReportString.Append("<body><font face='Arial'>");

            // Start the file adding Title of HTML file
            sbReportString.Append("<center><font size='6'>Plans Sheet Index File Report</font></center>");
            sbReportString.Append("<br/>");
            sbReportString.Append("<hr/>");
            sbReportString.Append("<br/>");
            sbReportString.Append("<center><font size='3'><b>Table of Contents</b></font></center>");
            sbReportString.Append("<hr color='black' size='2' width = '60%'>");
            // Create the table of contents, from the list that was ordered properly.
            foreach (string component in compKeysOrderedList)
            {
                // Each entry targets the anchor written when the sheet list reaches that
                // component, so the href and the anchor name must use the same text.
                sbReportString.Append("<a href='#" + component + "'>" + "<font size='3'>" + "<center><b>" + component + "</b></center>" + "</font></a>");
            }
            sbReportString.Append("<hr color='black' size='2' width = '60%'>");
            sbReportString.Append("<br/>");
            sbReportString.Append("<font face=\"Arial\" xmlns:PELTELINCounties=\"PELTELINCountyNumberToCountyName\">");

            // Add catalog main description

            sbReportString.Append("<table border=\"0\">");
            sbReportString.Append("<tr><td nowrap=\"\"><b><font size=\"+1\"><u>Project Description</u></font></b></td></tr>");
            sbReportString.Append("<tr><td nowrap=\"\" width=\"200\"><b>Financial ID Number:</b></td>");
            sbReportString.Append("<td>" + projProperties.GetFinancialIdentificationNumber() + "</td>");
            sbReportString.Append("<td nowrap=\"\"></td></tr>");
            sbReportString.Append("<tr></tr>");
            sbReportString.Append("<tr><td nowrap=\"\" width=\"200\"><b>Federal Aid Number:</b></td>");
            sbReportString.Append("<td nowrap=\"\">Route: " + projProperties.FederalAidNumber.Route + "</td></tr>");
            sbReportString.Append("<tr><td></td><td nowrap=\"\">Improvement: " + projProperties.FederalAidNumber.Improvement + "</td></tr>");
            sbReportString.Append("<tr><td></td><td nowrap=\"\">Type: " + projProperties.FederalAidNumber.Type + "</td></tr>");
            sbReportString.Append("</table>");

            // Add details about the project and add this to simple HTML file

            sbReportString.Append("<table border=\"0\">");
            sbReportString.Append("<tr>");
            sbReportString.Append("<td nowrap=\"\" width=\"200\"><b>Location: </b></td>");
            sbReportString.Append("<td nowrap=\"\">Designation: </td>");

            sbReportString.Append("<tr><td></td>");
            sbReportString.Append("<td nowrap=\"\">State Roads: ");
            // Takes care of putting a comma between entries.
            int totalStateRoads = projProperties.StateRoads.StateRoad.Count;
            // Counts roads as they are written so the last one gets no trailing comma; roads 10,
            // 20, 30 produce "10, 20, 30", one road is written bare, and an empty list writes
            // nothing.
            int currentStateRoad = 0;
            foreach (ProjectPropertiesXmlData.StateRoadXmlData stateRoad in projProperties.StateRoads.StateRoad)
            {
                currentStateRoad++;
                string strStateRoad = stateRoad.StateRoadNumber;
                if (totalStateRoads > 1 && currentStateRoad != totalStateRoads)
                {
                    sbReportString.Append(strStateRoad + ", ");
                }
                else
                {
                    sbReportString.Append(strStateRoad);
                }
            }
            // End of state road commas between entries
            sbReportString.Append("</td></tr>");
            sbReportString.Append("<tr><td></td>");
            sbReportString.Append("<td nowrap=\"\">Segments:</td>");

            sbReportString.Append("</tr><tr><td></td>");
            sbReportString.Append("<td>");

            sbReportString.Append("<table border=\"0\" cellspacing=\"5\">");
            sbReportString.Append("<tr align=\"center\"><td><u>County Name</u></td>");
            sbReportString.Append("<td><u>Begining MilePost</u></td>");
            sbReportString.Append("<td><u>Ending MilePost</u></td></tr>");
            sbReportString.Append("<tr align=\"center\"><td align=\"left\"></td>");
            sbReportString.Append("<td align=\"right\"></td><td align=\"right\"></td></tr>");

            // One table row per location, with county and mileposts written in their string form.
            foreach (ProjectPropertiesXmlData.LocationXmlData location in projProperties.Locations.Location)
            {
                sbReportString.Append("<tr><td align=\"left\">" + location.CountyName + "</td>");
                sbReportString.Append("<td align=\"right\">" + location.BeginningMilepost + "</td>");
                sbReportString.Append("<td align=\"right\">" + location.EndingMilepost + "</td></tr>");
            }

            sbReportString.Append("</table>");

            sbReportString.Append("</td>");
            sbReportString.Append("</tr>");

            sbReportString.Append("</tr>");
            sbReportString.Append("</table>");

            // Project description from project properties file
            sbReportString.Append("<table border=\"0\">");
            sbReportString.Append("<tr>");
            sbReportString.Append("<td nowrap=\"\" width=\"200\"><b>Description: </b></td>");
            sbReportString.Append("<td>" + projProperties.ProjectDescription + "</td>");

            sbReportString.Append("</tr>");
            sbReportString.Append("<tr><td></td>");
            sbReportString.Append("<td>" + projProperties.ProjectDescription + "</td>");
            sbReportString.Append("</tr>");
            sbReportString.Append("<tr><td></td><td nowrap=\"\"></td></tr>");
            sbReportString.Append("</table>");

            // Management info from project properties file
            sbReportString.Append("<table border=\"0\">");
            sbReportString.Append("<tr>");
            sbReportString.Append("<td nowrap=\"\" width=\"200\"><b>Management:</b></td>");
            sbReportString.Append("<td nowrap=\"\">Firm: " + projProperties.ContractInformation.FirmName + "</td>");
            sbReportString.Append("</tr>");
            sbReportString.Append("<tr><td></td><td nowrap=\"\">PELTELIN Manager: " + projProperties.ProjectManager + "</td></tr>");
            sbReportString.Append("</table>");
            sbReportString.Append("<br></font>");


            // Headings are emitted each time the component name changes, so the list should arrive
            // grouped by component; an order A, B, A gives two A headings and two anchors with the
            // same name.
            string previousComponentName = "";
            // Add the lines that point to the files with the path to them, so you can click on them.
            foreach (ECSO_SheetData sheetData in sheetDataList)
            {
                // Obsolete sheets get no link here, but their component names were still added to
                // the table of contents above.
                if (!sheetData.MarkedAsObsolete)
                {
                    string uppercaseFullPath = sheetData.PlotFilePath.ToUpper();
                    // Upper-casing both the plot path and the root makes the replacement
                    // case-insensitive; plot path c:\proj\plots\s1 with root C:\Proj and extension
                    // .pdf becomes .\PLOTS\S1.pdf. A plot path outside the root stays absolute, in
                    // upper case. The extension is appended after the replacement and keeps its
                    // own case.
                    string relativePath = uppercaseFullPath.Replace(SheetSetOrganizer.Program.mainForm.ProjectRoot.ToUpper(), ".") + sheetData.PlotFileExtension;
                    if (sheetData.ComponentName != previousComponentName)
                    {
                        // Anchor named after the component, the target of the matching
                        // table-of-contents link.
                        sbReportString.Append("<a name=\"" + sheetData.ComponentName + "\"/>"); // Make sure component can link.
                        sbReportString.Append("<font size='3'><b><u>" + sheetData.ComponentName + "</u></b></font><br/>");
                    }

                    sbReportString.Append("<font size='2'>" + "&nbsp;&nbsp;&nbsp;&nbsp;");
                    sbReportString.Append("<a href=\"" + relativePath + "\">" + "Sheet No. " + sheetData.SheetNumber + ": " + sheetData.SheetTitle + "</a><br/>" + "</font>");
                    previousComponentName = sheetData.ComponentName;
                }
            }

            // Add a link out to the strung SheetNdx.htm file.
            if (isStrungProject)
            {
                // Points to sheetndx.htm in the parent folder of the project root.
                sbReportString.Append("<br><br><p><b><center><font size = 3>" + "<a href=..\\sheetndx.htm>Link to Strung Project Index</a></font></center></b></p>");
            }
            // The timestamp uses DateTime.Now in the current culture's default format.
            sbReportString.Append("<br><br><p><center><font size = 1>" + "Created: " + DateTime.Now.ToString() + "</center></p></font></body>");
            sbReportString.Append("</html>");

            return sbReportString;
        }
    }
}
