/*
 * Turns the rows of the DGVCards grid into Card objects, computes each bar's total length, and
 * adds sub-units to the allUnits list. SaveCardsForSubUnit finds the sub-unit that matches a tree
 * node and replaces its cards with the output of BuildCardList. BuildCardList reads each row's
 * edited text, converts it through IsInt, IsItBlank and IsThereMin, and then calls
 * CalculateBarLength. CalculateBarLength picks a formula by BarType and adds end-bend allowances
 * from CalcBendLength. Validation is separate: VerifyRowIsComplete and TestVariablesCompletion
 * check one row against the column names gathered in Types and TypesVary by TypesTest and
 * TypesTestVary. Several steps also write to shared form state, setting changes or clearing grid
 * cells that fail to parse.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System;
using ClosedXML.Excel;
using System.Xml.Serialization;
using System.Linq;

namespace Rebar
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Clears the dimension cells whose flag is true in the given row, and leaves cells with a
        /// false flag as they are. A, G, H, J, K, N and O clear one cell each. RowIndex must be a
        /// valid row of DGVCards.
        /// </summary>
        private void RemoveDataFromReadOnlyCell(bool A, bool G,bool B, bool C, bool D, bool E, bool F, bool H, bool J, bool K, bool N, bool O, int RowIndex)
        {
            if (A == true)
            {
                DGVCards.Rows[RowIndex].Cells["A"].Value = "";
            }
            if (G == true)
            {
                DGVCards.Rows[RowIndex].Cells["G"].Value = "";
            }
            if (B == true)
            {
                DGVCards.Rows[RowIndex].Cells["B"].Value = "";
                // For B through F, the matching Max cell is cleared together with its length.
                DGVCards.Rows[RowIndex].Cells["BMax"].Value = "";
            }
            if (C == true)
            {
                DGVCards.Rows[RowIndex].Cells["C"].Value = "";
                DGVCards.Rows[RowIndex].Cells["CMax"].Value = "";
            }
            if (D == true)
            {
                DGVCards.Rows[RowIndex].Cells["D"].Value = "";
                DGVCards.Rows[RowIndex].Cells["DMax"].Value = "";
            }
            if (E == true)
            {
                DGVCards.Rows[RowIndex].Cells["E"].Value = "";
                DGVCards.Rows[RowIndex].Cells["EMax"].Value = "";
            }
            if (F == true)
            {
                DGVCards.Rows[RowIndex].Cells["F"].Value = "";
                DGVCards.Rows[RowIndex].Cells["FMax"].Value = "";
            }
            if (H == true)
            {
                DGVCards.Rows[RowIndex].Cells["H"].Value = "";
            }
            if (J == true)
            {
                DGVCards.Rows[RowIndex].Cells["J"].Value = "";
            }
            if (K == true)
            {
                DGVCards.Rows[RowIndex].Cells["K"].Value = "";
            }
            if (N == true)
            {
                DGVCards.Rows[RowIndex].Cells["N"].Value = "";
            }
            if (O == true)
            {
                DGVCards.Rows[RowIndex].Cells["O"].Value = "";
            }
        }

        /// <summary>
        /// Adds a column letter to Types only if it is not already there, so the list has no
        /// duplicates. TestVariablesCompletion later turns each char into a column name, so 'B'
        /// checks the "B" column.
        /// </summary>
        private void TypesTest(char v)
        {
            if (!Types.Contains(v))
            {
                Types.Add(v);
            }
        }
        /// <summary>
        /// Applies the same rule as TypesTest to whole column names in TypesVary; a name already
        /// present is not added again.
        /// </summary>
        private void TypesTestVary(string type)
        {
            if (!TypesVary.Contains(type))
            {
                TypesVary.Add(type);
            }
        }

        /// <summary>
        /// Maps "", "0" and "0.0" to an empty string and returns any other text unchanged, so
        /// "0.00" comes back as given. A null input passes both inequality tests and is returned as
        /// null.
        /// </summary>
        private string GetStringBack(string toEvaluate)
        {
            string toReturn = "";
            if (toEvaluate != "")
            {
                if (toEvaluate != "0" && toEvaluate != "0.0")
                {
                    toReturn = toEvaluate;
                }
            }
            return toReturn;
        }

        /// <summary>
        /// Shows the sub-unit dialog modally. The Text of selectedTreeNode is used as the name of
        /// the parent unit.
        /// </summary>
        private void OpenCreateSubUnitForm()
        {
            SubUnitForm subUnitForm = new SubUnitForm(1);
            // Only DialogResult.OK goes on; closing the dialog any other way leaves the units
            // unchanged.
            if(subUnitForm.ShowDialog() == DialogResult.OK )
            {
                CreateSubUnit(selectedTreeNode.Text, subUnitForm.SubUnitName, subUnitForm.SubUnitNumRequired);
            }
        }
        /// <summary>
        /// The new sub-unit starts with an empty card list. It is attached only if a unit with this
        /// name exists and none of that unit's sub-units already has the new name.
        /// </summary>
        private void CreateSubUnit(string unitName, string subUnitName, int numRequired)
        {
            SubUnit tempSubUnit = new SubUnit();
            tempSubUnit.Name = subUnitName;
            tempSubUnit.ParentUnit = unitName;
            tempSubUnit.Cards = new List<Card>();
            tempSubUnit.NumRequired = numRequired;

            Unit unitToAppend = new Unit();
            bool pass = false;
            bool duplicate = false;
            // Every unit is scanned, so if more than one unit has this name, the last one with a
            // differently named sub-unit (or no sub-units) is the one appended to.
            foreach(Unit unit in allUnits)
            {
                if(unit.Name == unitName)
                {
                    // Any sub-unit with a different name sets pass, and any with the same name
                    // sets duplicate; the final test lets duplicate win. For a unit holding "Wall"
                    // and "Slab", adding "Slab" sets pass on "Wall" and duplicate on "Slab".
                    // Nothing is added and one message is shown.
                    if(unit.SubUnits.Count > 0)
                    {
                        foreach(SubUnit sub in unit.SubUnits)
                        {
                            if(sub.Name == subUnitName)
                            {
                                MessageBox.Show("There is already a SubUnit in " + unit.Name + " with the name " + subUnitName);
                                duplicate = true;
                            }
                            else
                            {
                                pass = true;
                                unitToAppend = unit;
                            }
                        }
                    }
                    else
                    {
                        pass = true;
                        unitToAppend = unit;
                    }
                }
            }
            // If no unit matched, pass stays false and the placeholder Unit is never touched, so
            // nothing is added.
            if(pass == true && !duplicate)
            {
                unitToAppend.SubUnits.Add(tempSubUnit);
                // changes is set only when a sub-unit was actually added.
                changes = true;
            }
            // The tree view is rebuilt in every case, including after a duplicate message.
            RefreshUnitTreeView();
        }

        /// <summary>
        /// Looks up a per-foot weight for a bar size in a fixed table. Only sizes 3 to 11, 14 and
        /// 18 are listed; any other size, such as 12 or 0, returns 0.
        /// </summary>
        private double GetWeightByFootFromBarSize(int barSize)
        {
            double toReturn = 0;
            switch (barSize)
            {
                case 3:
                    toReturn = .376;
                    break;
                case 4:
                    toReturn = .668;
                    break;
                case 5:
                    toReturn = 1.043;
                    break;
                case 6:
                    toReturn = 1.502;
                    break;
                case 7:
                    toReturn = 2.044;
                    break;
                case 8:
                    toReturn = 2.670;
                    break;
                case 9:
                    toReturn = 3.40;
                    break;
                case 10:
                    toReturn = 4.303;
                    break;
                case 11:
                    toReturn = 5.313;
                    break;
                case 14:
                    toReturn = 7.65;
                    break;
                case 18:
                    toReturn = 13.6;
                    break;
            }
            return toReturn;
        }

        /// <summary>
        /// Returns false when BarSize, Designation, NoBars or BarType holds an empty string, or
        /// when TestVariablesCompletion fails. A null cell value passes these checks; only an empty
        /// string marks the row incomplete.
        /// </summary>
        private bool VerifyRowIsComplete(int rowindex)
        {
            bool rowIsComplete = true;
            if (DGVCards.Rows[rowindex].Cells["BarSize"].Value != null)
            {
                if (DGVCards.Rows[rowindex].Cells["BarSize"].Value.ToString() == "")
                {
                    rowIsComplete = false;
                }
            }
            if (DGVCards.Rows[rowindex].Cells["Designation"].Value != null)
            {
                if (DGVCards.Rows[rowindex].Cells["Designation"].Value.ToString() == "")
                {
                    rowIsComplete = false;
                }
            }
            if (DGVCards.Rows[rowindex].Cells["NoBars"].Value != null)
            {
                if (DGVCards.Rows[rowindex].Cells["NoBars"].Value.ToString() == "")
                {
                    rowIsComplete = false;
                }
            }
            if (DGVCards.Rows[rowindex].Cells["BarType"].Value != null)
            {
                if (DGVCards.Rows[rowindex].Cells["BarType"].Value.ToString() == "")
                {
                    rowIsComplete = false;
                }
                else if (DGVCards.Rows[rowindex].Cells["BarType"].Value.ToString() == "Comment")
                {
                    // For a Comment row, a non-empty Designation sets the flag back to true, which
                    // undoes a blank BarSize or NoBars found above. A blank Designation keeps it
                    // false.
                    if (DGVCards.Rows[rowindex].Cells["Designation"].Value != null)
                    {
                        if (DGVCards.Rows[rowindex].Cells["Designation"].Value.ToString() == "")
                        {
                            rowIsComplete = false;
                        }
                        else
                        {
                            rowIsComplete = true;
                        }
                    }
                }
            }
            
            // Runs last, so a failed variable check overrides every earlier result, including the
            // Comment reset.
            if (!TestVariablesCompletion(rowindex))
            {
                rowIsComplete = false;
            }
            
            return rowIsComplete;
        }
        
        /// <summary>
        /// Checks that every editable dimension column named in Types and TypesVary holds a number.
        /// Rows whose BarType is null or "Comment" skip all checks and return true. Read-only cells
        /// are ignored, so a column locked for the row never blocks completion.
        /// </summary>
        private bool TestVariablesCompletion(int rowindex)
        {
            bool variablesAreComplete = true;
            if (DGVCards.Rows[rowindex].Cells["BarType"].Value != null)
            {
                if (DGVCards.Rows[rowindex].Cells["BarType"].Value.ToString() != "Comment")
                {
                    // With both lists empty, no non-Comment row can count as complete.
                    if (Types.Count == 0 && TypesVary.Count == 0)
                    {
                        variablesAreComplete = false;
                    }
                    // Each char in Types becomes a column name through ToString and must match a
                    // column of DGVCards. An editable cell fails if it is null, empty, not
                    // parseable as a double, or contains two or more periods.
                    for (int i = 0; i < Types.Count; i++)
                    {
                        if (DGVCards.Rows[rowindex].Cells[Types[i].ToString()].ReadOnly == false)
                        {
                            if (DGVCards.Rows[rowindex].Cells[Types[i].ToString()].Value != null)
                            {
                                double usedDuringTest = 0;
                                if (DGVCards.Rows[rowindex].Cells[Types[i].ToString()].Value.ToString() == "")
                                {
                                    variablesAreComplete = false;
                                }
                                else if (!double.TryParse(DGVCards.Rows[rowindex].Cells[Types[i].ToString()].Value.ToString(), out usedDuringTest))
                                {
                                    variablesAreComplete = false;
                                }
                                else if (DGVCards.Rows[rowindex].Cells[Types[i].ToString()].Value.ToString().Count(x => x == '.') >= 2)
                                {
                                    variablesAreComplete = false;
                                }
                            }
                            else
                            {
                                variablesAreComplete = false;
                            }
                        }
                    }
                    // Applies the same null, empty, parse and period checks as the loop above,
                    // this time to the full column names in TypesVary.
                    foreach (string type in TypesVary)
                    {
                        if (DGVCards.Rows[rowindex].Cells[type].ReadOnly == false)
                        {
                            if (DGVCards.Rows[rowindex].Cells[type].Value != null)
                            {
                                double usedDuringTest = 0;
                                if (DGVCards.Rows[rowindex].Cells[type].Value.ToString() == "")
                                {
                                    variablesAreComplete = false;
                                }
                                else if (!double.TryParse(DGVCards.Rows[rowindex].Cells[type].Value.ToString(), out usedDuringTest))
                                {
                                    variablesAreComplete = false;
                                }
                                else if (DGVCards.Rows[rowindex].Cells[type].Value.ToString().Count(x => x == '.') >= 2)
                                {
                                    variablesAreComplete = false;
                                }
                            }
                            else
                            {
                                variablesAreComplete = false;
                            }
                        }
                    }
                }
            }    
            return variablesAreComplete;
        }

        /// <summary>
        /// Returns the end-bend allowance for a style at a bar size, or -1.0 when the pair is not
        /// listed. Style 6 is listed as 0 for every size it appears with.
        /// </summary>
        private double CalcBendLength(int style, int barSize)
        {
            double toReturn = -1.0;
            string key = "";
            // The key is the size digits followed directly by the style digits. Size 4 with style
            // 1 gives "41", which returns 0.5; size 18 with style 3 gives "183", which returns
            // 3.416666667.
            key = barSize.ToString()+style.ToString();

            switch (key)
            {
                case "31":
                    toReturn = 0.416666667;
                    break;
                case "41":
                case "33":
                case "54":
                    toReturn = 1.0 / 2.0;
                    break;
                case "51":
                    toReturn = 0.583333333;
                    break;
                case "61":
                case "43":
                case "65":
                    toReturn = 0.666666667;
                    break;
                case "71":
                case "53":
                    toReturn = 0.833333333;
                    break;
                case "81":
                    toReturn = 0.916666667;
                    break;
                case "91":
                    toReturn = 1 + 1.0 / 4.0;
                    break;
                case "101":
                    toReturn = 1.416666667;
                    break;
                case "111":
                case "93":
                    toReturn = 1.58333333;
                    break;
                case "141":
                    toReturn = 2 + 1.0 / 4.0;
                    break;
                case "181":
                    toReturn = 3;
                    break;
                case "15":
                case "64":
                case "63":
                    toReturn = 1.0;
                    break;
                case "73":
                case "74":
                    toReturn = 1.166666667;
                    break;
                case "83":
                case "84":
                    toReturn = 1.333333333;
                    break;
                case "103":
                    toReturn = 1.833333333;
                    break;
                case "113":
                    toReturn = 2;
                    break;
                case "143":
                    toReturn = 2.583333333;
                    break;
                case "183":
                    toReturn = 3.416666667;
                    break;
                case "34":
                case "35":
                    toReturn = 0.333333333;
                    break;
                case "44":
                case "45":
                    toReturn = 1.0 / 4.0 + 1.0 / 8.0;
                    break;
                case "55":
                    toReturn = 0.458333333;
                    break;
                case "75":
                    toReturn = 3.0 / 4.0;
                    break;
                case "85":
                    toReturn = 7.0 / 8.0;
                    break;
                case "36":
                case "46":
                case "56":
                case "66":
                case "76":
                case "86":
                case "96":
                case "106":
                case "116":
                case "146":
                case "186":
                    toReturn = 0;
                    break;
                // Any unlisted pair keeps the starting value of -1.0.
                default:
                    break;
            }

            return toReturn;
        }

        /// <summary>
        /// Returns the text before the first '[', so "Footing[4]" gives "Footing". Text without '['
        /// comes back whole.
        /// </summary>
        private string RemoveParens(string text)
        {
            return text.Split('[')[0];
        }

        /// <summary>
        /// Replaces the card list of the sub-unit that matches the node. The unit is matched by the
        /// parent node's text, and the sub-unit by the node text up to '['. A null node saves
        /// nothing.
        /// </summary>
        private void SaveCardsForSubUnit(TreeNode subUnit)
        {
            foreach (Unit unit in allUnits)
            {
                if (subUnit != null)
                {
                    if (unit.Name == subUnit.Parent.Text)
                    {
                        foreach (SubUnit sub in unit.SubUnits)
                        {
                            if (sub.Name == RemoveParens(subUnit.Text))
                            {
                                // Each matching sub-unit receives a freshly built list from
                                // whatever rows the grid holds at that moment.
                                sub.Cards = BuildCardList();
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds one Card per grid row that has content. It reads EditedFormattedValue, so text
        /// still being typed in the current cell is included.
        /// </summary>
        private List<Card> BuildCardList()
        {
            string BarSize;
            string Designation;
            string BarType;
            string NoBars;
            string VariedSets;
            string A;
            string G;
            string B;
            string BMax;
            string C;
            string CMax;
            string D;
            string DMax;
            string E;
            string EMax;
            string F;
            string FMax;
            string H;
            string J;
            string K;
            string N;
            string O;

            List<Card> toReturn = new List<Card>();
            foreach(DataGridViewRow row in DGVCards.Rows)
            {
                Card tempCard = new Card();

                // The values come back as display strings, so numbers are parsed again below. Each
                // column name must exist in DGVCards.
                BarSize = (row.Cells["BarSize"].EditedFormattedValue.ToString());
                Designation = (row.Cells["Designation"].EditedFormattedValue.ToString());
                BarType = (row.Cells["BarType"].EditedFormattedValue.ToString());
                NoBars = (row.Cells["NoBars"].EditedFormattedValue.ToString());
                VariedSets = (row.Cells["VariedSets"].EditedFormattedValue.ToString());
                A = (row.Cells["A"].EditedFormattedValue.ToString());
                G = (row.Cells["G"].EditedFormattedValue.ToString());
                B = (row.Cells["B"].EditedFormattedValue.ToString());
                BMax = (row.Cells["BMax"].EditedFormattedValue.ToString());
                C = (row.Cells["C"].EditedFormattedValue.ToString());
                CMax = (row.Cells["CMax"].EditedFormattedValue.ToString());
                D = (row.Cells["D"].EditedFormattedValue.ToString());
                DMax = (row.Cells["DMax"].EditedFormattedValue.ToString());
                E = (row.Cells["E"].EditedFormattedValue.ToString());
                EMax = (row.Cells["EMax"].EditedFormattedValue.ToString());
                F = (row.Cells["F"].EditedFormattedValue.ToString());
                FMax = (row.Cells["FMax"].EditedFormattedValue.ToString());
                H = (row.Cells["H"].EditedFormattedValue.ToString());
                J = (row.Cells["J"].EditedFormattedValue.ToString());
                K = (row.Cells["K"].EditedFormattedValue.ToString());
                N = (row.Cells["N"].EditedFormattedValue.ToString());
                O = (row.Cells["O"].EditedFormattedValue.ToString());

                // IsInt writes back into the grid. A BarSize, NoBars, VariedSets, A or G cell that
                // is not a whole number, such as "3.5", is cleared and stored as 0.
                tempCard.BarSize = IsInt(BarSize, "BarSize",row);
                tempCard.Designation = Designation;
                // BarType must be set before the H length, because IsItBlank keeps a read-only H
                // value only for bar types "16", "40" and "42".
                tempCard.BarType = BarType;
                tempCard.NumberOfBars = IsInt(NoBars, "NoBars",row);
                tempCard.NumberOfSets = IsInt(VariedSets, "VariedSets",row);
                tempCard.AStyle = IsInt(A, "A",row);
                tempCard.GStyle = IsInt(G, "G",row);
                // A length from a read-only cell is stored as empty and flagged blank, whatever
                // the cell shows.
                tempCard.BLength = IsItBlank(B, row.Cells["B"].ReadOnly, tempCard, "B");
                // Each Max is converted before its Min, because IsThereMin reads the Max blank
                // flag. The Min takes the same text as the main length cell, so BMin equals B
                // whenever B is editable.
                tempCard.BMax = IsItBlank(BMax, row.Cells["BMax"].ReadOnly, tempCard, "BMax");
                tempCard.BMin = IsThereMin(B, row.Cells["B"].ReadOnly, tempCard, "BMin");
                tempCard.CLength = IsItBlank(C, row.Cells["C"].ReadOnly, tempCard, "C");
                tempCard.CMax = IsItBlank(CMax, row.Cells["CMax"].ReadOnly, tempCard, "CMax");
                tempCard.CMin = IsThereMin(C, row.Cells["C"].ReadOnly, tempCard, "CMin");
                tempCard.DLength = IsItBlank(D, row.Cells["D"].ReadOnly, tempCard, "D");
                tempCard.DMax = IsItBlank(DMax, row.Cells["DMax"].ReadOnly, tempCard, "DMax");
                tempCard.DMin = IsThereMin(D, row.Cells["D"].ReadOnly, tempCard, "DMin");
                tempCard.ELength = IsItBlank(E, row.Cells["E"].ReadOnly, tempCard, "E");
                tempCard.EMax = IsItBlank(EMax, row.Cells["EMax"].ReadOnly, tempCard, "EMax");
                tempCard.EMin = IsThereMin(E, row.Cells["E"].ReadOnly, tempCard, "EMin");
                tempCard.FLength = IsItBlank(F, row.Cells["F"].ReadOnly, tempCard, "F");
                tempCard.FMax = IsItBlank(FMax, row.Cells["FMax"].ReadOnly, tempCard, "FMax");
                tempCard.FMin = IsThereMin(F, row.Cells["F"].ReadOnly, tempCard, "FMin");
                tempCard.HLength = IsItBlank(H, row.Cells["H"].ReadOnly, tempCard, "H");
                tempCard.JLength = IsItBlank(J, row.Cells["J"].ReadOnly, tempCard, "J");
                tempCard.KLength = IsItBlank(K, row.Cells["K"].ReadOnly, tempCard, "K");
                tempCard.NLength = IsItBlank(N, row.Cells["N"].ReadOnly, tempCard, "N");
                tempCard.OLength = IsItBlank(O, row.Cells["O"].ReadOnly, tempCard, "O");
                // Computed last, after every length and blank flag on the card has been set, and
                // stored as text.
                tempCard.TotalLength = (CalculateBarLength(tempCard)).ToString();
                // Rows with nothing in BarSize, Designation, BarType, NoBars or VariedSets are
                // left out, even if they hold lengths.
                if (!VerifyCardIsEmpty(tempCard))
                {
                    toReturn.Add(tempCard);
                }
            }
            // Set even when no row made it into the list.
            changes = true;
            return toReturn;
        }

        /// <summary>
        /// Treats a card as empty only when BarSize, NumberOfBars and NumberOfSets are 0 and
        /// Designation and BarType are empty strings. Any one of them being set keeps the card.
        /// </summary>
        private bool VerifyCardIsEmpty(Card tempCard)
        {
            bool isEmpty = true;
            if (tempCard.BarSize != 0 || tempCard.Designation != "" || tempCard.BarType != "" || tempCard.NumberOfBars != 0 || tempCard.NumberOfSets != 0)
            {
                isEmpty = false;
            }
            return isEmpty;
        }

        /// <summary>
        /// Returns the Min text for a dimension, blanked and flagged when its cell is read-only.
        /// When the cell is editable, the Min is marked usable only if the matching Max was not
        /// flagged blank; otherwise the Min flag keeps whatever value the card already had. A name
        /// not in the switch returns the input unchanged and sets no flag.
        /// </summary>
        private string IsThereMin(string incomingString, bool readOnly, Card card, string selectVariable)
        {
            string tempString;
            tempString = incomingString;
            switch (selectVariable)
            {      
                case "BMin":
                    if (readOnly)
                    {
                        card.isBlankBMin = true;
                        tempString = "";
                    }
                    else
                    {
                        if (!card.isBlankBMax)
                        {
                            card.isBlankBMin = false;
                        }
                    }
                    break;
                case "CMin":
                    if (readOnly)
                    {
                        card.isBlankCMin = true;
                        tempString = "";
                    }
                    else
                    {
                        if (!card.isBlankCMax)
                        {
                            card.isBlankCMin = false;
                        }
                    }
                    break;
                case "DMin":
                    if (readOnly)
                    {
                        card.isBlankDMin = true;
                        tempString = "";
                    }
                    else
                    {
                        if (!card.isBlankDMax)
                        {
                            card.isBlankDMin = false;
                        }
                    }
                    break;
                case "EMin":
                    if (readOnly)
                    {
                        card.isBlankEMin = true;
                        tempString = "";
                    }
                    else
                    {
                        if (!card.isBlankEMax)
                        {
                            card.isBlankEMin = false;
                        }
                    }
                    break;
                case "FMin":
                    if (readOnly)
                    {
                        card.isBlankFMin = true;
                        tempString = "";
                    }
                    else
                    {
                        if (!card.isBlankFMax)
                        {
                            card.isBlankFMin = false;
                        }
                    }
                    break;
                case "OMin":
                    if (readOnly)
                    {
                        card.isBlankOMin = true;
                        tempString = "";
                    }
                    else
                    {
                        if (!card.isBlankOMax)
                        {
                            card.isBlankOMin = false;
                        }
                    }
                    break;
            }
            return tempString;
               
        }

        /// <summary>
        /// Returns the text for a length, blanked and flagged blank when the cell is read-only, or
        /// flagged not blank when it is editable. A name not in the switch returns the text
        /// unchanged and sets no flag.
        /// </summary>
        private string IsItBlank(string incomingString, bool readOnly, Card card, string selectVariable)
        {
            string tempString;
            tempString = incomingString;

            switch (selectVariable)
            {
                case "B":
                    if (readOnly)
                    {
                        card.isBlankB = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankB = false; 
                    }
                    break;
                case "BMax":
                    if (readOnly)
                    {
                        card.isBlankBMax = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankBMax = false;
                    }
                    break;
                case "C":
                    if (readOnly)
                    {
                        card.isBlankC = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankC = false;
                    }
                    break;
                case "CMax":
                    if (readOnly)
                    {
                        card.isBlankCMax = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankCMax = false;
                    }
                    break;
                case "D":
                    if (readOnly)
                    {
                        card.isBlankD = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankD = false;
                    }
                    break;
                case "DMax":
                    if (readOnly)
                    {
                        card.isBlankDMax = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankDMax = false;
                    }
                    break;
                case "E":
                    if (readOnly)
                    {
                        card.isBlankE = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankE = false;
                    }
                    break;
                case "EMax":
                    if (readOnly)
                    {
                        card.isBlankEMax = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankEMax = false;
                    }
                    break;
                case "F":
                    if (readOnly)
                    {
                        card.isBlankF = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankF = false;
                    }
                    break;
                case "FMax":
                    if (readOnly)
                    {
                        card.isBlankFMax = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankFMax = false;
                    }
                    break;
                case "H":
                    if (readOnly)
                    {
                        // For bar types "16", "40" and "42", a read-only H still counts: its text
                        // is kept and flagged not blank. For other types, a read-only H becomes
                        // empty.
                        if (card.BarType == "16" || card.BarType == "40" || card.BarType == "42")
                        {
                            card.isBlankH = false;
                        }
                        else
                        {
                            card.isBlankH = true;
                            tempString = "";
                        }
                    }
                    else
                    {
                         card.isBlankH = false;
                    }
                    break;
                case "J":
                    if (readOnly)
                    {
                        card.isBlankJ = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankJ = false;
                    }
                    break;
                case "K":
                    if (readOnly)
                    {
                        card.isBlankK = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankK = false;
                    }
                    break;
                case "N":
                    if (readOnly)
                    {
                        card.isBlankN = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankN = false;
                    }
                    break;
                case "O":
                    if (readOnly)
                    {
                        card.isBlankO = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankO = false;
                    }
                    break;
                case "OMax":
                    if (readOnly)
                    {
                        card.isBlankOMax = true;
                        tempString = "";
                    }
                    else
                    {
                        card.isBlankOMax = false;
                    }
                    break;
            }
            return tempString;
            
        }
        /// <summary>
        /// Computes a bar's total length from its BarType by summing the dimension lengths that
        /// shape uses. Lengths are parsed with IsDouble, so blank or bad text counts as 0. Type
        /// "0", and any type not in the switch, gives 0.
        /// </summary>
        private double CalculateBarLength(Card incomingCard)
        {
            double calcBendLength = 0;
            string BarType = incomingCard.BarType;
            int BarSize = incomingCard.BarSize;
            int A = incomingCard.AStyle;
            int G = incomingCard.GStyle;
            double B = IsDouble(incomingCard.BLength);
            bool BMinBlank = incomingCard.isBlankBMin;
            bool BMaxBlank = incomingCard.isBlankBMax;
            double BMin = IsDouble(incomingCard.BMin);
            double BMax = IsDouble(incomingCard.BMax);
            double BMiddle = ((BMin + BMax) / 2);
            double C = IsDouble(incomingCard.CLength);
            bool CMinBlank = incomingCard.isBlankCMin;
            bool CMaxBlank = incomingCard.isBlankCMax;
            double CMin = IsDouble(incomingCard.CMin);
            double CMax = IsDouble(incomingCard.CMax);
            double CMiddle = ((CMin + CMax) / 2);
            double DLength = IsDouble(incomingCard.DLength);
            bool DMinBlank = incomingCard.isBlankDMin;
            bool DMaxBlank = incomingCard.isBlankDMax;
            double DMin = IsDouble(incomingCard.DMin);
            double DMax = IsDouble(incomingCard.DMax);
            double DMiddle = ((DMin + DMax) / 2);
            double ELength = IsDouble(incomingCard.ELength);
            double FLength = IsDouble(incomingCard.FLength);
            double HLength = IsDouble(incomingCard.HLength);
            double JLength = IsDouble(incomingCard.JLength);
            double KLength = IsDouble(incomingCard.KLength);
            double NLength = IsDouble(incomingCard.NLength);
            double OLength = IsDouble(incomingCard.OLength);
            bool OMinBlank = incomingCard.isBlankOMin;
            bool OMaxBlank = incomingCard.isBlankOMax;
            double OMin = IsDouble(incomingCard.OMin);
            double OMax = IsDouble(incomingCard.OMax);
            double OMiddle = ((OMin + OMax) / 2);
            // A range is used only when both its Min and Max are flagged usable; then the midpoint
            // replaces the single length. With B of 10 and BMax of 14, both editable, BLengthToUse
            // is 12. The same rule applies to C, D and O below. Some formulas use these values and
            // others use plain B, C and DLength.
            double BLengthToUse;
            if (BMinBlank == false && BMaxBlank == false)
            {
                BLengthToUse = BMiddle;
            }
            else
            {
                BLengthToUse = B;
            }

            double CLengthToUse;
            if (CMinBlank == false && CMaxBlank == false)
            {
                CLengthToUse = CMiddle;
            }
            else
            {
                CLengthToUse = C;
            }

            double DLengthToUse;
            if(DMinBlank == false && DMaxBlank == false)
            {
                DLengthToUse = DMiddle;
            }
            else
            {
                DLengthToUse = DLength;
            }

            double OLengthToUse;
            if (OMinBlank == false && OMaxBlank == false)
            {
                OLengthToUse = OMiddle;
            }
            else
            {
                OLengthToUse = OLength;
            }
            //Add everything
            switch (BarType)
            {
                case "0":
                    break;
                case "1":
                    // Takes only the B length, or the B midpoint when a range is set.
                    calcBendLength = BLengthToUse;
                break;
                case "2":
                    calcBendLength = CLengthToUse + B * NLength;
                break;
                case "3":
                    calcBendLength = B;
                    break;
                case "4":
                    // Each end bend adds the allowance from CalcBendLength for its style and bar
                    // size. A style or size pair that is not listed adds nothing.
                    calcBendLength = (2 * BLengthToUse) + (2 * CLengthToUse) + Math.Max(0.0, CalcBendLength(A,BarSize)) + Math.Max(0.0, CalcBendLength(G, BarSize));
                break;
                case "5":
                    calcBendLength = (2 * BLengthToUse) + CLengthToUse + DLength + ELength;
                break;
                case "6":
                    calcBendLength = (2 * B) + C + DLength + ELength;
                break;
                case "7":
                    calcBendLength = (2 * B) + C + DLength + ELength;
                break;
                case "8":
                    calcBendLength = B + C + DLength + ELength + FLength;
                break;
                case "9":
                    // hypot(DLength, C) adds a sloped run whose two legs are D and C, on top of
                    // the straight C and the two end bends.
                    calcBendLength = B + C + ELength + Math.Max(0.0, CalcBendLength(A,BarSize)) + Math.Max(0.0, CalcBendLength(G,BarSize)) + hypot(DLength, C);
                break;
                case "10":
                    calcBendLength = BLengthToUse + CLengthToUse;
                break;
                case "11":
                    calcBendLength = BLengthToUse + CLengthToUse + DLengthToUse;
                break;
                case "12":
                    calcBendLength = B + C;
                break;
                case "13":
                    calcBendLength = (B + C + DLength);
                break;
                case "14":
                    calcBendLength = B + C;
                break;
                case "15":
                    calcBendLength = (BLengthToUse + CLengthToUse + DLengthToUse);
                break;
                case "16":
                    // With N of 3 this is E + F + 2·D + 1·C + 4·hypot(B, B). hypot(B, B) is B
                    // times the square root of 2, so a B of 1 adds about 5.657.
                    calcBendLength = ELength + FLength + ((NLength)-1) * DLength + ((NLength) - 2) * C + ((2 * NLength) - 2) * hypot(B, B);
                break;
                case "17":
                    calcBendLength = BLengthToUse + Math.Max(0.0, CalcBendLength(A, BarSize));
                break;
                case "18":
                    calcBendLength = BLengthToUse + Math.Max(0.0, CalcBendLength(A,BarSize)) + Math.Max(0.0, CalcBendLength(G,BarSize));
                break;
                case "19":
                    calcBendLength = (JLength + FLength + HLength + hypot(B,DLength) + hypot(C,ELength));
                break;
                case "20":
                    calcBendLength = HLength + FLength + hypot(B, DLength) + hypot(C, ELength);
                break;
                case "21":
                    calcBendLength = KLength + JLength + HLength + FLength + hypot(B,DLength) + hypot(C,ELength);
                break;
                case "22":
                    calcBendLength = FLength + ELength + C + hypot(B, DLength);
                break;
                case "23":
                    // Adds π·C to the two straight lengths, where case 24 adds 2π·C and case 38
                    // doubles the straight parts as well.
                    calcBendLength = B + DLength + Math.PI*C;
                break;
                case "24":
                    calcBendLength = B + 2* Math.PI * C;
                break;
                case "25":
                    calcBendLength = C + ELength + FLength + hypot(B,DLength) + HLength;
                break;
                case "26":
                    calcBendLength = B + DLength + C + ELength;
                break;
                case "27":
                    calcBendLength = HLength + FLength + DLength + B + JLength + hypot(C,ELength);
                break;
                case "28":
                    calcBendLength = B + C + hypot(DLength,ELength);
                break;
                case "29":
                    calcBendLength = B + C + DLength + ELength;
                break;
                case "30":
                    calcBendLength = FLength + hypot(DLength, ELength) + hypot(B,C);
                break;
                case "31":
                    calcBendLength = FLength + HLength + hypot(DLength, ELength) + hypot(B,C);
                break;
                case "32":
                    calcBendLength = B + C + DLength;
                break;
                case "33":
                    calcBendLength = B + Math.Max(0.0, CalcBendLength(A,BarSize));
                break;
                case "34":
                    calcBendLength = B;
                break;
                case "35":
                    calcBendLength = B + C + hypot(DLength, ELength);
                break;
                case "36":
                    // 2π·C·(O/360) is the length of an arc of O degrees on a circle of radius C;
                    // with C of 1 and O of 90 it adds about 1.571. This uses OLength directly, not
                    // the O midpoint.
                    calcBendLength = B + ELength + DLength + 2 * Math.PI * C *(OLength / 360);
                break;
                case "37":
                    calcBendLength = B + C + DLength + ELength;
                break;
                case "38":
                    calcBendLength = 2 * B + 2 * DLength + 2*Math.PI*C;
                break;
                case "39":
                    // Ceiling rounds B / C + N up to a whole count before multiplying by π·D; with
                    // B of 10, C of 4 and N of 1, the count is ceil(3.5) = 4. A C of 0 makes B / C
                    // infinite, or NaN when B is also 0, and that value is returned.
                    calcBendLength = Math.PI * DLength * Math.Ceiling(B / C + NLength);
                break;
                case "40":
                    // Follows the same pattern as case 16 but with N - 1 C segments and 2N - 1
                    // diagonal runs; with N of 3 that is 2·C and 5·hypot(B, B).
                    calcBendLength = ELength + FLength + ((NLength) - 1) * DLength + ((NLength) - 1) * C + ((2 * NLength) - 1) * hypot(B, B);
                break;
                case "41":
                    calcBendLength = B + C + DLength + ELength + FLength + HLength + KLength;
                break;
                case "42":
                    // Each of the two hypot(B, B) runs adds B times the square root of 2.
                    calcBendLength = C + DLength + ELength + 2 * hypot(B, B);
                break;
                case "43":
                    calcBendLength = ELength + C + FLength + 2 * HLength + 2 * hypot(B, DLength);
                break;
            }
            // BuildCardList turns this value into the card's TotalLength text.
            return calcBendLength;
        }
        /// <summary>
        /// Returns the hypotenuse of a right triangle from its two legs, so 3 and 4 give 5.
        /// </summary>
        private double hypot(double d, double c)
        {
            return Math.Sqrt((d*d) + (c*c));
        }
        /// <summary>
        /// Parses with double.TryParse under the current culture and returns 0 when parsing fails.
        /// Empty or non-numeric text therefore counts as zero length in CalculateBarLength.
        /// </summary>
        private double IsDouble(string incomingString)
        {
            double parseDouble;
            if (double.TryParse(incomingString, out parseDouble))
            {
                return parseDouble;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Returns the parsed whole number. When the text is not a valid int, the named cell in the
        /// given row is cleared and 0 is returned; empty text also gives 0 and rewrites the cell
        /// with "".
        /// </summary>
        private int IsInt(string incomingString, string columnName, DataGridViewRow row)
        {
            int parseInt;
            if (int.TryParse(incomingString,out parseInt))
            {
                return parseInt;
            }
            else
            {
                row.Cells[columnName].Value = "";
                return 0;
            }
        }
    }
}
