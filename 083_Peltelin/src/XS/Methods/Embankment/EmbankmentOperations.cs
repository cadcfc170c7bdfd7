/*
 * Writes an earthwork plot text file from the embankment typical section table. Each section row
 * produces one fixed-width "E" record, holding the fin number, layer thicknesses, location and up
 * to four pad name/thickness pairs. It is followed by paired "L 1"/"L 2" lines of proposed and
 * existing density values for the cross-section cells inside the section's region/station range.
 * Pad names are swapped for abbreviations read once from the settings XML before any row is
 * processed. Any failure while writing is reported through a warning box rather than thrown to the
 * caller.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Xml;
using System.Windows.Forms;
using Peltelin.Helpers;

namespace Peltelin.XS.Methods.Embankment
{
    /// <summary>
    /// Holds the application object and uses it for settings XML, the shared dataset, text
    /// formatting helpers and user warnings.
    /// </summary>
    internal class EmbankmentOperations
    {
        /// <summary>
        /// Shared source of xmlSettings, XsDataSet, FormatMethods and ShowWarningBox for every
        /// operation in this class.
        /// </summary>
        Application App;

        internal EmbankmentOperations(Application app)
        {
            App = app;
        }
        
        /// <summary>
        /// Appends to filename only when append_data is true and the file already exists; otherwise
        /// the file is created or overwritten. Each typical section row becomes one E line plus
        /// zero or more L 1/L 2 pairs.
        /// </summary>
        internal void GenerateEarthworkRecordSystemPlotFile(bool append_data, string filename)
        {
            // Shared loop index for the four pad-name lookups below.
            int x;
            
            // Parallel lists: the label at index x matches the abbreviation at the same index,
            // both taken from the same PadLabel node's value and abbr attributes.
            ArrayList arPadLabels = new ArrayList();
            ArrayList arPadAbbreviations = new ArrayList();
            
            //get xml document for Pad Labels        
            XmlNodeList nodePadLabels = App.xmlSettings.SelectNodes("./XSSettingsMetaData/Earthwork/PadLabels/PadLabel");
            foreach (XmlNode nodePadLabel in nodePadLabels)
            {
                arPadLabels.Add(XmlHelper.GetAttributeValue(nodePadLabel, "value"));
                arPadAbbreviations.Add(XmlHelper.GetAttributeValue(nodePadLabel, "abbr"));
            }
            
            // Unfiltered view, so sections are written in the view's default row order.
            DataView tableTS = new DataView(App.XsDataSet.Tables["EmbankmentTypicalSectionData"]);
            StreamWriter s = null;
        
            try
            {
                FileInfo f = new FileInfo(filename);

                // CreateText in the other branch truncates an existing file, so earlier content
                // survives only in this branch.
                if (f.Exists && append_data == true)
                {
                    s = f.AppendText();
                }

                else
                {
                    s = f.CreateText();
                }

                //for each row in the Typical Section Records               
                for (int i = 0; i < tableTS.Count; i++)
                {
                    //get data
                    string id = tableTS[i]["ID"].ToString();
                    string alignment = tableTS[i]["Alignment"].ToString();
                    string begreg = tableTS[i]["BeginRegion"].ToString();
                    string begsta = tableTS[i]["BeginStation"].ToString();
                    string endreg = tableTS[i]["EndRegion"].ToString();
                    string endsta = tableTS[i]["EndStation"].ToString();
                    // Hyphens are removed before padding, e.g. "1234-56" becomes "123456", which
                    // then fills the 11-character field.
                    string finno = CleanFPIValue(tableTS[i]["FinNo"].ToString());
                    string limittype = tableTS[i]["LimitType"].ToString();
                    string location = tableTS[i]["Location"].ToString();
                    location = App.FormatMethods.RoadNameOutputDisplay(location, limittype);
                    // The "#.000" format drops a leading zero, so 0.5 gives ".500" and 0 gives
                    // ".000"; undercut below is rounded to a whole number, e.g. 2.6 gives "3".
                    string surfacetkns = (Convert.ToDouble(tableTS[i]["Surface"].ToString())).ToString("#.000");
                    string basetkns = (Convert.ToDouble(tableTS[i]["Base"].ToString())).ToString("#.000");
                    string subgrtkns = (Convert.ToDouble(tableTS[i]["Subgrade"].ToString())).ToString("#.000");
                    string undercuttkns = (Convert.ToDouble(tableTS[i]["Undercut"].ToString())).ToString("0");
                    string padname1 = tableTS[i]["Pad1Name"].ToString();
                    string padtkns1 = (Convert.ToDouble(tableTS[i]["Pad1"].ToString())).ToString("#.000");

                    // Only the first exact, case-sensitive label match is replaced. A name with no
                    // match is kept as entered and then cut to four characters, and an empty name
                    // stays empty.
                    for (x = 0; x < arPadLabels.Count; x++)
                    {
                        if (padname1 == arPadLabels[x].ToString())
                        {
                            padname1 = arPadAbbreviations[x].ToString();
                            break;
                        }
                    }

                    //the space available is 4 so, we take only the first four alphanumeric chcaters
                    if (padname1.Length > 4)
                        padname1 = padname1.Substring(0, 4);

                    string padname2 = tableTS[i]["Pad2Name"].ToString();
                    string padtkns2 = (Convert.ToDouble(tableTS[i]["Pad2"].ToString())).ToString("#.000");

                    for (x = 0; x < arPadLabels.Count; x++)
                    {
                        if (padname2 == arPadLabels[x].ToString())
                        {
                            padname2 = arPadAbbreviations[x].ToString();
                            break;
                        }
                    }

                    //the space available is 4 so, we take only the first four alphanumeric chcaters
                    if (padname2.Length > 4)
                        padname2 = padname2.Substring(0, 4);

                    string padname3 = tableTS[i]["Pad3Name"].ToString();
                    string padtkns3 = (Convert.ToDouble(tableTS[i]["Pad3"].ToString())).ToString("#.000");

                    for (x = 0; x < arPadLabels.Count; x++)
                    {
                        if (padname3 == arPadLabels[x].ToString())
                        {
                            padname3 = arPadAbbreviations[x].ToString();
                            break;
                        }
                    }

                    //the space available is 4 so, we take only the first four alphanumeric chcaters
                    if (padname3.Length > 4)
                        padname3 = padname3.Substring(0, 4);

                    string padname4 = tableTS[i]["Pad4Name"].ToString();
                    string padtkns4 = (Convert.ToDouble(tableTS[i]["Pad4"].ToString())).ToString("#.000");

                    for (x = 0; x < arPadLabels.Count; x++)
                    {
                        if (padname4 == arPadLabels[x].ToString())
                        {
                            padname4 = arPadAbbreviations[x].ToString();
                            break;
                        }
                    }

                    //the space available is 4 so, we take only the first four alphanumeric chcaters
                    if (padname4.Length > 4)
                        padname4 = padname4.Substring(0, 4);

                    // The E record is laid out as: "E ", fin number left-aligned in 11, three
                    // right-aligned 6-wide thicknesses, a space, location left-aligned in 25,
                    // three spaces, four pad groups (4-wide name, 6-wide thickness, then a space)
                    // and a 2-wide undercut.
                    string outline = "E ";
                    outline += App.FormatMethods.FixedLengthLeft(finno, " ", 11);
                    outline += App.FormatMethods.FixedLengthRight(surfacetkns, " ", 6);
                    outline += App.FormatMethods.FixedLengthRight(basetkns, " ", 6);
                    outline += App.FormatMethods.FixedLengthRight(subgrtkns, " ", 6);
                    outline += " ";
                    outline += App.FormatMethods.FixedLengthLeft(location, " ", 25);
                    outline += "   ";
                    outline += App.FormatMethods.FixedLengthLeft(padname1, " ", 4);
                    outline += App.FormatMethods.FixedLengthRight(padtkns1, " ", 6);
                    outline += " ";
                    outline += App.FormatMethods.FixedLengthLeft(padname2, " ", 4);
                    outline += App.FormatMethods.FixedLengthRight(padtkns2, " ", 6);
                    outline += " ";
                    outline += App.FormatMethods.FixedLengthLeft(padname3, " ", 4);
                    outline += App.FormatMethods.FixedLengthRight(padtkns3, " ", 6);
                    outline += " ";
                    outline += App.FormatMethods.FixedLengthLeft(padname4, " ", 4);
                    outline += App.FormatMethods.FixedLengthRight(padtkns4, " ", 6);
                    outline += " ";
                    outline += App.FormatMethods.FixedLengthRight(undercuttkns, " ", 2);

                    s.WriteLine(outline);

                    //now we will have to go and write out the density values
                    int start_region = Convert.ToInt32(begreg);
                    int end_region = Convert.ToInt32(endreg);
                    double start_station = Convert.ToDouble(begsta);
                    double end_station = Convert.ToDouble(endsta);

                    // lack1 collects proposed values and lack2 existing values for the current
                    // output pair, while count tracks how many cells the pair holds.
                    string lack1 = "";
                    string lack2 = "";
                    int count = 0;

                    DataView table1 = new DataView(App.XsDataSet.Tables["XSCells"]);
                    // Single quotes are doubled so the alignment name stays one RowFilter string
                    // literal.
                    table1.RowFilter = "Alignment = '" + alignment.Replace("'", "''") + "'";
                    // Sorting by region, then station, lets the loop below break as soon as a cell
                    // passes the section end.
                    table1.Sort = "Region, Station";

                    for (int j = 0; j < table1.Count; j++)
                    {
                        int curr_region = System.Convert.ToInt32(table1[j]["Region"].ToString());
                        double curr_station = System.Convert.ToDouble(table1[j]["Station"].ToString());

                        // With a range of region 1 station 100 to region 2 station 50, cell (1,
                        // 90) is skipped, (1, 150) and (2, 40) are used, and (2, 60) stops the
                        // scan.
                        if (curr_region < start_region) continue;

                        else if (curr_region > end_region) break;

                        else if (curr_region == start_region && curr_station < start_station) continue;

                        else if (curr_region == end_region && curr_station > end_station) break;

                        //we are within this xs segment
                        bool man = false;
                        bool ai = false;
                        string cellid = table1[j]["ID"].ToString();
                        // Station text is cut at its last '.', dropping the decimal part. A '.' at
                        // position 0 is left alone because index must be above zero.
                        string tmpstring = App.FormatMethods.ConvertStationValueToText(System.Convert.ToDouble(table1[j]["Station"].ToString()));

                        int index = tmpstring.LastIndexOf(".");
                        if (index > 0)
                            tmpstring = tmpstring.Substring(0, index);

                        DataView table2 = new DataView(App.XsDataSet.Tables["EmbankmentDensityLogRuns"]);
                        // IDs go into the filter unquoted as numeric literals, and only the first
                        // matching run row is used.
                        table2.RowFilter = "XSCell_ID = " + cellid + " AND EmbankmentSection_ID = " + id;

                        if (table2.Count > 0)
                        {
                            string proposed = (Convert.ToDouble(table2[0]["Proposed"].ToString())).ToString("#.000");
                            string existing = (Convert.ToDouble(table2[0]["Existing"].ToString())).ToString("#.000");

                            // The first cell with a density run starts both lines with their "L
                            // 1"/"L 2" labels.
                            if (count == 0)
                            {
                                lack1 = "L 1";
                                lack2 = "L 2";
                            }
                            count++;

                            // Each entry adds a space, a 7-wide right-aligned station and a space,
                            // then an 8-wide value.
                            lack1 += " ";
                            lack1 += App.FormatMethods.FixedLengthRight(tmpstring, " ", 7);
                            lack1 += " ";
                            lack1 += App.FormatMethods.FixedLengthRight(proposed, " ", 8);

                            lack2 += " ";
                            lack2 += App.FormatMethods.FixedLengthRight(tmpstring, " ", 7);
                            lack2 += " ";
                            lack2 += App.FormatMethods.FixedLengthRight(existing, " ", 8);

                            // When count passes five, the pair is written with every entry
                            // gathered so far, including the current one. New lines then begin
                            // with the current entry again, and count is reset to 1.
                            if (count > 5)
                            {
                                s.WriteLine(lack1);
                                s.WriteLine(lack2);
                                count = 1;
                                lack1 = "L 1 ";
                                lack1 += App.FormatMethods.FixedLengthRight(tmpstring, " ", 7);
                                lack1 += " ";
                                lack1 += App.FormatMethods.FixedLengthRight(proposed, " ", 8);

                                lack2 = "L 2 ";
                                lack2 += App.FormatMethods.FixedLengthRight(tmpstring, " ", 7);
                                lack2 += " ";
                                lack2 += App.FormatMethods.FixedLengthRight(existing, " ", 8);
                            }
                        }
                    }

                    // Writes the last partial pair. A section with no matching density runs gets
                    // no L lines at all.
                    if (count > 0)
                    {
                        s.WriteLine(lack1);
                        s.WriteLine(lack2);
                    }
                }
                // Flush and Close run here on success. An exception raised inside the loop skips
                // them, is reported only as a generic warning, and the writer is closed in finally.
                s.Flush();
                s.Close();
            }
            catch
            {
                // Any exception in the try block, including a bad number conversion, lands here.
                // Lines already buffered are still written when the writer is closed in finally.
                App.ShowWarningBox("Error Generating Output File: " + filename + ".");
            }
            finally
            {
                // s stays null when opening the file fails, so this check keeps Close from being
                // called on nothing.
                if (s != null)
                    s.Close();
            }
        }
        
        /// <summary>
        /// Builds a copy of inVal one character at a time, leaving out every '-'; an empty input
        /// returns an empty string.
        /// </summary>
        private string CleanFPIValue(string inVal)
        {
            string tmp = "";
            string outVal = "";

            for (int i = 0; i < inVal.Length; i++)
            {
                tmp = inVal.Substring(i, 1);

                if (tmp != "-")
                {
                    outVal += tmp;
                }
            }

            return outVal;
        }   
    }
}
