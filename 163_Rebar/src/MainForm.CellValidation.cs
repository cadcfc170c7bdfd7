/*
 * Keeps the card grid and the unit/subunit model in step for the selected tree node. Edits to a
 * row recompute its H length from the bar type's measurements and mark the row "Complete" or "Not
 * Complete". Grid row i maps to Cards[i] of the subunit named by selectedTreeNode under its parent
 * unit in allUnits. Renames and deletes change allUnits and then rebuild the tree, and saving
 * writes all of allUnits to XML and clears the changes flag. The remaining helpers turn
 * decimal-foot lengths into feet, whole inches and quarter-inch fractions, and redraw the style
 * pictures for the current row.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Rebar
{
    public partial class MainForm : Form
    {
        #region "Cell Validation and Handling"

        /// <summary>
        /// Recomputes H for one row, then sets that row's status cell and, when the row is
        /// incomplete, zeroes the matching card's TotalLength. selectedTreeNode must be a subunit
        /// node, because its Parent.Text is read whenever the index is in range.
        /// </summary>
        private void RowValidation(int rowI)
        {
            // The last grid row is excluded. For a grid with 5 rows, only indexes 0 to 3 are
            // processed, and any other index does nothing at all.
            if (rowI > -1 && rowI < DGVCards.Rows.Count - 1)
            {
                if (DGVCards.Rows[rowI].Cells["BarType"] != null)
                {
                    if (DGVCards.Rows[rowI].Cells["BarType"].Value != null)
                    {
                        // H is computed only for bar types "16", "40" and "42", and only when
                        // every cell its formula uses is non-null. Any other bar type still
                        // reaches the status step below.
                        if (((DGVCards.Rows[rowI].Cells["BarType"].Value.ToString() == "16") && (DGVCards.Rows[rowI].Cells["B"].Value != null) && (DGVCards.Rows[rowI].Cells["F"].Value != null) && (DGVCards.Rows[rowI].Cells["C"].Value != null) && (DGVCards.Rows[rowI].Cells["D"].Value != null) && (DGVCards.Rows[rowI].Cells["E"].Value != null) && (DGVCards.Rows[rowI].Cells["N"].Value != null)))
                        {
                            double tB = -1;
                            double tC = -1;
                            double tD = -1;
                            double tE = -1;
                            double tF = -1;
                            double tN = -1;

                            if (DGVCards.Rows[rowI].Cells["B"].Value.ToString() != "")
                            {
                                tB = Convert.ToDouble(DGVCards.Rows[rowI].Cells["B"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["C"].Value.ToString() != "")
                            {
                                tC = Convert.ToDouble(DGVCards.Rows[rowI].Cells["C"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["D"].Value.ToString() != "")
                            {
                                tD = Convert.ToDouble(DGVCards.Rows[rowI].Cells["D"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["E"].Value.ToString() != "")
                            {
                                tE = Convert.ToDouble(DGVCards.Rows[rowI].Cells["E"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["F"].Value.ToString() != "")
                            {
                                tF = Convert.ToDouble(DGVCards.Rows[rowI].Cells["F"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["N"].Value.ToString() != "")
                            {
                                tN = Convert.ToDouble(DGVCards.Rows[rowI].Cells["N"].Value);
                            }

                            if (tB != -1 && tC != -1 && tD != -1 && tE != -1 && tF != -1 && tN != -1)
                            {
                                // Example for type 16 with F=2, B=1, N=3, D=4, C=5, E=6: 2 +
                                // (6-2)*1 + (3-1)*4 + (3-2)*5 + 6 = 25.
                                DGVCards.Rows[rowI].Cells["H"].Value = tF + (((2 * tN) - 2) * tB) + ((tN - 1) * tD) + ((tN - 2) * tC) + tE;
                            }
                        }
                        else if (((DGVCards.Rows[rowI].Cells["BarType"].Value.ToString() == "40") && (DGVCards.Rows[rowI].Cells["B"].Value != null) && (DGVCards.Rows[rowI].Cells["F"].Value != null) && (DGVCards.Rows[rowI].Cells["C"].Value != null) && (DGVCards.Rows[rowI].Cells["D"].Value != null) && (DGVCards.Rows[rowI].Cells["E"].Value != null) && (DGVCards.Rows[rowI].Cells["N"].Value != null)))
                        {
                            double tB = -1;
                            double tC = -1;
                            double tD = -1;
                            double tE = -1;
                            double tF = -1;
                            double tN = -1;

                            if (DGVCards.Rows[rowI].Cells["B"].Value.ToString() != "")
                            {
                                tB = Convert.ToDouble(DGVCards.Rows[rowI].Cells["B"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["C"].Value.ToString() != "")
                            {
                                tC = Convert.ToDouble(DGVCards.Rows[rowI].Cells["C"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["D"].Value.ToString() != "")
                            {
                                tD = Convert.ToDouble(DGVCards.Rows[rowI].Cells["D"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["E"].Value.ToString() != "")
                            {
                                tE = Convert.ToDouble(DGVCards.Rows[rowI].Cells["E"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["F"].Value.ToString() != "")
                            {
                                tF = Convert.ToDouble(DGVCards.Rows[rowI].Cells["F"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["N"].Value.ToString() != "")
                            {
                                tN = Convert.ToDouble(DGVCards.Rows[rowI].Cells["N"].Value);
                            }

                            if (tB != -1 && tC != -1 && tD != -1 && tE != -1 && tF != -1 && tN != -1)
                            {
                                // Type 40 weights differ from type 16: B is counted 2N-1 times and
                                // C is counted N-1 times. With the same F=2, B=1, N=3, D=4, C=5,
                                // E=6: 2 + 5*1 + 2*5 + 2*4 + 6 = 31.
                                DGVCards.Rows[rowI].Cells["H"].Value = tF + (((2 * tN) - 1) * tB) + ((tN - 1) * tC) + ((tN - 1) * tD) + tE;
                            }
                        }
                        else if (((DGVCards.Rows[rowI].Cells["BarType"].Value.ToString() == "42") && (DGVCards.Rows[rowI].Cells["B"].Value != null) && (DGVCards.Rows[rowI].Cells["C"].Value != null) && (DGVCards.Rows[rowI].Cells["D"].Value != null) && (DGVCards.Rows[rowI].Cells["E"].Value != null)))
                        {
                            double tB = -1;
                            double tC = -1;
                            double tD = -1;
                            double tE = -1;

                            if (DGVCards.Rows[rowI].Cells["B"].Value.ToString() != "")
                            {
                                tB = Convert.ToDouble(DGVCards.Rows[rowI].Cells["B"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["C"].Value.ToString() != "")
                            {
                                tC = Convert.ToDouble(DGVCards.Rows[rowI].Cells["C"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["D"].Value.ToString() != "")
                            {
                                tD = Convert.ToDouble(DGVCards.Rows[rowI].Cells["D"].Value);
                            }

                            if (DGVCards.Rows[rowI].Cells["E"].Value.ToString() != "")
                            {
                                tE = Convert.ToDouble(DGVCards.Rows[rowI].Cells["E"].Value);
                            }

                            if (tB != -1 && tC != -1 && tD != -1 && tE != -1)
                            {
                                // Type 42 uses no N or F. With B=1, C=5, D=4, E=6: 5 + 2*1 + 4 + 6
                                // = 17.
                                DGVCards.Rows[rowI].Cells["H"].Value = tC + (2 * tB) + tD + tE;
                            }
                        }
                    }
                }

                // The Complete status is set only when a matching unit and subunit are found and
                // the row index is below that subunit's card count. If not, the row's status cell
                // is left as it was.
                if (VerifyRowIsComplete(rowI))
                {
                    foreach (Unit unit in allUnits)
                    {
                        if (unit.Name == selectedTreeNode.Parent.Text)
                        {
                            foreach (SubUnit subunit in unit.SubUnits)
                            {
                                if (subunit.Name == RemoveParens(selectedTreeNode.Text))
                                {
                                    // The index loop only finds the card whose position equals the
                                    // row index, so grid rows and cards are matched purely by
                                    // order.
                                    for (int i = 0; i < subunit.Cards.Count; i++)
                                    {
                                        if (rowI == i)
                                        {
                                            DGVCards.Rows[rowI].Cells["CardStatus"].Style.BackColor = Color.FromName("LightGreen");
                                            DGVCards.Rows[rowI].Cells["CardStatus"].Value = "Complete";
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    // The status is set to Not Complete before the model lookup, so the cell turns
                    // pink even when no card matches the row.
                    DGVCards.Rows[rowI].Cells["CardStatus"].Value = "Not Complete";
                    DGVCards.Rows[rowI].Cells["CardStatus"].Style.BackColor = Color.FromName("Pink");
                    foreach (Unit unit in allUnits)
                    {
                        if (unit.Name == selectedTreeNode.Parent.Text)
                        {
                            foreach (SubUnit subunit in unit.SubUnits)
                            {
                                if (subunit.Name == RemoveParens(selectedTreeNode.Text))
                                {
                                    for (int i = 0; i < subunit.Cards.Count; i++)
                                    {
                                        if (rowI == i)
                                        {
                                            // An incomplete row stores "0" as the card's total
                                            // length. CheckIfAnyCardsAreComplete* then stops
                                            // counting this card by its length.
                                            subunit.Cards[i].TotalLength = (0).ToString();
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds a copy of the row, then assigns each cell's Value by index, so the copy shows the
        /// same values as the source row.
        /// </summary>
        public DataGridViewRow CloneWithValues(DataGridViewRow row)
        {
            DataGridViewRow clonedRow = (DataGridViewRow)row.Clone();
            for (Int32 index = 0; index < row.Cells.Count; index++)
            {
                clonedRow.Cells[index].Value = row.Cells[index].Value;
            }
            return clonedRow;
        }

        #endregion "Cell Validation and Handling"

        #region "Tree and Grid Stuff"

        /// <summary>
        /// A root node, with no parent, is renamed as a Unit. Any other node is renamed as a
        /// SubUnit, and the dialog's required count is passed along. Nothing changes unless the
        /// dialog returns OK.
        /// </summary>
        private void OpenRenameForm(TreeNode node)
        {
            if (node.Parent == null) // this is a Unit
            {
                RenameForm renameForm = new RenameForm(node);
                if (renameForm.ShowDialog() == DialogResult.OK)
                {
                    RenameUnit(renameForm.OldItemName, renameForm.NewItemName);
                }
            }
            else // this is a SubUnit
            {
                RenameForm renameForm = new RenameForm(node);
                if (renameForm.ShowDialog() == DialogResult.OK)
                {
                    // The old name is cut at the first '[' so that a suffix on the node text
                    // doesn't block the match against the stored subunit name.
                    RenameSubUnit((renameForm.OldItemName).Split('[')[0], renameForm.NewItemName, node.Parent, renameForm.SubUnitNumRequired);
                }
            }
        }

        /// <summary>
        /// Every unit with the old name is renamed. The tree is rebuilt once per match, and not at
        /// all when nothing matches.
        /// </summary>
        private void RenameUnit(string oldItemName, string newItemName)
        {
            foreach (Unit unit in allUnits)
            {
                if (unit.Name == oldItemName)
                {
                    unit.Name = newItemName;
                    RefreshUnitTreeView();
                }
            }
        }

        /// <summary>
        /// Renames matching subunits only under the unit whose name equals the parent node's text,
        /// and sets their NumRequired from the dialog. The tree is rebuilt even if nothing matched.
        /// </summary>
        private void RenameSubUnit(string oldItemName, string newItemName, TreeNode parent, int subUnitNumRequired)
        {
            foreach (Unit unit in allUnits)
            {
                if (parent.Text == unit.Name)
                {
                    foreach (SubUnit subunit in unit.SubUnits)
                    {
                        // Duplicate subunit names under one unit are all renamed together.
                        if (subunit.Name == RemoveNumRequired(oldItemName))
                        {
                            subunit.Name = newItemName;
                            subunit.NumRequired = subUnitNumRequired;
                        }
                    }
                }
            }
            RefreshUnitTreeView();
        }

        /// <summary>
        /// Returns the text before the first '['. For "Wall[3]" it returns "Wall", and text with no
        /// '[' comes back whole.
        /// </summary>
        private string RemoveNumRequired(string oldItemName)
        {
            return oldItemName.Split('[')[0];
        }

        #endregion "Tree and Grid Stuff"

        #region "Card and Data Grid View Helpers"

        private void ClearPictureBoxes()
        {
            pictureBox1.Image = null;
            pictureboxA.Image = null;
            pictureboxG.Image = null;
        }

        /// <summary>
        /// Flags are only ever cleared here, never set back to true. Lengths that are empty or zero
        /// leave a card's flags as they are, and any non-empty length or max must hold numeric
        /// text.
        /// </summary>
        private void VerifyIsBlankStatus()
        {
            // if any part of a card has a value set isBLANK status to false for that part

            foreach (Unit unit in allUnits)
            {
                foreach (SubUnit subunit in unit.SubUnits)
                {
                    foreach (Card card in subunit.Cards)
                    {
                        if (card.BLength != "")
                        {
                            // The Min flag also needs NumberOfSets above 0. The Max flag further
                            // needs a positive max, so a card with no sets keeps both its Min and
                            // Max flags.
                            if (Convert.ToDouble(card.BLength) > 0) { card.isBlankB = false; if (card.NumberOfSets > 0) { card.isBlankBMin = false; if (card.BMax != "") { if (Convert.ToDouble(card.BMax) > 0) { card.isBlankBMax = false; } } } }
                        }
                        if (card.CLength != "")
                        {
                            if (Convert.ToDouble(card.CLength) > 0) { card.isBlankC = false; if (card.NumberOfSets > 0) { card.isBlankCMin = false; if (card.CMax != "") { if (Convert.ToDouble(card.CMax) > 0) { card.isBlankCMax = false; } } } }
                        }
                        if (card.DLength != "")
                        {
                            if (Convert.ToDouble(card.DLength) > 0) { card.isBlankD = false; if (card.NumberOfSets > 0) { card.isBlankDMin = false; if (card.DMax != "") { if (Convert.ToDouble(card.DMax) > 0) { card.isBlankDMax = false; } } } }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Shows the picture for a row's style code in column A or G. A rowIndex of -1 means the
        /// current cell's row. An empty or unknown styleType greys and clears both style boxes.
        /// </summary>
        private void UpdateStyleDrawing(string styleType = "", int rowIndex = -1)
        {
            // While the mouse is over the tree view, both style boxes are greyed and emptied,
            // whatever styleType and rowIndex were passed.
            if (mouseInTreeView)
            {
                pictureboxA.BackColor = Color.FromName("LightGray");
                pictureboxG.BackColor = Color.FromName("LightGray");
                pictureboxA.Image = null;
                pictureboxG.Image = null;
            }
            else
            {
                if (DGVCards.Rows.Count > 0)
                {
                    // If no row is given and currentCell is null, rowIndex stays -1 and the method
                    // changes nothing.
                    if (rowIndex == -1)
                    {
                        if (currentCell != null)
                        {
                            rowIndex = currentCell.RowIndex;
                        }
                    }

                    if (rowIndex > -1)
                    {
                        NormalizePictureBoxA();
                        NormalizePictureBoxG();

                        switch (styleType)
                        {
                            case "A":
                                {
                                    if (DGVCards.Rows[rowIndex].Cells["A"].Value != null && DGVCards.Rows[rowIndex].Cells["A"].Value.ToString() != "")
                                    {
                                        // Only codes 1, 3, 4, 5 and 6 have pictures. Any other
                                        // number, such as 2, matches no case, so this switch
                                        // assigns no image. Non-numeric text makes Convert.ToInt32
                                        // throw.
                                        switch (Convert.ToInt32(DGVCards.Rows[rowIndex].Cells["A"].Value))
                                        {
                                            case 1: { pictureboxA.Image = Rebar.Properties.Resources.Style_1; }; break;
                                            case 3: { pictureboxA.Image = Rebar.Properties.Resources.Style_3; }; break;
                                            case 4: { pictureboxA.Image = Rebar.Properties.Resources.Style_4; }; break;
                                            case 5: { pictureboxA.Image = Rebar.Properties.Resources.Style_5; }; break;
                                            case 6: { pictureboxA.Image = Rebar.Properties.Resources.Style_6; }; break;
                                        }
                                    }
                                    else
                                    {
                                        pictureboxA.Image = null;
                                    }
                                }
                                break;

                            case "G":
                                {
                                    if (DGVCards.Rows[rowIndex].Cells["G"].Value != null && DGVCards.Rows[rowIndex].Cells["G"].Value.ToString() != "")
                                    {
                                        switch (Convert.ToInt32(DGVCards.Rows[rowIndex].Cells["G"].Value))
                                        {
                                            case 1: { pictureboxG.Image = Rebar.Properties.Resources.Style_1; }; break;
                                            case 3: { pictureboxG.Image = Rebar.Properties.Resources.Style_3; }; break;
                                            case 4: { pictureboxG.Image = Rebar.Properties.Resources.Style_4; }; break;
                                            case 5: { pictureboxG.Image = Rebar.Properties.Resources.Style_5; }; break;
                                            case 6: { pictureboxG.Image = Rebar.Properties.Resources.Style_6; }; break;
                                        }
                                    }
                                    else
                                    {
                                        pictureboxG.Image = null;
                                    }
                                }
                                break;

                            // Every other styleType ends here, including the "" that
                            // DGVCards_KeyDown passes, so both boxes are reset.
                            default:
                                {
                                    NormalizePictureBox();
                                    pictureboxA.BackColor = Color.FromName("LightGray");
                                    pictureboxA.Image = null;
                                    pictureboxG.BackColor = Color.FromName("LightGray");
                                    pictureboxG.Image = null;
                                }
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Splits a length in decimal feet into whole feet, whole inches or a quarter-inch
        /// fraction, chosen by typeToReturn ("feet", "inches" or "fractions"). An empty length, or
        /// any other typeToReturn, gives "".
        /// </summary>
        private string GetFeetInchesOrFractionsBasedOnType(string lengthinfeet, bool blankStatus, string typeToReturn)
        {
            string returnValue = "";
            string returnFeet = "";
            string returnInches = "";
            string returnFractions = "";

            if (lengthinfeet != "")
            {
                decimal j = 0;
                decimal decLengthinfeet = Convert.ToDecimal(lengthinfeet);
                // Example: 3.3 ft gives 3 ft and 0.3*12 = 3.60 in. The inches become 3, and the
                // .60 remainder rounds to the "1/2" fraction below.
                decimal decFeet = Math.Truncate(decLengthinfeet);
                decimal decInches = (decLengthinfeet - decFeet) * 12;
                decInches = Math.Round(decInches, 2);
                decimal firstHalf = decInches - Math.Truncate(decInches);
                // A remainder of .875 or more rounds the inches up. Example: 5.99 ft gives 11.88 in,
                // which becomes 12, then rolls over to 6 ft 0 in. The fraction .88*4 rounds to
                // 4/4, which matches no case and so gives "".
                if (Convert.ToDouble(firstHalf) >= .875)
                {
                    j = j + 1;
                }
                decInches = Math.Truncate(decInches) + j;
                // Rounding to two places can give exactly 12.00 even without the .875 carry. For
                // example, 0.9999 ft gives 11.9988, which rounds to 12.00 and so becomes 1 ft 0
                // in.
                if (decInches == 12)
                {
                    decFeet++;
                    decInches = 0;
                }

                decimal decFractions = firstHalf;
                decFractions = Math.Round(decFractions, 2);
                // Snaps the remainder to the nearest quarter, with ties going to the even result.
                // So .125*4 = 0.5 rounds to 0 and gives "", while .375*4 = 1.5 rounds to 2, giving
                // .5 and "1/2".
                decFractions = Math.Round(decFractions * 4, MidpointRounding.ToEven) / 4;

                if (Convert.ToDouble(decFractions) == .25)
                {
                    returnFractions = "1/4";
                }
                else if (Convert.ToDouble(decFractions) == .5)
                {
                    returnFractions = "1/2";
                }
                else if (Convert.ToDouble(decFractions) == .75)
                {
                    returnFractions = "3/4";
                }
                else
                {
                    returnFractions = "";
                }
                returnFeet = decFeet.ToString();
                returnInches = decInches.ToString();

                switch (typeToReturn)
                {
                    case "feet":
                        {
                            returnValue = returnFeet;
                        }
                        break;

                    case "inches":
                        {
                            returnValue = returnInches;
                        }
                        break;

                    case "fractions":
                        {
                            returnValue = returnFractions;
                        }
                        break;
                }
            }
            // A zero result is blanked only for parts flagged blank. For example, 5.0 ft asked for
            // "inches" returns "0", or "" when blankStatus is true. The fraction is never "0", so
            // it is unaffected.
            if (returnValue == "0" & blankStatus == true)
            {
                returnValue = "";
            }

            return returnValue;
        }

        /// <summary>
        /// Returns true if any card in any subunit is a Comment with a designation, or has a
        /// TotalLength above 0. All cards are still checked after a match.
        /// </summary>
        private bool CheckIfAnyCardsAreCompleteUnit(Unit unit)
        {
            bool returnValue = false;
            foreach (SubUnit subunit in unit.SubUnits)
            {
                foreach (Card card in subunit.Cards)
                {
                    if (card.BarType == "Comment" && card.Designation != "")
                    {
                        returnValue = true;
                    }
                    if (Convert.ToDouble(card.TotalLength) > 0)
                    {
                        returnValue = true;
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Applies the same test as CheckIfAnyCardsAreCompleteUnit to one subunit's cards.
        /// </summary>
        private bool CheckIfAnyCardsAreCompleteSubUnit(SubUnit subunit)
        {
            bool returnValue = false;

            foreach (Card card in subunit.Cards)
            {
                if (card.BarType == "Comment" && card.Designation != "")
                {
                    returnValue = true;
                }
                if (Convert.ToDouble(card.TotalLength) > 0)
                {
                    returnValue = true;
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Returns the input unchanged when it parses as a nonzero number, and "" otherwise. For
        /// example, "12.5" stays "12.5", while "0.00" and "abc" both become "".
        /// </summary>
        private string DropIfZero(string incomingstring)
        {
            string returnValue = "";
            if (Double.TryParse((incomingstring), out double number))
            {
                if (number.ToString() != "0")
                {
                    returnValue = incomingstring;
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Gives the inches part of a decimal-foot length, rounded up to a whole inch, from 0 to
        /// 12. For 4.26 ft, .26*12 = 3.12 gives 4, and 4.95 ft gives 11.4, which becomes 12.
        /// </summary>
        private double TotalLengthInInches(Card card)
        {
            double totalContinuousLength = Convert.ToDouble(card.TotalLength);
            double decInches = (totalContinuousLength - Math.Truncate(totalContinuousLength)) * 12;
            // Rounding to six places first stops floating-point noise, such as 3.0000000000001,
            // from being ceiled up a whole inch.
            decInches = Math.Round(decInches, 6);
            double returnInches = Math.Ceiling(decInches);
            return returnInches;
        }

        /// <summary>
        /// A result of 12 inches is reported as 0. CalculateTotalLengthInFeet adds the matching
        /// foot, so 4.95 ft becomes 5 ft 0 in.
        /// </summary>
        private string CalculateTotalLengthInInches(Card card)
        {
            double returnlength = TotalLengthInInches(card);
            if (returnlength >= 12)
            {
                returnlength = 0;
            }
            return returnlength.ToString();
        }

        /// <summary>
        /// Adds one foot when the inches part rounds up to 12, then truncates. So 4.95 gives "5"
        /// and 4.26 gives "4".
        /// </summary>
        private string CalculateTotalLengthInFeet(Card card)
        {
            double extraFoot = 0;
            if (TotalLengthInInches(card) >= 12)
            {
                extraFoot = 1;
            }
            return Math.Truncate(Convert.ToDouble(card.TotalLength) + extraFoot).ToString();
        }

        /// <summary>
        /// Divides by 1000 and formats with three decimals. The '#' drops a leading zero, so "1500"
        /// gives "1.500", "250" gives ".250" and "0" gives ".000". Text that doesn't parse gives
        /// "".
        /// </summary>
        private string ConvertLengthTo3Decimals(string length)
        {
            double temp = 0;
            string strReturn = "";
            bool success = Double.TryParse(length, out temp);
            if (success) { strReturn = ((temp) / 1000).ToString("#.000"); }
            return strReturn;
        }

        /// <summary>
        /// Parses an int. On failure it shows a message naming the input and Type, and returns 0,
        /// the same value a valid "0" returns.
        /// </summary>
        private int CheckInputData(string incomingStringToConvert, string Type)
        {
            int inputData = 0;
            try
            {
                inputData = Convert.ToInt32(incomingStringToConvert);
            }
            catch (Exception)
            {
                string message = incomingStringToConvert + " is not a valid " + Type;
                string caption = "PEBKAC Error";
                MessageBoxButtons buttons = MessageBoxButtons.OK;
                DialogResult result;
                result = MessageBox.Show(message, caption, buttons);
            }
            return inputData;
        }

        /// <summary>
        /// On a click in an editable data cell, opens the InputMix dialog and writes its total into
        /// the clicked cell. It then saves the subunit's cards and revalidates the row.
        /// </summary>
        private void DGVCards_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex > -1 && e.ColumnIndex > -1)
            {
                // The read-only check uses the rowIndex and columnIndex fields, not the event's
                // indexes.
                if (DGVCards.CurrentCell != null && DGVCards.Rows[rowIndex].Cells[columnIndex].ReadOnly == false)
                {
                    // Columns 0 to 6, 20 and 21, and read-only cells, fall into this empty branch,
                    // so clicking them opens no dialog.
                    if ((DGVCards.CurrentCell.ColumnIndex.Equals(0) || DGVCards.CurrentCell.ColumnIndex.Equals(1) ||
                        DGVCards.CurrentCell.ColumnIndex.Equals(2) || DGVCards.CurrentCell.ColumnIndex.Equals(3) ||
                        DGVCards.CurrentCell.ColumnIndex.Equals(4) || DGVCards.CurrentCell.ColumnIndex.Equals(5) ||
                        DGVCards.CurrentCell.ColumnIndex.Equals(6) || DGVCards.CurrentCell.ColumnIndex.Equals(20) ||
                        DGVCards.CurrentCell.ColumnIndex.Equals(21) || e.RowIndex == -1) || DGVCards.CurrentCell.ReadOnly == true)
                    {
                    }
                    else
                    {
                        InputMix inputMix = new InputMix();
                        if (inputMix.ShowDialog() == DialogResult.OK)
                        {
                            DGVCards.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = inputMix.total;
                            DGVCards.Enabled = false;
                            DGVCards.Enabled = true; // this is a hack to make the inputmix values be recognized - gets grid to recalculate after it flashes the stuff

                            // The cards are saved before RowValidation runs, so the H and status
                            // values RowValidation writes come after this save.
                            SaveCardsForSubUnit(selectedTreeNode);

                            RowValidation(e.RowIndex);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes the selected subunit's grid back into the model first, but only when a subunit
        /// node (one with a parent) is selected. It then serializes the whole allUnits list.
        /// </summary>
        private void saveToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            if (selectedTreeNode != null)
            {
                if (selectedTreeNode.Parent != null)
                {
                    SaveCardsForSubUnit(selectedTreeNode);
                }
            }

            XmlSerializer writer = new XmlSerializer(typeof(List<Unit>));
            // The file name is saveFileName plus ".xml", and StreamWriter overwrites any existing
            // file of that name.
            using (TextWriter tw = new StreamWriter(saveFileName + ".xml"))
            {
                writer.Serialize(tw, allUnits);
            }
            // changes is cleared only after Serialize returns, so an exception while writing
            // leaves it unchanged.
            changes = false;
        }

        /// <summary>
        /// After any key press, re-applies read-only states and redraws for the current row, since
        /// -1 means the current row. Passing "" makes UpdateStyleDrawing clear both style pictures.
        /// </summary>
        private void DGVCards_KeyDown(object sender, KeyEventArgs e)
        {
            UpdateCellsThatAreReadOnly(-1);
            UpdateMaxCellsThatAreReadonly(-1);
            UpdateStyleDrawing("", -1);
            UpdateTypeDrawing(-1);
        }

        private void deleteSubUnitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (Unit unit in allUnits)
            {
                if (unit.Name == selectedTreeNode.Parent.Text)
                {
                    // Iterating backwards lets RemoveAt run without skipping the next item. Every
                    // subunit with the selected name is removed, and selectedTreeNode must be a
                    // subunit node.
                    for (int i = unit.SubUnits.Count - 1; i >= 0; i--)
                    {
                        if (unit.SubUnits[i].Name == RemoveParens(selectedTreeNode.Text))
                        {
                            unit.SubUnits.RemoveAt(i);
                        }
                    }
                }
            }

            changes = true;

            RefreshUnitTreeView();
        }

        private void deleteUnitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Removes every unit whose name equals the selected node's text. The loop runs
            // backwards for the same RemoveAt reason as in the subunit delete.
            for (int i = allUnits.Count - 1; i >= 0; i--)
            {
                if (allUnits[i].Name == selectedTreeNode.Text)
                {
                    allUnits.RemoveAt(i);
                }
            }

            changes = true;

            RefreshUnitTreeView();
        }

        #endregion "Card and Data Grid View Helpers"
    }
}
