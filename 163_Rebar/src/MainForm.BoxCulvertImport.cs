/*
 * Imports a whitespace-separated .prn bar list into the form's units and builds header and title
 * cells for an Excel worksheet through ClosedXML. It also offers to save the units as XML when the
 * form closes and rejects negative whole numbers typed into the cards grid. The import handler
 * reads every row of the chosen file into a Card. It opens a SubUnit the first time a row's
 * designation falls in one of several number ranges, and appends each card to the sub-unit opened
 * most recently. Once the whole file has been read, the new unit replaces everything in allUnits
 * and the form is refreshed, and the closing handler serializes that same allUnits list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Xml.Serialization;
using ClosedXML.Excel;

namespace Rebar
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Runs from the menu item. It shows the instruction box first, then an open dialog, and
        /// imports only when the user picks a file. Cancelling the dialog leaves the current units
        /// untouched.
        /// </summary>
        private void pelteLinBoxCulvertToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string messageBoxText = "Choose a .prn file created from the PELTELIN Box Culvert Mathcad Program.";
            string caption = "Import PELTELIN Box Culvert Instructions";
            MessageBoxButtons button = MessageBoxButtons.OK;
            MessageBox.Show(messageBoxText, caption, button);

            OpenFileDialog ofd = new OpenFileDialog();
            ofd.Filter = "PELTELIN Box Culvert | *.PRN";
            ofd.InitialDirectory = "C:\\PELTELIN Structures\\Programs\\";
            if (ofd.ShowDialog() == DialogResult.OK)
            {
                // The chosen path is checked again before reading, so a missing file ends the
                // handler without changing anything.
                if (File.Exists(ofd.FileName))
                {
                    // The whole file is read at once so the loop can look one row ahead for
                    // continuation rows.
                    string[] fileLocation = File.ReadAllLines(ofd.FileName);

                    // Create the new Unit
                    Unit box = new Unit();
                    // A single unit named Box Culvert holds every sub-unit built from the file.
                    box.Name = "Box Culvert";
                    box.SubUnits = new List<SubUnit>();
                    // These are placeholders that get replaced whenever a new sub-unit or card is
                    // created. subUnit keeps pointing at the sub-unit opened last, and every card
                    // is added to it, so the order of rows in the file decides the grouping.
                    SubUnit subUnit = new SubUnit();
                    Card card = new Card();

                    //Create the subUnit booleans
                    bool mainBox = false;
                    // Each flag records that its sub-unit already exists, so every designation
                    // range opens at most one sub-unit however many rows fall in it.
                    bool unitLeftEndWingWall = false;
                    bool unitLeftBeginWingWall = false;
                    bool unitRightEndWingWall = false;
                    bool unitRightBeginWingWall = false;
                    bool unitLeftHeadWall = false;
                    bool unitRightHeadWall = false;
                    bool unitLeftCutOffWall = false;
                    bool unitRightCutOffWall = false;

                    // Get Cards
                    for (int i = 0; i < fileLocation.Length; i++)
                    {
                        // A fresh Card is made for each row, so cards already added to a sub-unit
                        // are never touched by later rows.
                        card = new Card();

                        // Splitting on single spaces and dropping empty entries collapses runs of
                        // spaces, so columns are found by position. Token 0 is the bar size, 1 the
                        // designation, 3 the bar count, 4 the bar type, 5 and 6 the A and G
                        // styles, and 7 to 15 the B, C, D, E, F, H, J, K and N dimensions; token 2
                        // is not read. A row with fewer than 16 tokens throws out of the handler.
                        string[] data = fileLocation[i].Split(' ').Where(x => !string.IsNullOrEmpty(x)).ToArray();
                        card.Designation = data[1];
                        // Numeric fields go through CheckInputData together with a label naming
                        // the field. The designation, the bar type and the dimension texts are
                        // stored exactly as read.
                        card.BarSize = CheckInputData(data[0], "Bar Size");
                        card.NumberOfBars = CheckInputData(data[3], "Count for the Number of Bars");
                        card.BarType = data[4];
                        card.AStyle = CheckInputData(data[5], "A Style");
                        card.GStyle = CheckInputData(data[6], "G Style");
                        card.BLength = data[7];
                        card.CLength = data[8];
                        card.DLength = data[9];
                        card.ELength = data[10];
                        card.FLength = data[11];
                        card.HLength = data[12];
                        card.JLength = data[13];
                        card.KLength = data[14];
                        card.NLength = data[15];
                        // The row has no column for O, so its length and maximum start empty.
                        card.OLength = "";
                        card.OMax = "";

                        // Every dimension starts flagged blank, and the bar-type branches below
                        // clear only the flags for the dimensions that type uses.
                        card.isBlankB = true;
                        card.isBlankBMax = true;
                        card.isBlankBMin = true;
                        card.isBlankC = true;
                        card.isBlankCMax = true;
                        card.isBlankCMin = true;
                        card.isBlankD = true;
                        card.isBlankDMax = true;
                        card.isBlankDMin = true;
                        card.isBlankE = true;
                        card.isBlankEMax = true;
                        card.isBlankEMin = true;
                        card.isBlankF = true;
                        card.isBlankFMax = true;
                        card.isBlankFMin = true;
                        card.isBlankH = true;
                        card.isBlankHMax = true;
                        card.isBlankHMin = true;
                        card.isBlankJ = true;
                        card.isBlankJMax = true;
                        card.isBlankJMin = true;
                        card.isBlankK = true;
                        card.isBlankN = true;
                        card.isBlankO = true;
                        card.isBlankOMax = true;
                        card.isBlankOMin = true;

                        if (card.BLength == null) { card.BLength = ""; }
                        if (card.CLength == null) { card.CLength = ""; }
                        if (card.DLength == null) { card.DLength = ""; }
                        if (card.ELength == null) { card.ELength = ""; }
                        if (card.FLength == null) { card.FLength = ""; }
                        if (card.HLength == null) { card.HLength = ""; }
                        if (card.JLength == null) { card.JLength = ""; }
                        if (card.KLength == null) { card.KLength = ""; }
                        if (card.NLength == null) { card.NLength = ""; }
                        if (card.OLength == null) { card.OLength = ""; }

                        // Designation ranges map to sub-units: 100–399 is the main box, and the
                        // 400s, 500s, 600s and 700s are the four wingwalls. 801–803, 804–806,
                        // 807–809 and 810–812 are the headwalls and cutoff walls. A row with
                        // designation 412 opens the Left End Wingwall the first time one appears;
                        // later 4xx rows pass every branch and join whichever sub-unit is current.
                        // Designations such as 800 or 850 open nothing, and a designation that is
                        // not an integer throws here.
                        if (Convert.ToInt32(card.Designation) >= 100 && Convert.ToInt32(card.Designation) < 400 && !mainBox)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Main Box";
                            // Each sub-unit made by the import starts with one required copy and
                            // an empty card list.
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            mainBox = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 400 && Convert.ToInt32(card.Designation) < 500 && !unitLeftEndWingWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Left End Wingwall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitLeftEndWingWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 500 && Convert.ToInt32(card.Designation) < 600 && !unitLeftBeginWingWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Left Begin Wingwall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitLeftBeginWingWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 600 && Convert.ToInt32(card.Designation) < 700 && !unitRightEndWingWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Right End Wingwall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitRightEndWingWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 700 && Convert.ToInt32(card.Designation) < 800 && !unitRightBeginWingWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Right Begin Wingwall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitRightBeginWingWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 801 && Convert.ToInt32(card.Designation) <= 803 && !unitLeftHeadWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Left Headwall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitLeftHeadWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 804 && Convert.ToInt32(card.Designation) <= 806 && !unitRightHeadWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Right Headwall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitRightHeadWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 807 && Convert.ToInt32(card.Designation) <= 809 && !unitLeftCutOffWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Left Cutoff Wall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitLeftCutOffWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }
                        else if (Convert.ToInt32(card.Designation) >= 810 && Convert.ToInt32(card.Designation) <= 812 && !unitRightCutOffWall)
                        {
                            subUnit = new SubUnit();
                            subUnit.Name = "Right Cutoff Wall";
                            subUnit.NumRequired = 1;
                            subUnit.Cards = new List<Card>();
                            unitRightCutOffWall = true;
                            if (subUnit.Cards != null) { box.SubUnits.Add(subUnit); }
                        }

                        // The next row continues this one when it exists and its first token is
                        // -1. The length test stops the last row from reading past the end of the
                        // array.
                        bool continued = i + 1 != fileLocation.Length && Convert.ToInt32(fileLocation[i + 1].Split(' ').Where(x => !string.IsNullOrEmpty(x)).ToArray()[0]) == -1;
                        // Only bar types 1 and 2 take maxima from the continuation row; every
                        // other type, continued or not, goes to the else branch.
                        if (continued && (card.BarType == "1" || card.BarType == "2"))
                        {
                            string[] dataTwo = fileLocation[i + 1].Split(' ').Where(x => !string.IsNullOrEmpty(x)).ToArray();
                            // NumberOfSets is set only for cards that carry a continuation row.
                            card.NumberOfSets = 1;

                            // If the continuation row is too short for the token needed, an
                            // exception is raised inside this block. The catch shows the card's
                            // own row, and the card is still added, just without its maximum.
                            try
                            {
                                switch (card.BarType)
                                {
                                    case "1":
                                        // Type 1 keeps B from its own row and takes BMax from
                                        // token 7 of the continuation row, the same position that
                                        // B has in a normal row.
                                        card.BLength = data[7];
                                        card.isBlankB = false;
                                        // Types 1 and 2 advance i here and the other types
                                        // below, so the continuation row is consumed and not
                                        // read again as a card of its own.
                                        i++;
                                        card.BMax = dataTwo[7];
                                        card.isBlankBMax = false;
                                        break;
                                    case "2":
                                        // Type 2 keeps B and C from its own row and takes CMax
                                        // from token 8 of the continuation row, so B, C and CMax
                                        // are the only flags cleared here.
                                        card.BLength = data[7];
                                        card.isBlankB = false;
                                        card.CLength = data[8];
                                        card.isBlankC = false;
                                        i++;
                                        card.CMax = dataTwo[8];
                                        card.isBlankCMax = false;
                                        break;
                                    default:
                                        break;
                                }

                            }
                            catch (Exception)
                            {
                                // Only the card's own row is shown, joined with single spaces, so
                                // the user can find it in the file.
                                string messageBoxText2 = "There was an error found with this data: ";
                                MessageBox.Show(messageBoxText2 + string.Join(" ", data));
                            }

                            // The total length comes from CalculateBarLength, using the card's
                            // fields and blank flags as they stand at this point, and is stored as
                            // text.
                            card.TotalLength = CalculateBarLength(card).ToString();
                            subUnit.Cards.Add(card);
                        }
                        else
                        {
                            // Other bar types read no maximum, so their continuation row is
                            // skipped and the card is read from its own row.
                            if (continued) i++;
                            // Get Card data based on bar name
                            switch (card.BarType)
                            {
                                // Each case group clears the blank flags for the dimensions its
                                // bar type uses. For example, a type 4 card marks only B and C as
                                // filled, while types 19 and 27 mark B, C, D, E, F, H and J.
                                case "1": // With Stirrup
                                case "3": // Straight Bar
                                case "34":  // T Bar
                                    card.isBlankB = false;
                                    break;
                                case "2":  // With Stirrup
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankN = false;
                                    break;
                                case "4":  // With Hook
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    break;
                                case "5": // Corner Bar
                                case "6": // Horizontal Bend Bar
                                case "7": // Vertical Bend Bar
                                case "26":  // Push Down Middle Outside
                                case "28":  // Bend in Middle Outside Bars
                                case "29":  // Push Down Middle Inside Bars
                                case "35":  // 2 Push Down Middle Bars
                                case "37":  // Bend in Middle Bars
                                case "42":  // Sloped Bar to Mirror 6
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    break;
                                case "8": // With Stirrup
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    break;
                                case "9":  // Wingwall Portion
                                case "22": // T Bar with Hook
                                case "30":  // Wall Bar with Hook
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    card.isBlankF = false;
                                    break;
                                case "10": // 90 Degree Wingwall Bar
                                case "14":  // O Cutoff
                                case "24":  // Offset to Mirror 12
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    break;
                                case "11":
                                case "13":  // Wall Bar Type
                                case "15":  // Partial Length Wall Bar
                                case "23":  // Closure Bar Type
                                case "32":  // Outer Bar
                                case "38":  // Offset Bar
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    break;
                                case "12":
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    // Type 12 is the only group besides 36 that marks O as filled,
                                    // even though the O length was set empty above.
                                    card.isBlankO = false;
                                    break;
                                case "16":  // Top Mat Extra Bar
                                case "40":  // Custom 2-Bar Set
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    card.isBlankF = false;
                                    card.isBlankN = false;
                                    break;
                                case "17": // Fixed Length Straight bar
                                case "33":  // At Least Bar
                                    card.isBlankB = false;
                                    break;
                                case "18": // Footing Dowel
                                    card.isBlankB = false;
                                    break;
                                case "19": // Haunch Bar Bionial
                                case "27":  // Front Haunch Bar Bionial
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    card.isBlankF = false;
                                    card.isBlankH = false;
                                    card.isBlankJ = false;
                                    break;
                                case "20": // Wingwall Haunch Bar
                                case "25":  // Partial Wall PVC Haunch Bar
                                case "31":  // Haunch Triad
                                case "43":  // Bar with mutiple B & D Dimensions
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    card.isBlankF = false;
                                    card.isBlankH = false;
                                    break;
                                case "21":
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    card.isBlankF = false;
                                    card.isBlankH = false;
                                    card.isBlankJ = false;
                                    card.isBlankK = false;
                                    break;
                                case "36":  // Top Bar Over Haunch
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    card.isBlankO = false;
                                    break;
                                case "39":  // U Bar with Inside Dimensions
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankN = false;
                                    break;
                                case "41":  // Skew U Bar
                                    card.isBlankB = false;
                                    card.isBlankC = false;
                                    card.isBlankD = false;
                                    card.isBlankE = false;
                                    card.isBlankF = false;
                                    card.isBlankH = false;
                                    card.isBlankK = false;
                                    break;
                                default:
                                    // A bar type with no case throws here, outside any try, so the
                                    // import stops before allUnits is cleared and the units
                                    // already loaded stay in place.
                                    throw new Exception();
                            }

                            // The total length is worked out only after the flags are set, so the
                            // calculation sees which dimensions this bar type uses.
                            card.TotalLength = CalculateBarLength(card).ToString();
                            subUnit.Cards.Add(card);
                        }

                    }

                    // The imported unit replaces every existing unit rather than being added to
                    // them. The calls that follow run only after that replacement, so they work on
                    // the new unit.
                    allUnits.Clear();
                    allUnits.Add(box);
                    UpdateCellsThatAreReadOnly(-1);
                    UpdateMaxCellsThatAreReadonly(-1);
                    RefreshUnitTreeView();
                    ClearPictureBoxes();
                }
            }
        }

        /// <summary>
        /// Writes the two header rows of a bar list sheet, starting at row. The int is passed by
        /// value, so the caller's row is not advanced and the caller must step past both rows
        /// itself.
        /// </summary>
        private void CreateWorksheetHeader(IXLWorksheet ws, int row)
        {
            // Create Header
            AddHeaderCellRange(ws, "MARK", row, 1, row, 2);
            // In the first row, each label is either merged across the columns it covers or placed
            // in a single cell, matching the column layout of the second row.
            AddHeaderCellRange(ws, "LENGTH", row, 3, row, 4);
            AddHeaderCellRange(ws, "NO", row, 5, row, 5);
            AddHeaderCell(ws, "TYPE", row, 6);
            AddHeaderCellRange(ws, "STY", row, 7, row, 8);
            // Three columns are merged over each dimension from B to K, one for each of the FT, IN
            // and FR sub-headers written below.
            AddHeaderCellRange(ws, "B", row, 9, row, 11);
            AddHeaderCellRange(ws, "C", row, 12, row, 14);
            AddHeaderCellRange(ws, "D", row, 15, row, 17);
            AddHeaderCellRange(ws, "E", row, 18, row, 20);
            AddHeaderCellRange(ws, "F", row, 21, row, 23);
            AddHeaderCellRange(ws, "H", row, 24, row, 26);
            AddHeaderCellRange(ws, "J", row, 27, row, 29);
            AddHeaderCellRange(ws, "K", row, 30, row, 32);
            AddHeaderCell(ws, "N", row, 33);
            AddHeaderCell(ws, "Φ", row, 34);
            row++;

            // The second row splits the mark into size and designation and the length into feet
            // and inches, under the merged cells above.
            AddHeaderCell(ws, "SIZE", row, 1);
            AddHeaderCell(ws, "DES", row, 2);
            AddHeaderCell(ws, "FT", row, 3);
            AddHeaderCell(ws, "IN", row, 4);
            AddHeaderCellRange(ws, "BARS", row, 5, row, 5);
            AddHeaderCell(ws, "BAR", row, 6);
            AddHeaderCell(ws, "A", row, 7);
            AddHeaderCell(ws, "G", row, 8);

            // i takes the values 9, 12 and so on up to 30. These eight passes label columns 9 to
            // 32 as FT, IN and FR for B, C, D, E, F, H, J and K in turn; for example, the pass
            // with i = 24 labels the H columns 24, 25 and 26.
            for (int i = 9; i < 33; i += 3)
            {
                AddHeaderCell(ws, "FT", row, i);
                AddHeaderCell(ws, "IN", row, i + 1);
                AddHeaderCell(ws, "FR", row, i + 2);
            }

            // Columns 33 and 34 sit under the single-cell N and Φ headers from the first row.
            AddHeaderCell(ws, "NO", row, 33);
            AddHeaderCell(ws, "ANG", row, 34);
        }

        /// <summary>
        /// Writes a title into the top-left cell of a range and then merges the range. Writing the
        /// value before merging means the merged cell shows it, and the border, alignment and font
        /// are applied to the whole range.
        /// </summary>
        private void AddTitleCellRange(IXLWorksheet ws, string value, int startrow, int startcolumn, int endrow, int endcolumn)
        {
            ws.Cell(startrow, startcolumn).Value = value;
            ws.Range(startrow, startcolumn, endrow, endcolumn).Merge();
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Border.OutsideBorder = XLBorderStyleValues.Thick;
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Font.FontName = "PELTELIN Mono Bold";
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Font.FontSize = 12;
            // Only startrow is given the height of 30, even when the range spans more rows.
            ws.Row(startrow).Height = 30;
        }

        // Method that Runs when Standard Form Closes
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The prompt appears only when changes is set; otherwise the form closes at once.
            if (changes)
            {
                SavedForm savedForm = new SavedForm();
                savedForm.ShowDialog();
                // Yes offers to save, Cancel keeps the form open, and any other result closes
                // without saving. If the save dialog itself is dismissed after Yes, the form still
                // closes without writing a file.
                if (savedForm.DialogResult == DialogResult.Yes)
                {
                    SaveFileDialog sfd = new SaveFileDialog();
                    sfd.Filter = "XML | *.xml";
                    if (sfd.ShowDialog() == DialogResult.OK)
                    {
                        // Parse objects to xml
                        XmlSerializer xsSubmit = new XmlSerializer(typeof(List<Unit>));
                        // The whole allUnits list is serialized as a List<Unit>, the same list
                        // that the import fills.
                        var subReq = allUnits;

                        // StreamWriter overwrites any existing file at the chosen path. The using
                        // block disposes it, so the XML is written out before the form finishes
                        // closing.
                        using (TextWriter writer = new StreamWriter(sfd.FileName))
                        {
                            xsSubmit.Serialize(writer, subReq);
                        }
                    }
                }
                else if (savedForm.DialogResult == DialogResult.Cancel)
                {
                    e.Cancel = true;
                }
            }
        }

        // Method for when a cell is edited on a dataGridView
        private void DGVCards_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Validation runs for the cell being left. Read-only cells and cells whose value is
            // null pass without any check.
            DataGridViewRow row = DGVCards.Rows[e.RowIndex];

            if (!row.Cells[e.ColumnIndex].ReadOnly)
            {
                if (row.Cells[e.ColumnIndex].Value != null)
                {
                    // Only values that parse as whole numbers are checked: -3 is rejected, while 0
                    // and 5 are accepted. Text such as 2.5 or a letter does not parse and is let
                    // through. Setting e.Cancel keeps the user in the cell until the value
                    // changes.
                    if (int.TryParse(row.Cells[e.ColumnIndex].Value.ToString(), out int bar))
                    {
                        if (bar < 0)
                        {
                            e.Cancel = true;
                        }
                        else
                        {
                            e.Cancel = false;
                        }
                    }
                }
            }
        }
    }
}
