/*
 * Works out, for one row of the DGVCards grid, which cells the user may type into, based on the
 * text shown in that row's BarType cell. The row comes from the argument or, when the argument is
 * left at -1, from currentCell. Each lettered dimension cell is first locked and grayed, and
 * Designation is opened. A switch on the bar type then reopens the cells that type uses, calling
 * TypesTest with each letter just before it opens that cell, and passes a set of twelve flags to
 * RemoveDataFromReadOnlyCell. A final step opens the bar count, varied-set and size cells for any
 * type other than Comment.
 */
using ClosedXML.Excel;
using System.Drawing;
using System.Windows.Forms;

namespace Rebar
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Returns nothing; all of its work is done by setting ReadOnly, back color and, for
        /// Comment, Value on the chosen row. The default of -1 means "use the row of currentCell".
        /// For example, a call with 3 works on row 3 wherever the current cell is; a call with no
        /// argument while currentCell sits on row 5 works on row 5; a call with no argument while
        /// currentCell is null does nothing. An explicit index must be below DGVCards.Rows.Count,
        /// because the row indexer throws for an index past the end.
        /// </summary>
        private void UpdateCellsThatAreReadOnly(int rowIndex = -1)
        {
            // With an empty grid nothing is read or changed, and currentCell is not consulted at
            // all.
            if (DGVCards.Rows.Count > 0)
            {
                // Only the exact default value is replaced. An explicit index wins even when the
                // current cell is on another row, so callers that pass a row can update rows other
                // than the one being edited.
                if (rowIndex == -1 && currentCell != null)
                {
                    // Only the row index is taken from currentCell; which column that cell is in
                    // has no effect on the result.
                    rowIndex = currentCell.RowIndex;
                }
                // This check stops the work when there is still no row, either because currentCell
                // was null or because a negative index other than -1 was passed. For example, -2
                // is not replaced at the earlier step (that step checks for exactly -1), and it
                // fails this test, so the call ends without changing anything.
                if (rowIndex > -1)
                {
                    //start with the dimension cells set to read only and the style set to gray
                    DGVCards.Rows[rowIndex].Cells["A"].ReadOnly = true;
                    // ReadOnly and the back color are always set together in this method: gray
                    // goes with locked and white goes with editable. The color is the only visible
                    // cue, so any new cell handled here should get both settings. Locking every
                    // lettered cell before the switch means that cells opened for a previous bar
                    // type are closed again when the type changes. For example, if a row goes from
                    // type 19 (H and J open) to type 1, only B is reopened, and H and J stay gray.
                    DGVCards.Rows[rowIndex].Cells["A"].Style.BackColor = Color.Gray;
                    // Designation is the one cell this method opens before the switch, and no
                    // branch changes it. It therefore stays editable for every bar type, including
                    // Comment and text that matches no case.
                    DGVCards.Rows[rowIndex].Cells["Designation"].ReadOnly = false;
                    DGVCards.Rows[rowIndex].Cells["Designation"].Style.BackColor = Color.White;
                    // B is locked here, but every numbered case below reopens it. Only Comment, or
                    // text that matches no case, leaves B gray.
                    DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.Gray;
                    // C is reopened by every numbered case except 1, 17 and 18.
                    DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.Gray;
                    // D stays locked for types 1, 2, 3, 10, 24, 34, 4, 12, 14, 17, 18 and 33, and
                    // for Comment. The other numbered cases reopen it.
                    DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.Gray;
                    // E is reopened only by cases 5, 6, 7, 26, 28, 35, 37, 8, 22, 30, 9, 16, 19,
                    // 27, 20, 25, 31, 43, 21, 29, 36, 40, 41 and 42.
                    DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.Gray;
                    // F is reopened only by cases 8, 22, 30, 16, 19, 27, 20, 25, 31, 43, 21, 40
                    // and 41.
                    DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.Gray;
                    // G is reopened only by cases 4, 9 and 18.
                    DGVCards.Rows[rowIndex].Cells["G"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["G"].Style.BackColor = Color.Gray;
                    // H is reopened only by cases 19, 27, 20, 25, 31, 43, 21 and 41.
                    DGVCards.Rows[rowIndex].Cells["H"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["H"].Style.BackColor = Color.Gray;
                    // J is reopened only by cases 19, 27, 21 and 41.
                    DGVCards.Rows[rowIndex].Cells["J"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["J"].Style.BackColor = Color.Gray;
                    // K is reopened only by cases 21 and 41.
                    DGVCards.Rows[rowIndex].Cells["K"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["K"].Style.BackColor = Color.Gray;
                    // N is reopened only by cases 2, 13, 15, 39, 16, 40 and 41.
                    DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.Gray;
                    // O is reopened only by cases 12, 14, 13, 15, 29 and 36.
                    DGVCards.Rows[rowIndex].Cells["O"].ReadOnly = true;
                    DGVCards.Rows[rowIndex].Cells["O"].Style.BackColor = Color.Gray;

                    // EditedFormattedValue gives the text as it is currently shown, including a
                    // choice the user has not yet committed. This lets the layout follow a new
                    // BarType selection at once. The match is an exact, case-sensitive string
                    // comparison. Text such as "01" or "comment" matches no case, so no branch
                    // runs and every lettered cell stays locked with no clearing call, but the
                    // step after the switch still opens NoBars, VariedSets and BarSize.
                    switch (DGVCards.Rows[rowIndex].Cells["BarType"].EditedFormattedValue.ToString())
                    {
                        // A Comment row has no dimensions, so the three core cells are locked and
                        // emptied here. The block after the switch skips Comment, so they stay
                        // locked.
                        case "Comment":
                            DGVCards.Rows[rowIndex].Cells["BarSize"].ReadOnly = true;
                            DGVCards.Rows[rowIndex].Cells["BarSize"].Style.BackColor = Color.Gray;
                            // Each of the three core cells gets an empty string rather than null.
                            // Any old size, count or set value is cleared as soon as the row
                            // becomes a Comment.
                            DGVCards.Rows[rowIndex].Cells["BarSize"].Value = "";
                            DGVCards.Rows[rowIndex].Cells["NoBars"].ReadOnly = true;
                            DGVCards.Rows[rowIndex].Cells["NoBars"].Style.BackColor = Color.Gray;
                            DGVCards.Rows[rowIndex].Cells["NoBars"].Value = "";
                            DGVCards.Rows[rowIndex].Cells["VariedSets"].ReadOnly = true;
                            DGVCards.Rows[rowIndex].Cells["VariedSets"].Style.BackColor = Color.Gray;
                            DGVCards.Rows[rowIndex].Cells["VariedSets"].Value = "";
                            // All twelve flags are true, which matches every lettered cell being
                            // left locked for a Comment row. The row index is passed on so that
                            // the call works on the same row that was chosen above.
                            RemoveDataFromReadOnlyCell(true, true, true, true, true, true, true, true, true, true, true, true, rowIndex);
                            break;
                        case "1":
                            // Each call passes only the letter of the cell about to be opened, not
                            // the row. This pattern, one TypesTest call followed by unlocking that
                            // letter, repeats in every branch below.
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            // In most branches, the false flags line up with the opened cells in
                            // the order A, G, B, C, D, E, F, H, J, K, N, O. Here only B is opened
                            // and only the third flag is false. In case 17, A and B are opened and
                            // the first and third flags are false.
                            RemoveDataFromReadOnlyCell(true, true, false, true, true, true, true, true, true, true, true, true, rowIndex);
                            break;
                        // Type 2 opens B, C and N. Its flags are false in the third, fourth and
                        // eleventh places.
                        case "2":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('N');
                            DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, true, true, true, true, true, true, false, true, rowIndex);
                            break;
                        // These four type values share one branch and get identical cells (B and
                        // C) and flags. Separating one of them requires its own case.
                        case "3":
                        case "10":
                        case "24":
                        case "34":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, true, true, true, true, true, true, true, true, rowIndex);
                            break;
                        // Type 4 opens A and G before B and C. Its flags are false in the first
                        // four places, which is how G's place, second in the flag order, can be
                        // read off.
                        case "4":
                            TypesTest('A');
                            DGVCards.Rows[rowIndex].Cells["A"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["A"].Style.BackColor = Color.White;
                            TypesTest('G');
                            DGVCards.Rows[rowIndex].Cells["G"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["G"].Style.BackColor = Color.White;
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            // Only the flags for A, G, B and C are false; D onward are true
                            // because those cells stay locked for this type.
                            RemoveDataFromReadOnlyCell(false, false, false, false, true, true, true, true, true, true, true, true, rowIndex);
                            break;
                        // These seven types share one branch that opens B through E. Flags five
                        // and six (D and E) are false, along with B and C.
                        case "5":
                        case "6":
                        case "7":
                        case "26":
                        case "28":
                        case "35":
                        case "37":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, true, true, true, true, true, true, rowIndex);
                            break;
                        // Types 8, 22 and 30 open B through F, one cell more than the previous
                        // group, so the seventh flag (F) is also false.
                        case "8":
                        case "22":
                        case "30":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('F');
                            DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, false, true, true, true, true, true, rowIndex);
                            break;
                        // Type 9 is the only case that opens A and G together with B through E.
                        // The first six flags are false and the rest are true.
                        case "9":
                            TypesTest('A');
                            DGVCards.Rows[rowIndex].Cells["A"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["A"].Style.BackColor = Color.White;
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('G');
                            DGVCards.Rows[rowIndex].Cells["G"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["G"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(false, false, false, false, false, false, true, true, true, true, true, true, rowIndex);
                            break;
                        // Types 11, 23, 32 and 38 open B, C and D. Only the third to fifth flags
                        // are false.
                        case "11":
                        case "23":
                        case "32":
                        case "38":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, true, true, true, true, true, true, true, rowIndex);
                            break;
                        // Types 12 and 14 open B, C and O. O is the last flag, so the flags end in
                        // false.
                        case "12":
                        case "14":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('O');
                            DGVCards.Rows[rowIndex].Cells["O"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["O"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, true, true, true, true, true, true, true, false, rowIndex);
                            break;
                        // Type 13 and type 15 below have identical bodies and flags but are
                        // separate cases. Editing one leaves the other unchanged.
                        case "13":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('N');
                            DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.White;
                            TypesTest('O');
                            DGVCards.Rows[rowIndex].Cells["O"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["O"].Style.BackColor = Color.White;
                            // The false flags are B, C, D, N and O: the third to fifth, eleventh
                            // and twelfth places.
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, true, true, true, true, true, false, false, rowIndex);
                            break;
                        // Type 15 opens the same five cells as type 13 (B, C, D, N, O) and passes
                        // the same flags.
                        case "15":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('N');
                            DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.White;
                            TypesTest('O');
                            DGVCards.Rows[rowIndex].Cells["O"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["O"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, true, true, true, true, true, false, false, rowIndex);
                            break;
                        // Type 39 opens the same cells as type 13 except O, so its last flag is
                        // true instead of false.
                        case "39":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('N');
                            DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, true, true, true, true, true, false, true, rowIndex);
                            break;
                        // Type 16 opens B through F and N. Type 40 below opens the same cells and
                        // passes the same flags.
                        case "16":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('F');
                            DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.White;
                            TypesTest('N');
                            DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, false, true, true, true, false, true, rowIndex);
                            break;
                        // Type 17 opens only A and B. The first and third flags are false.
                        case "17":
                            TypesTest('A');
                            DGVCards.Rows[rowIndex].Cells["A"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["A"].Style.BackColor = Color.White;
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(false, true, false, true, true, true, true, true, true, true, true, true, rowIndex);
                            break;
                        // Type 18 adds G to type 17's cells. Its first three flags, for A, G and
                        // B, are false.
                        case "18":
                            TypesTest('A');
                            DGVCards.Rows[rowIndex].Cells["A"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["A"].Style.BackColor = Color.White;
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('G');
                            DGVCards.Rows[rowIndex].Cells["G"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["G"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(false, false, false, true, true, true, true, true, true, true, true, true, rowIndex);
                            break;
                        // Types 19 and 27 open B through F plus H and J. Flags three through nine
                        // are false.
                        case "19":
                        case "27":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('F');
                            DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.White;
                            TypesTest('H');
                            DGVCards.Rows[rowIndex].Cells["H"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["H"].Style.BackColor = Color.White;
                            TypesTest('J');
                            DGVCards.Rows[rowIndex].Cells["J"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["J"].Style.BackColor = Color.White;
                            // The flags for A, G, K, N and O are true because those cells stay
                            // locked for these two types.
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, false, false, false, true, true, true,rowIndex);
                            break;
                        // These four types match the 19 and 27 branch without J. The ninth flag
                        // (J) is true here.
                        case "20":
                        case "25":
                        case "31":
                        case "43":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('F');
                            DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.White;
                            TypesTest('H');
                            DGVCards.Rows[rowIndex].Cells["H"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["H"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, false, false, true, true, true, true, rowIndex);
                            break;
                        // Type 21 opens B through F, H, J and K. Only the flags for A, G, N and O
                        // stay true.
                        case "21":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('F');
                            DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.White;
                            TypesTest('H');
                            DGVCards.Rows[rowIndex].Cells["H"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["H"].Style.BackColor = Color.White;
                            TypesTest('J');
                            DGVCards.Rows[rowIndex].Cells["J"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["J"].Style.BackColor = Color.White;
                            TypesTest('K');
                            DGVCards.Rows[rowIndex].Cells["K"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["K"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, false, false, false, false, true, true, rowIndex);
                            break;
                        // Types 29 and 36 open B through E and O. Flags three to six and twelve
                        // are false.
                        case "29":
                        case "36":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('O');
                            DGVCards.Rows[rowIndex].Cells["O"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["O"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, true, true, true, true, true, false, rowIndex);
                            break;
                        // Type 33 opens A, B and C. The second flag (G) stays true because G
                        // remains locked.
                        case "33":
                            TypesTest('A');
                            DGVCards.Rows[rowIndex].Cells["A"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["A"].Style.BackColor = Color.White;
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(false, true, false, false, true, true, true, true, true, true, true, true, rowIndex);
                            break;
                        // Type 40 is a separate case that repeats type 16 cell for cell and flag
                        // for flag.
                        case "40":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('F');
                            DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.White;
                            TypesTest('N');
                            DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, false, true, true, true, false, true,rowIndex);
                            break;
                        // Type 41 opens ten cells: B through F, H, J, K and N. No other case opens
                        // as many. Only the flags for A, G and O stay true.
                        case "41":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            TypesTest('F');
                            DGVCards.Rows[rowIndex].Cells["F"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["F"].Style.BackColor = Color.White;
                            TypesTest('H');
                            DGVCards.Rows[rowIndex].Cells["H"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["H"].Style.BackColor = Color.White;
                            TypesTest('J');
                            DGVCards.Rows[rowIndex].Cells["J"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["J"].Style.BackColor = Color.White;
                            TypesTest('K');
                            DGVCards.Rows[rowIndex].Cells["K"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["K"].Style.BackColor = Color.White;
                            TypesTest('N');
                            DGVCards.Rows[rowIndex].Cells["N"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["N"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, false, false, false, false, false, true, rowIndex);
                            break;
                        // Type 42 opens B, C, D and E. This is the same set of cells as the 5, 6,
                        // 7 group.
                        case "42":
                            TypesTest('B');
                            DGVCards.Rows[rowIndex].Cells["B"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["B"].Style.BackColor = Color.White;
                            TypesTest('C');
                            DGVCards.Rows[rowIndex].Cells["C"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["C"].Style.BackColor = Color.White;
                            TypesTest('D');
                            DGVCards.Rows[rowIndex].Cells["D"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["D"].Style.BackColor = Color.White;
                            TypesTest('E');
                            DGVCards.Rows[rowIndex].Cells["E"].ReadOnly = false;
                            DGVCards.Rows[rowIndex].Cells["E"].Style.BackColor = Color.White;
                            RemoveDataFromReadOnlyCell(true, true, false, false, false, false, true, false, true, true, true, true, rowIndex);
                            break;
                    }
                    //all types that are not comment need the core fields set to not be read only
                    if (DGVCards.Rows[rowIndex].Cells["BarType"].EditedFormattedValue.ToString() != "Comment")
                    {
                        // This block runs for any BarType text other than Comment, including text
                        // that matches no case. It comes after the switch so that the core cells
                        // are opened whichever branch ran. The Comment branch has already locked
                        // and cleared them, and this test keeps them that way.
                        DGVCards.Rows[rowIndex].Cells["NoBars"].ReadOnly = false;
                        DGVCards.Rows[rowIndex].Cells["NoBars"].Style.BackColor = Color.White;
                        // VariedSets is opened together with NoBars and gets the same white color,
                        // so both show as editable for any non-Comment row.
                        DGVCards.Rows[rowIndex].Cells["VariedSets"].ReadOnly = false;
                        DGVCards.Rows[rowIndex].Cells["VariedSets"].Style.BackColor = Color.White;
                        // BarSize is opened last. None of these three cells depends on the others,
                        // so their order within the block does not change the result.
                        DGVCards.Rows[rowIndex].Cells["BarSize"].ReadOnly = false;
                        DGVCards.Rows[rowIndex].Cells["BarSize"].Style.BackColor = Color.White;
                    }
                }
            }
        }
    }
}
