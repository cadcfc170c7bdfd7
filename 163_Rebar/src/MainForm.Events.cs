using ClosedXML.Excel;
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace Rebar
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Method to paste copied datagridview rows
        /// </summary>
        private void pasteCopiedRowsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Ends the current edit of the current cell
            DGVCards.NotifyCurrentCellDirty(true);

            var newIndex = rowIndexOfItemUnderMouseToDrop;
            // Rows are walked in reverse because SelectedRows holds them in the opposite order to
            // the user's selection, so reversing and then inserting at an increasing index puts
            // the block back in its original top-to-bottom order.
            foreach (DataGridViewRow row in rw.Cast<DataGridViewRow>().Reverse())
            {
                // Copies get cloned values instead of the original row objects, because a
                // DataGridViewRow can belong to only one grid position and the originals are still
                // shown in the grid.
                DGVCards.Rows.Insert(newIndex, CloneWithValues(row));
                newIndex++;
            }
            SaveCardsForSubUnit(selectedTreeNode);
            UpdateCellsThatAreReadOnly(-1);
            UpdateMaxCellsThatAreReadonly(-1);
            // The copy flag is cleared, so the paste-copied menu item stays hidden until rows are
            // copied again; rw is left set.
            copyRows = false;
        }

        /// <summary>
        /// Method to find out if columns are combobox and it adds it to the drop down menu
        /// </summary>
        private void DGVCards_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Combobox validation
            if (e.Exception.Message == "DataGridViewComboBoxCell value is not valid.")
            {
                // The value that failed is added to the column's item list, so a saved value that
                // is not in the list loads instead of raising an error.
                var value = DGVCards.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                // Adding the value only when it is missing stops the same entry from showing twice
                // in the drop-down.
                if (!((DataGridViewComboBoxColumn)DGVCards.Columns[e.ColumnIndex]).Items.Contains(value))
                {
                    ((DataGridViewComboBoxColumn)DGVCards.Columns[e.ColumnIndex]).Items.Add(value);
                    // The exception is suppressed only after the value has been added; any other
                    // data error is still thrown.
                    e.ThrowException = false;
                }
            }
        }

        /// <summary>
        /// Gets mouse coordinates to know what treenode has been clicked and what menu strip to open
        /// </summary>
        private void TVunits_MouseDown(object sender, MouseEventArgs e)
        {
            TreeNode UnitMouseOver = TreeNodeUnitMouseIsOver(e.X, e.Y);
            TreeNode SubUnitMouseOver = TreeNodeSubUnitMouseIsOver(e.X, e.Y);

            // If mouse is right clicked it checks if mouse is above a treenode and if its the unit or subunit
            if (e.Button == MouseButtons.Right)
            {
                // Clicking empty space opens the tree-level menu and disables renaming a subunit,
                // since no node is under the mouse.
                if (UnitMouseOver == null && SubUnitMouseOver == null)
                {
                    contextMenuStrip3.Show(TVunits, e.Location);
                    renameSubUnitToolStripMenuItem.Enabled = false;
                }
                else if (UnitMouseOver != null && selectedTreeNode != null)
                {
                    TVunits.SelectedNode = UnitMouseOver;
                    contextMenuStrip2.Show(TVunits, e.Location);
                    renameSubUnitToolStripMenuItem.Enabled = true;
                }
                else if (SubUnitMouseOver != null && selectedTreeNode != null)
                {
                    contextMenuStrip4.Show(TVunits, e.Location);
                }
            }
        }

        /// <summary>
        /// Gets the treenode the mouse is on
        /// </summary>
        private TreeNode TreeNodeUnitMouseIsOver(int mouseX, int mouseY)
        {
            // Only top-level nodes are checked, so this returns a unit and never a subunit.
            TreeNode mouseOverNode = null;
            foreach (TreeNode node in TVunits.Nodes)
            {
                int width = node.Bounds.X + node.Bounds.Width;
                int height = node.Bounds.Y + node.Bounds.Height;
                // The bounds test uses strict comparisons, so a click exactly on a node's edge
                // counts as a miss.
                if (mouseX > node.Bounds.X && mouseX < width && mouseY > node.Bounds.Y && mouseY < height)
                {
                    // If bounds overlap, the last matching node wins, because the loop does not
                    // stop at the first match.
                    mouseOverNode = node;
                }
            }

            return mouseOverNode;
        }

        /// <summary>
        /// Gets the subunit the mouse is on
        /// </summary>
        private TreeNode TreeNodeSubUnitMouseIsOver(int mouseX, int mouseY)
        {
            TreeNode mouseOverNode = null;
            foreach (TreeNode node in TVunits.Nodes)
            {
                // Subunits of collapsed units keep bounds that do not match what is drawn, so a
                // hit here is only meaningful for nodes that are visible.
                foreach (TreeNode subnode in node.Nodes)
                {
                    int width = subnode.Bounds.X + subnode.Bounds.Width;
                    int height = subnode.Bounds.Y + subnode.Bounds.Height;
                    if (mouseX > subnode.Bounds.X && mouseX < width && mouseY > subnode.Bounds.Y && mouseY < height)
                    {
                        mouseOverNode = subnode;
                    }
                }
            }
            return mouseOverNode;
        }

        /// <summary>
        /// Method to add a subunit
        /// </summary>
        private void addSubUnitToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            OpenCreateSubUnitForm();
        }

        /// <summary>
        /// Method to rename unit
        /// </summary>
        private void renameUnitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenRenameForm(selectedTreeNode);
        }

        /// <summary>
        /// Method to cut the selected rows in the datagridview
        /// </summary>
        private void cutSelectedRowsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            cutRows = true;

            // SelectedRows is kept as a reference, not a copy, so later paste code depends on what
            // this collection still holds after the rows are removed from the grid.
            rw = DGVCards.SelectedRows;

            foreach (DataGridViewRow row in rw)
            {
                // The rows are removed straight away and saved, so a cut that is never pasted
                // loses those rows from the subunit.
                DGVCards.Rows.Remove(row);
            }
            SaveCardsForSubUnit(selectedTreeNode);
        }

        /// <summary>
        /// Method to remove the cut rows from the datagridview and insert it in a different location
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DGVCards_MouseUp(object sender, MouseEventArgs e)
        {
            // This section is to check if the mouse is on the new row
            if (rowIndex == DGVCards.Rows.Count - 1)
            {
                // On the placeholder row, cut, copy and delete are hidden, because there are no
                // data rows there to act on; only paste can be offered.
                cutSelectedRowsToolStripMenuItem.Visible = false;
                copySelectedRowsToolStripMenuItem.Visible = false;
                deleteSelectedRowsToolStripMenuItem.Visible = false;
                if (cutRows)
                {
                    pasteCutRowsToolStripMenuItem.Visible = true;
                    // The drop index is taken from the point of the mouse release, and the paste
                    // handlers insert at this index.
                    rowIndexOfItemUnderMouseToDrop = DGVCards.HitTest(e.X, e.Y).RowIndex;
                }
                else if (copyRows)
                {
                    pasteCopiedRowsToolStripMenuItem.Visible = true;
                    rowIndexOfItemUnderMouseToDrop = DGVCards.HitTest(e.X, e.Y).RowIndex;
                }
                else
                {
                    pasteCutRowsToolStripMenuItem.Visible = false;
                    pasteCopiedRowsToolStripMenuItem.Visible = false;
                }
            }
            else // This is for if mouse is on regular rows
            {
                // On normal rows, the menu state is updated only while rows are selected; with no
                // selection the visibility from the last update is kept.
                if (DGVCards.SelectedRows.Count > 0)
                {
                    cutSelectedRowsToolStripMenuItem.Visible = true;
                    copySelectedRowsToolStripMenuItem.Visible = true;
                    deleteSelectedRowsToolStripMenuItem.Visible = true;
                    if (cutRows)
                    {
                        pasteCutRowsToolStripMenuItem.Visible = true;
                        rowIndexOfItemUnderMouseToDrop = DGVCards.HitTest(e.X, e.Y).RowIndex;
                    }
                    else if (copyRows)
                    {
                        pasteCopiedRowsToolStripMenuItem.Visible = true;
                        rowIndexOfItemUnderMouseToDrop = DGVCards.HitTest(e.X, e.Y).RowIndex;
                    }
                    else
                    {
                        pasteCutRowsToolStripMenuItem.Visible = false;
                        pasteCopiedRowsToolStripMenuItem.Visible = false;
                    }
                }
            }

            // The context menu opens only on a right click with a selection, so a right click on
            // its own never shows it.
            if (e.Button == MouseButtons.Right)
            {
                if (DGVCards.SelectedRows.Count > 0)
                {
                    rowIndexFromMouseDown = DGVCards.HitTest(e.X, e.Y).RowIndex;
                    // Over a header or empty space there is no row to paste at.
                    if (rowIndexFromMouseDown < 0)
                    {
                        pasteCutRowsToolStripMenuItem.Visible = false;
                        pasteCopiedRowsToolStripMenuItem.Visible = false;
                    }
                    contextMenuStrip1.Show(DGVCards.PointToScreen(e.Location));
                }
            }
        }

        /// <summary>
        /// Method to delete the selected rows
        /// </summary>
        private void deleteSelectedRowsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            rw = DGVCards.SelectedRows;

            foreach (DataGridViewRow row in rw)
            {
                // Deleting also cancels any cut or copy that is pending, because rw is reused here
                // and then cleared.
                DGVCards.Rows.Remove(row);
            }
            SaveCardsForSubUnit(selectedTreeNode);
            rw = null;
            cutRows = false;
            copyRows = false;
        }

        /// <summary>
        /// Method to paste cut rows
        /// </summary>
        private void pasteCutRowsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Ends the current edit of the current cell
            DGVCards.NotifyCurrentCellDirty(true);

            var newIndex = rowIndexOfItemUnderMouseToDrop;
            // The cut rows were taken out of the grid when they were cut, so the same row objects
            // can be inserted again here without cloning.
            foreach (DataGridViewRow row in rw.Cast<DataGridViewRow>().Reverse())
            {
                // Each row goes one place below the one before it, so the pasted block starts at
                // the drop row and keeps its order.
                DGVCards.Rows.Insert(newIndex, row);
                newIndex++;
            }
            SaveCardsForSubUnit(selectedTreeNode);
            UpdateCellsThatAreReadOnly(-1);
            UpdateMaxCellsThatAreReadonly(-1);
            // Clearing rw and cutRows ends the cut, so one cut can be pasted only once.
            rw = null;
            cutRows = false;
        }

        // Form load method, HeaderText for columns, SortMode so you can't sort while editing information and set the form name
        private void MainForm_Load(object sender, EventArgs e)
        {
            foreach (DataGridViewColumn col in DGVCards.Columns)
            {
                // Sorting is turned off so that row order, which paste indices and saving depend
                // on, only changes through cut and paste.
                col.SortMode = DataGridViewColumnSortMode.NotSortable;
            }
            DGVCards.Columns["O"].HeaderText = "Φ";
            // Changes is cleared after setup, so loading the form does not count as an unsaved
            // edit.
            changes = false;
            // Passing -1 sets the drawings and read-only state for no row, before anything is
            // selected.
            UpdateStyleDrawing("", -1);
            UpdateTypeDrawing(-1);
            Text = FormText;
        }

        /// <summary>
        /// Method to create a unit
        /// </summary>
        private void createUnitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenCreateUnitForm();
        }

        /// <summary>
        /// Method to get the coordinates of the cell the mouse is in, row and column
        /// </summary>
        private void DGVCards_CellMouseMove(object sender, DataGridViewCellMouseEventArgs e)
        {
            rowIndex = e.RowIndex;
            columnIndex = e.ColumnIndex;
        }

        /// <summary>
        /// Method to update readonly cell, drawing, max cells with readonly
        /// </summary>
        private void DGVCards_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Entering a cell refreshes that row's drawings and read-only cells, so they always
            // match the row under the cursor.
            UpdateTypeDrawing(e.RowIndex);
            UpdateStyleDrawing("A", e.RowIndex);
            UpdateStyleDrawing("G", e.RowIndex);
            UpdateCellsThatAreReadOnly(e.RowIndex);
            UpdateMaxCellsThatAreReadonly(e.RowIndex);
        }

        /// <summary>
        /// Method to save the non committed info when entering cell data
        /// </summary>
        private void DGVCards_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            currentCell = DGVCards.CurrentCell;
        }

        /// <summary>
        /// Method to update data when cell value has changed, save changes, validate that row and update readonly cells
        /// </summary>
        private void DGVCards_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            int rowIndex = DGVCards.CurrentCell.RowIndex;
            int columnIndex = DGVCards.CurrentCell.ColumnIndex;
            // rowIndex is the edited cell's row; it is -1 for a header, so no commit or validation
            // runs then.
            if (rowIndex >= 0)
            {
                // Ends the current edit of the current cell
                DGVCards.CommitEdit(DataGridViewDataErrorContexts.Commit);
                if (selectedTreeNode != null)
                {
                    // Columns 3 and 4 control which cells are read-only; column 3 also changes the
                    // type drawing.
                    if (columnIndex == 3)
                    {
                        UpdateCellsThatAreReadOnly(rowIndex);
                        UpdateMaxCellsThatAreReadonly(rowIndex);
                        UpdateTypeDrawing(rowIndex);
                    }
                    if (columnIndex == 4)
                    {
                        UpdateCellsThatAreReadOnly(rowIndex);
                        UpdateMaxCellsThatAreReadonly(rowIndex);
                    }
                    // The bend checks need a bar size, so nothing below runs until BarSize has a
                    // value.
                    if (DGVCards.Rows[rowIndex].Cells["BarSize"].Value != null)
                    {
                        if (columnIndex == 0)
                        {
                            // A field update
                            if (DGVCards.Rows[rowIndex].Cells["A"].Value != null)
                            {
                                if (DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString() != "" && DGVCards.Rows[rowIndex].Cells["A"].Value.ToString() != "")
                                {
                                    // CalcBendLength returns -1 for a bend that is not allowed;
                                    // the edited cell is then cleared instead of being kept.
                                    if (!int.TryParse(DGVCards.Rows[rowIndex].Cells["A"].Value.ToString(), out int aValue) || !int.TryParse(DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString(), out int barSize) || CalcBendLength(aValue, barSize) == -1)
                                    {
                                        // Editing column 0 checks both A and G, because the bar
                                        // size set there affects both bends.
                                        DGVCards.Rows[rowIndex].Cells[columnIndex].Value = "";
                                    }
                                    else
                                    {
                                        UpdateStyleDrawing("A", rowIndex);
                                    }
                                }
                            }
                            // G field update
                            if (DGVCards.Rows[rowIndex].Cells["G"].Value != null)
                            {
                                if (DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString() != "" && DGVCards.Rows[rowIndex].Cells["G"].Value.ToString() != "")
                                {
                                    if (!int.TryParse(DGVCards.Rows[rowIndex].Cells["G"].Value.ToString(), out int gValue) || !int.TryParse(DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString(), out int barSize) || CalcBendLength(gValue, barSize) == -1)
                                    {
                                        DGVCards.Rows[rowIndex].Cells[columnIndex].Value = "";
                                    }
                                    else
                                    {
                                        UpdateStyleDrawing("G", rowIndex);
                                    }
                                }
                            }
                        }
                        // Column 5 checks only A and column 6 checks only G, one each.
                        if (columnIndex == 5)
                        {
                            // A field update
                            if (DGVCards.Rows[rowIndex].Cells["A"].Value != null)
                            {
                                if (DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString() != "" && DGVCards.Rows[rowIndex].Cells["A"].Value.ToString() != "")
                                {
                                    if (!int.TryParse(DGVCards.Rows[rowIndex].Cells["A"].Value.ToString(), out int aValue) || !int.TryParse(DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString(), out int barSize) || CalcBendLength(aValue, barSize) == -1)
                                    {
                                        DGVCards.Rows[rowIndex].Cells[columnIndex].Value = "";
                                    }
                                    else
                                    {
                                        UpdateStyleDrawing("A", rowIndex);
                                    }
                                }
                            }
                        }
                        if (columnIndex == 6)
                        {
                            // G field update
                            if (DGVCards.Rows[rowIndex].Cells["G"].Value != null)
                            {
                                if (DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString() != "" && DGVCards.Rows[rowIndex].Cells["G"].Value.ToString() != "")
                                {
                                    if (!int.TryParse(DGVCards.Rows[rowIndex].Cells["G"].Value.ToString(), out int gValue) || !int.TryParse(DGVCards.Rows[rowIndex].Cells["BarSize"].Value.ToString(), out int barSize) || CalcBendLength(gValue, barSize) == -1)
                                    {
                                        DGVCards.Rows[rowIndex].Cells[columnIndex].Value = "";
                                    }
                                    else
                                    {
                                        UpdateStyleDrawing("G", rowIndex);
                                    }
                                }
                            }
                        }
                    }
                    // The subunit is saved after every committed edit, so switching nodes does not
                    // lose work.
                    SaveCardsForSubUnit(selectedTreeNode);
                    RowValidation(rowIndex);
                }
            }
        }
        /// <summary>
        /// Method if mouse enters treeview box
        /// </summary>
        private void TVunits_Enter(object sender, EventArgs e)
        {
            mouseInTreeView = true;
        }

        /// <summary>
        /// Method if mouse leaves treeview box
        /// </summary>
        private void TVunits_Leave(object sender, EventArgs e)
        {
            mouseInTreeView = false;
        }

        /// <summary>
        /// Method to know when to enable or disable menu item on unit right click menu
        /// </summary>
        private void unitToolStripMenuItem_MouseEnter(object sender, EventArgs e)
        {
            if (selectedTreeNode != null)
            {
                addSubUnitToolStripMenuItem.Enabled = true;
            }
            else
            {
                addSubUnitToolStripMenuItem.Enabled = false;
            }
        }

        /// <summary>
        /// Method to set bool, so form prompt will save cells
        /// </summary>
        private void DGVCards_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Changes is set for every value change, including those made by code, so that the
            // save prompt appears.
            changes = true;
            if (e.RowIndex > -1 && e.ColumnIndex > -1)
            {
                // Gets the active row
                DataGridViewRow Row = DGVCards.Rows[e.RowIndex];
                if (Row.Cells["BarType"].Value != null)
                {
                    // New validation, check if number bars and ensure N value is greater than or equal to 1 and less than or equal to 6 if number bar
                    switch (Row.Cells["BarType"].Value.ToString())
                    {
                        // For type 41, N must be from 1 to 6.
                        case "41":
                            // Column 20 is taken to be N; an entry that cannot be parsed is left
                            // as it is, and only numbers outside the range are cleared.
                            if (e.ColumnIndex == 20)
                            {
                                // Clearing N here raises this event again, and the empty value
                                // then fails TryParse, so the message is not shown a second time.
                                if (int.TryParse(Row.Cells[e.ColumnIndex].Value.ToString(), out int value))
                                {
                                    if (value > 6 || value < 1)
                                    {
                                        MessageBox.Show("N value must be between 1 and 6");
                                        Row.Cells["N"].Value = "";
                                    }
                                }
                            }
                            break;

                        // For types 16 and 40, N must be at least 2.
                        case "16":
                            // Check if N is greater than or equal to 2 if hoops
                            if (e.ColumnIndex == 20)
                            {
                                if (int.TryParse(Row.Cells[e.ColumnIndex].Value.ToString(), out int v))
                                {
                                    if (v < 2)
                                    {
                                        MessageBox.Show("N value must be greater than 1");
                                        Row.Cells["N"].Value = "";
                                    }
                                }
                            }
                            break;

                        case "40":
                            // Check if N is greater than or equal to 2 if closed loop
                            if (e.ColumnIndex == 20)
                            {
                                if (int.TryParse(Row.Cells[e.ColumnIndex].Value.ToString(), out int w))
                                {
                                    if (w < 2)
                                    {
                                        MessageBox.Show("N value must be greater than 1");
                                        Row.Cells["N"].Value = "";
                                    }
                                }
                            }
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Method to add a new subunit after checking that we have a Unit selected
        /// </summary>
        private void addSubUnitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (selectedTreeNode != null)
            {
                // Only units have no parent, so subunits can be created only one level deep.
                if (selectedTreeNode.Parent == null)
                {
                    OpenCreateSubUnitForm();
                }
                else
                {
                    MessageBox.Show("You cannot create a Subunit to another Subunit.");
                }
            }
            else
            {
                MessageBox.Show("You must select a Unit to create a Subunit");
            }
        }

        /// <summary>
        /// After a treenode is selected, check if we have a subunit and load it onto the datagridview if its not a unit
        /// </summary>
        private void TVunits_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Used to find which subunit was selected
            selectedTreeNode = e.Node;

            // Check if we have selceted a subunit or unit treenode
            if (e.Node.Parent != null)
            {
                // Only subunits have a grid of rows; units hide it and reset the drawings.
                DGVCards.Visible = true;
                LoadCardsForSubUnit(selectedTreeNode);
            }
            else
            {
                DGVCards.Visible = false;
                UpdateTypeDrawing(-1);
                UpdateStyleDrawing("", -1);
                UpdateCellsThatAreReadOnly(-1);
                UpdateMaxCellsThatAreReadonly(-1);
            }
        }

        /// <summary>
        /// Method to modify some cells for the excel document
        /// </summary>
        private void AddCell(IXLWorksheet ws, string value, int row, int column, int numberformatid = 0)
        {
            ws.Cell(row, column).Value = value;
            ws.Cell(row, column).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            ws.Cell(row, column).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            ws.Cell(row, column).Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            ws.Cell(row, column).Style.NumberFormat.NumberFormatId = numberformatid;
            ws.Cell(row, column).Style.Font.FontName = "PELTELIN Mono Bold";
            ws.Cell(row, column).Style.Font.FontSize = 8;
        }

        /// <summary>
        /// Method to modify some cells for the excel document and merge 2 rows
        /// </summary>
        private void AddCellMergedVertical(IXLWorksheet ws, string value, int startingRow, int column, int numberformatid = 0)
        {
            ws.Cell(startingRow, column).Value = value;
            // The range spans two rows in one column; calling Merge on it again applies each style
            // to the same merged range.
            IXLRange range = ws.Range(startingRow, column, startingRow + 1, column);
            range.Merge().Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            range.Merge().Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            range.Merge().Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            range.Merge().Style.NumberFormat.NumberFormatId = numberformatid;
            range.Merge().Style.Font.FontName = "PELTELIN Mono Bold";
            range.Merge().Style.Font.FontSize = 8;
        }

        /// <summary>
        /// Method to modify some cells for the excel document and merge 2 rows and 2 columns
        /// </summary>
        private void AddCellBoth(IXLWorksheet ws, string value, int startingRow, int startingColumn, int numberformatid = 0)
        {
            ws.Cell(startingRow, startingColumn).Value = value;
            // The range is 2x2, from startingRow and startingColumn to startingRow+1 and
            // startingColumn+1.
            IXLRange range = ws.Range(startingRow, startingColumn, startingRow + 1, startingColumn + 1);
            range.Merge().Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            range.Merge().Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            range.Merge().Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            range.Merge().Style.NumberFormat.NumberFormatId = numberformatid;
            range.Merge().Style.Font.FontName = "PELTELIN Mono Bold";
            range.Merge().Style.Font.FontSize = 8;
        }

        /// <summary>
        /// Method to modify some cells for the excel document and merge 2 rows
        /// </summary>
        private void AddCellBoth2(IXLWorksheet ws, string value, int startingRow, int column, int numberformatid = 0)
        {
            ws.Cell(startingRow, column).Value = value;
            IXLRange range = ws.Range(startingRow, column, startingRow + 1, column);
            range.Merge().Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            range.Merge().Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            range.Merge().Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            range.Merge().Style.NumberFormat.NumberFormatId = numberformatid;
            range.Merge().Style.Font.FontName = "PELTELIN Mono Bold";
            range.Merge().Style.Font.FontSize = 8;
        }

        /// <summary>
        /// Method to modify some cells for the excel document and merge 2 columns
        /// </summary>
        private void AddCellMergedHorizontal(IXLWorksheet ws, string value, int row, int startingColumn, int numberformatid = 0)
        {
            ws.Cell(row, startingColumn).Value = value;
            // The range is one row by two columns. Its bottom border is then removed, so the cell
            // joins with the row beneath.
            IXLRange range = ws.Range(row, startingColumn, row, startingColumn + 1);
            range.Merge().Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            range.Merge().Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            range.Merge().Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            range.Merge().Style.NumberFormat.NumberFormatId = numberformatid;
            range.Merge().Style.Font.FontName = "PELTELIN Mono Bold";
            range.Merge().Style.Font.FontSize = 8;
            range.Style.Border.BottomBorder = XLBorderStyleValues.None;
        }

        /// <summary>
        /// Special method to add fractions to document
        /// </summary>
        private void AddFractionCell(IXLWorksheet ws, string value, int row, int column)
        {
            // The text format is set before the value, so a fraction such as 1/2 is stored as text
            // and not turned into a date or a number.
            ws.Cell(row, column).Style.NumberFormat.Format = "@";
            ws.Cell(row, column).Value = value;
            ws.Cell(row, column).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            ws.Cell(row, column).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            ws.Cell(row, column).Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            ws.Cell(row, column).Style.Font.FontName = "PELTELIN Mono Bold";
            ws.Cell(row, column).Style.Font.FontSize = 8;
        }

        /// <summary>
        /// Method to modify some cells for the excel document headers
        /// </summary>
        private void AddHeaderCell(IXLWorksheet ws, string value, int row, int column, int numberformatid = 0)
        {
            ws.Cell(row, column).Value = value;
            ws.Cell(row, column).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            ws.Cell(row, column).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            ws.Cell(row, column).Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            ws.Cell(row, column).Style.NumberFormat.NumberFormatId = numberformatid;
            ws.Cell(row, column).Style.Font.FontName = "PELTELIN Mono Bold";
            ws.Cell(row, column).Style.Font.FontSize = 10;
        }

        /// <summary>
        /// Method to merge a range of cells for the excel document
        /// </summary>
        private void AddCellRange(IXLWorksheet ws, string value, int startrow, int startcolumn, int endrow, int endcolumn)
        {
            ws.Cell(startrow, startcolumn).Value = value;
            // The value is written first, because the merged range shows the value of its top-left
            // cell.
            ws.Range(startrow, startcolumn, endrow, endcolumn).Merge();
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Font.FontName = "PELTELIN Mono Bold";
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Font.FontSize = 8;
        }

        /// <summary>
        /// Method to merge a range of cells for the excel document headers
        /// </summary>
        private void AddHeaderCellRange(IXLWorksheet ws, string value, int startrow, int startcolumn, int endrow, int endcolumn)
        {
            ws.Cell(startrow, startcolumn).Value = value;
            ws.Range(startrow, startcolumn, endrow, endcolumn).Merge();
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Border.OutsideBorder = XLBorderStyleValues.Thin;
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Alignment.SetVertical(XLAlignmentVerticalValues.Center);
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Font.FontName = "PELTELIN Mono Bold";
            ws.Range(startrow, startcolumn, endrow, endcolumn).Style.Font.FontSize = 10;
        }

        /// <summary>
        /// Method to modify some cells for the excel document stirrup text
        /// </summary>
        private void AddRowTell(IXLWorksheet ws, string value, int startrow, int startcolumn, int endrow, int endcolumn)
        {
            // Only the first cell gets the value and font size; the end row and end column are not
            // used.
            ws.Cell(startrow, startcolumn).Value = value;
            ws.Cell(startrow, startcolumn).Style.Font.FontSize = 8;
        }

        /// <summary>
        /// Moves location of subunit up one in the treeview
        /// </summary>
        private void moveSubUnitLocationUpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            TreeNode selectedTreeNode = this.selectedTreeNode;
            // MoveUp and MoveDown are called on the selected node, so this needs a selected node.
            selectedTreeNode.MoveUp();
        }

        /// <summary>
        /// Moves location of subunit down one in the treeview
        /// </summary>
        private void moveSubUnitLocationDownToolStripMenuItem_Click(object sender, EventArgs e)
        {
            TreeNode selectedTreeNode = this.selectedTreeNode;
            selectedTreeNode.MoveDown();
        }
    }
}
