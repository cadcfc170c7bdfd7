/*
 * Keeps a list of units, each holding named sub-units that hold cards, and shows it in two views:
 * a tree of units and sub-units, and a grid with one card per row. Picking a sub-unit node copies
 * its cards into the grid as display strings, then goes over every row to set which cells can be
 * edited, how they are coloured and what the column headers say. The grid's BarType cell controls
 * two things: which Max columns a row can use, and which resource image the picture boxes next to
 * the tree show. allUnits is the data everything else reads, and the shared currentCell is the
 * fallback row when a method gets no explicit row index.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using ClosedXML.Excel;

namespace Rebar
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Holds the tree node last recorded as selected. RefreshUnitTreeView clears and rebuilds
        /// every node, so after a rebuild a stored reference no longer points to a node in TVunits.
        /// </summary>
        private TreeNode selectedTreeNode = null;
        /// <summary>
        /// The grid cell that UpdateMaxCellsThatAreReadonly and UpdateTypeDrawing use to find their
        /// row when they are called without an index (index -1).
        /// </summary>
        private DataGridViewCell currentCell = null;
        /// <summary>
        /// These are fields, but UpdateTypeDrawing has a parameter also called rowIndex, so inside
        /// that method the name means the parameter and not this field.
        /// </summary>
        private int rowIndex, columnIndex;
        private DataGridViewSelectedRowCollection rw = null;

        /// <summary>
        /// Row indexes kept across mouse events, one for where a row drag starts and one for where
        /// it would be dropped.
        /// </summary>
        private int rowIndexOfItemUnderMouseToDrop;
        private int rowIndexFromMouseDown;

        /// <summary>
        /// Records rows whose bar type is not supported, as UnsupportedBarType entries.
        /// </summary>
        private List<UnsupportedBarType> unsupportedRows = new List<UnsupportedBarType>();
        /// <summary>
        /// UpdateTypeDrawing checks this flag. While it is true, that method blanks all three
        /// picture boxes and ignores the grid's bar type.
        /// </summary>
        private bool mouseInTreeView = false;
        /// <summary>
        /// Can be read from outside the form, but only the form can set it.
        /// </summary>
        public bool IsImport { get; private set; }

        /// <summary>
        /// The in-memory model of the whole document. The tree is rebuilt from this list, and cards
        /// are found in it by matching unit and sub-unit names, so the names must be unique for
        /// lookups to find the intended entry.
        /// </summary>
        private List<Unit> allUnits = new List<Unit>();
        /// <summary>
        /// The unsaved-changes flag; CreateUnit sets it to true.
        /// </summary>
        private bool changes = false;

        /// <summary>
        /// Separate lists, one of single-character type codes and one of string type codes.
        /// </summary>
        private List<char> Types = new List<char>();
        private List<string> TypesVary = new List<string>();

        /// <summary>
        /// Say whether the current row selection was cut or copied, so a paste step can tell the
        /// two cases apart.
        /// </summary>
        private bool cutRows = false;
        private bool copyRows = false;

        /// <summary>
        /// Starts empty, meaning no file name has been chosen yet.
        /// </summary>
        private string saveFileName = "";
        /// <summary>
        /// Holds the title text of the form.
        /// </summary>
        private string FormText = "Rebar v1.38";

        /// <summary>
        /// InitializeComponent builds every control and hooks up its event handlers, so it has to
        /// run before any other member touches a control.
        /// </summary>
        public MainForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Opens UnitForm as a modal dialog and passes it the current unit list. A unit is created
        /// only when the dialog returns OK; any other result leaves allUnits unchanged.
        /// </summary>
        private void OpenCreateUnitForm()
        {
            UnitForm f = new UnitForm(allUnits);
            if (f.ShowDialog() == DialogResult.OK)
            {
                CreateUnit(f.UnitName);
            }
        }

        /// <summary>
        /// Appends a unit with this name and an empty, non-null sub-unit list, so later loops over
        /// SubUnits need no null check. It marks the document changed and rebuilds the tree. The
        /// name is added as given, even if it repeats one already present.
        /// </summary>
        private void CreateUnit(string unitName)
        {
            Unit newUnit = new Unit();
            newUnit.Name = unitName;
            newUnit.SubUnits = new List<SubUnit>();
            allUnits.Add(newUnit);
            changes = true;
            RefreshUnitTreeView();
        }

        /// <summary>
        /// Throws away every node and rebuilds the tree from allUnits in list order, so the tree
        /// always matches the model after this call. Node expansion state and any node references
        /// held elsewhere do not carry over.
        /// </summary>
        private void RefreshUnitTreeView()
        {
            TVunits.Nodes.Clear();
            foreach (var unit in allUnits)
            {
                TreeNode unitNode = new TreeNode();
                // Each node gets its own Font object. Unit nodes are 23 pt bold and sub-unit nodes
                // 18 pt italic, which keeps the two levels apart visually.
                System.Drawing.Font unitFont = new System.Drawing.Font("Times New Roman", 23, System.Drawing.FontStyle.Bold);
                unitNode.NodeFont = unitFont;
                unitNode.Text = unit.Name;
                foreach (var subUnit in unit.SubUnits)
                {
                    TreeNode subUnitNode = new TreeNode();
                    System.Drawing.Font subUnitFont = new System.Drawing.Font("Times New Roman", 18, System.Drawing.FontStyle.Italic);
                    // The node text adds the required count in square brackets, for example a
                    // sub-unit "Wall" with NumRequired 4 shows as "Wall[4]". Code that looks up a
                    // sub-unit by name must therefore strip this suffix first.
                    subUnitNode.Text = subUnit.Name + "[" + subUnit.NumRequired.ToString() + "]";
                    subUnitNode.NodeFont = subUnitFont;
                    unitNode.Nodes.Add(subUnitNode);
                }
                TVunits.Nodes.Add(unitNode);
            }
            // Sets every grid column to Fill, so the columns share the grid width instead of
            // keeping their designer widths of 80 or 120 pixels.
            foreach (DataGridViewColumn Column in DGVCards.Columns)
            {
                Column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            }
            // Expands every unit so all sub-units are visible after each rebuild.
            TVunits.ExpandAll();
        }

        /// <summary>
        /// Precondition: subUnit must be a second-level node, because a top-level node has a null
        /// Parent and the name comparison would throw. The grid is replaced only when both the unit
        /// name and the sub-unit name match; if nothing matches, the grid keeps its earlier rows.
        /// </summary>
        private void LoadCardsForSubUnit(TreeNode subUnit)
        {
            foreach (var unit in allUnits)
            {
                // Finds the unit by comparing against the parent node's text. Unit nodes show the
                // bare unit name, so this is an exact name match.
                if (unit.Name == subUnit.Parent.Text)
                {
                    foreach (var subUnitChild in unit.SubUnits)
                    {
                        // The node text carries a "[count]" suffix, so this match succeeds only
                        // when RemoveParens(subUnit.Text) comes out exactly equal to the stored
                        // sub-unit name.
                        if (subUnitChild.Name == RemoveParens(subUnit.Text))
                        {
                            List<Card> cardsToLoad = subUnitChild.Cards;
                            // Clearing the grid before adding rows means cards from the previous
                            // sub-unit never mix with the new ones.
                            DGVCards.Rows.Clear();
                            DGVCards.Refresh();

                            // Adds one grid row per card, in list order. An empty card list leaves
                            // the grid empty.
                            for (int ac = 0; ac < cardsToLoad.Count(); ac++)
                            {
                                // The values must follow the designer's column order: BarSize,
                                // Designation, NoBars, BarType, VariedSets, A, G, B, BMax, C,
                                // CMax, D, DMax, E, EMax, F, FMax, H, J, K, N, O. The first seven
                                // go through GetStringBack, while the length and max values are
                                // passed as they are. CardStatus is the 23rd column and gets no
                                // value here.
                                DGVCards.Rows.Add(new object[]
                                {
                        GetStringBack(cardsToLoad[ac].BarSize.ToString()),
                        GetStringBack(cardsToLoad[ac].Designation),
                        GetStringBack(cardsToLoad[ac].NumberOfBars.ToString()),
                        GetStringBack(cardsToLoad[ac].BarType.ToString()),
                        GetStringBack(cardsToLoad[ac].NumberOfSets.ToString()),
                        GetStringBack(cardsToLoad[ac].AStyle.ToString()),
                        GetStringBack(cardsToLoad[ac].GStyle.ToString()),
                        cardsToLoad[ac].BLength,
                        cardsToLoad[ac].BMax,
                        cardsToLoad[ac].CLength,
                        cardsToLoad[ac].CMax,
                        cardsToLoad[ac].DLength,
                        cardsToLoad[ac].DMax,
                        cardsToLoad[ac].ELength,
                        cardsToLoad[ac].EMax,
                        cardsToLoad[ac].FLength,
                        cardsToLoad[ac].FMax,
                        cardsToLoad[ac].HLength,
                        cardsToLoad[ac].JLength,
                        cardsToLoad[ac].KLength,
                        cardsToLoad[ac].NLength,
                        cardsToLoad[ac].OLength
                                });
                            }
                        }
                    }
                }
                // This loop is inside the allUnits loop, so it runs once for each unit. Each pass
                // reapplies the per-row state to whatever rows the grid holds. The order inside
                // matters: UpdateMaxCellsThatAreReadonly reads the ReadOnly flags of the B to F
                // cells, so UpdateCellsThatAreReadOnly has to run first for the same row.
                foreach (DataGridViewRow row in DGVCards.Rows)
                {
                    UpdateCellsThatAreReadOnly(row.Index);
                    UpdateMaxCellsThatAreReadonly(row.Index);
                    RowValidation(row.Index);
                }
            }
        }

        /// <summary>
        /// Decides, for one row, whether the BMax to FMax cells can be edited. The rules are: a
        /// positive VariedSets count unlocks a Max cell only when its base cell is editable; bar
        /// types 2 and 5 relock particular cells; some bar types then clear the VariedSets cell.
        /// Header text is set on the whole column, so it reflects the last row this method handled.
        /// </summary>
        private void UpdateMaxCellsThatAreReadonly(int index = -1)
        {
            // The header colour assignments further down only take effect when visual styles for
            // the headers are turned off.
            DGVCards.EnableHeadersVisualStyles = false;
            // noVary stays true unless a positive VariedSets count is parsed. Blank, zero,
            // negative or non-numeric text all count as "no varied sets".
            bool noVary = true;
            int x = -1;

            if (DGVCards.Rows.Count > 0)
            {
                // Fills in the row from currentCell only when the caller passed -1. With an empty
                // grid or no current cell, the index stays -1 and nothing is changed.
                if (currentCell != null)
                {
                    if (index == -1)
                    {
                        index = currentCell.RowIndex;
                    }
                }

                if (index > -1)
                {
                    // EditedFormattedValue includes text still being typed, so the decision
                    // follows what the user sees and not only committed values. For example, "3"
                    // parses to 3, which sets noVary to false; "0" or "x" leave noVary true.
                    if (int.TryParse(DGVCards.Rows[index].Cells["VariedSets"].EditedFormattedValue.ToString(), out x))
                    {
                        if (x > 0)
                        {
                            noVary = false;
                        }
                    }
                }

                if (index > -1)
                {
                    // With no varied sets, all five Max cells are locked, greyed and emptied, and
                    // their headers are blanked. This way a row that has no sets keeps no leftover
                    // maximum values.
                    if (noVary)
                    {
                        DGVCards.Rows[index].Cells["BMax"].ReadOnly = true;
                        DGVCards.Rows[index].Cells["BMax"].Style.BackColor = System.Drawing.Color.Gray;
                        DGVCards.Rows[index].Cells["BMax"].Value = "";
                        DGVCards.Columns["BMax"].HeaderCell.Style.BackColor = DGVCards.Columns["BMax"].DefaultCellStyle.BackColor;
                        DGVCards.Columns["BMax"].HeaderText = "";

                        DGVCards.Rows[index].Cells["CMax"].ReadOnly = true;
                        DGVCards.Rows[index].Cells["CMax"].Style.BackColor = System.Drawing.Color.Gray;
                        DGVCards.Rows[index].Cells["CMax"].Value = "";
                        DGVCards.Columns["CMax"].HeaderCell.Style.BackColor = DGVCards.Columns["CMax"].DefaultCellStyle.BackColor;
                        DGVCards.Columns["CMax"].HeaderText = "";

                        DGVCards.Rows[index].Cells["DMax"].ReadOnly = true;
                        DGVCards.Rows[index].Cells["DMax"].Style.BackColor = System.Drawing.Color.Gray;
                        DGVCards.Rows[index].Cells["DMax"].Value = "";
                        DGVCards.Columns["DMax"].HeaderCell.Style.BackColor = DGVCards.Columns["DMax"].DefaultCellStyle.BackColor;
                        DGVCards.Columns["DMax"].HeaderText = "";

                        DGVCards.Rows[index].Cells["EMax"].ReadOnly = true;
                        DGVCards.Rows[index].Cells["EMax"].Style.BackColor = System.Drawing.Color.Gray;
                        DGVCards.Rows[index].Cells["EMax"].Value = "";
                        DGVCards.Columns["EMax"].HeaderCell.Style.BackColor = DGVCards.Columns["EMax"].DefaultCellStyle.BackColor;
                        DGVCards.Columns["EMax"].HeaderText = "";

                        DGVCards.Rows[index].Cells["FMax"].ReadOnly = true;
                        DGVCards.Rows[index].Cells["FMax"].Style.BackColor = System.Drawing.Color.Gray;
                        DGVCards.Rows[index].Cells["FMax"].Value = "";
                        DGVCards.Columns["FMax"].HeaderCell.Style.BackColor = DGVCards.Columns["FMax"].DefaultCellStyle.BackColor;
                        DGVCards.Columns["FMax"].HeaderText = "";
                    }
                    else
                    {
                        // With varied sets, a Max cell can be edited only while its base length
                        // cell can. For example, if B is read-only then BMax stays locked and
                        // greyed. Unlike the no-vary branch, a locked Max cell here keeps its
                        // existing value.
                        if (DGVCards.Rows[index].Cells["B"].ReadOnly == false)
                        {
                            // TypesTestVary is called with the Max column name just before that
                            // column is unlocked, and only when it is unlocked.
                            TypesTestVary("BMax");
                            DGVCards.Rows[index].Cells["BMax"].ReadOnly = false;
                            DGVCards.Rows[index].Cells["BMax"].Style.BackColor = System.Drawing.Color.White;
                            DGVCards.Columns["BMax"].HeaderCell.Style.BackColor = DGVCards.Columns["BMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["BMax"].HeaderText = "B Max";
                        }
                        else
                        {
                            DGVCards.Rows[index].Cells["BMax"].ReadOnly = true;
                            DGVCards.Rows[index].Cells["BMax"].Style.BackColor = System.Drawing.Color.Gray;
                            DGVCards.Columns["BMax"].HeaderCell.Style.BackColor = DGVCards.Columns["BMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["BMax"].HeaderText = "";
                        }

                        if (DGVCards.Rows[index].Cells["C"].ReadOnly == false)
                        {
                            TypesTestVary("CMax");
                            DGVCards.Rows[index].Cells["CMax"].ReadOnly = false;
                            DGVCards.Rows[index].Cells["CMax"].Style.BackColor = System.Drawing.Color.White;
                            DGVCards.Columns["CMax"].HeaderCell.Style.BackColor = DGVCards.Columns["CMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["CMax"].HeaderText = "C Max";
                        }
                        else
                        {
                            DGVCards.Rows[index].Cells["CMax"].ReadOnly = true;
                            DGVCards.Rows[index].Cells["CMax"].Style.BackColor = System.Drawing.Color.Gray;
                            DGVCards.Columns["CMax"].HeaderCell.Style.BackColor = DGVCards.Columns["CMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["CMax"].HeaderText = "";
                        }

                        if (DGVCards.Rows[index].Cells["D"].ReadOnly == false)
                        {
                            TypesTestVary("DMax");
                            DGVCards.Rows[index].Cells["DMax"].ReadOnly = false;
                            DGVCards.Rows[index].Cells["DMax"].Style.BackColor = System.Drawing.Color.White;
                            DGVCards.Columns["DMax"].HeaderCell.Style.BackColor = DGVCards.Columns["DMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["DMax"].HeaderText = "D Max";
                        }
                        else
                        {
                            DGVCards.Rows[index].Cells["DMax"].ReadOnly = true;
                            DGVCards.Rows[index].Cells["DMax"].Style.BackColor = System.Drawing.Color.Gray;
                            DGVCards.Columns["DMax"].HeaderCell.Style.BackColor = DGVCards.Columns["DMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["DMax"].HeaderText = "";
                        }

                        if (DGVCards.Rows[index].Cells["E"].ReadOnly == false)
                        {
                            TypesTestVary("EMax");
                            DGVCards.Rows[index].Cells["EMax"].ReadOnly = false;
                            DGVCards.Rows[index].Cells["EMax"].Style.BackColor = System.Drawing.Color.White;
                            DGVCards.Columns["EMax"].HeaderCell.Style.BackColor = DGVCards.Columns["EMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["EMax"].HeaderText = "E Max";
                        }
                        else
                        {
                            DGVCards.Rows[index].Cells["EMax"].ReadOnly = true;
                            DGVCards.Rows[index].Cells["EMax"].Style.BackColor = System.Drawing.Color.Gray;
                            DGVCards.Columns["EMax"].HeaderCell.Style.BackColor = DGVCards.Columns["EMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["EMax"].HeaderText = "";
                        }

                        if (DGVCards.Rows[index].Cells["F"].ReadOnly == false)
                        {
                            TypesTestVary("FMax");
                            DGVCards.Rows[index].Cells["FMax"].ReadOnly = false;
                            DGVCards.Rows[index].Cells["FMax"].Style.BackColor = System.Drawing.Color.White;
                            DGVCards.Columns["FMax"].HeaderCell.Style.BackColor = DGVCards.Columns["FMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["FMax"].HeaderText = "F Max";
                        }
                        else
                        {
                            DGVCards.Rows[index].Cells["FMax"].ReadOnly = true;
                            DGVCards.Rows[index].Cells["FMax"].Style.BackColor = System.Drawing.Color.Gray;
                            DGVCards.Columns["FMax"].HeaderCell.Style.BackColor = DGVCards.Columns["FMax"].DefaultCellStyle.BackColor;
                            DGVCards.Columns["FMax"].HeaderText = "";
                        }

                        // After the base-cell checks, some bar types lock further Max cells. The
                        // "as string" cast gives null for a value that is not a string, and null
                        // matches no case.
                        switch (DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string)
                        {
                            // Bar type 2 locks BMax even when B can be edited. For example, a type
                            // 2 row with VariedSets 2 and an editable B still ends with BMax grey
                            // and read-only.
                            case "2":
                                DGVCards.Rows[index].Cells["BMax"].ReadOnly = true;
                                DGVCards.Rows[index].Cells["BMax"].Style.BackColor = System.Drawing.Color.Gray;
                                DGVCards.Columns["BMax"].HeaderCell.Style.BackColor = DGVCards.Columns["BMax"].DefaultCellStyle.BackColor;
                                DGVCards.Columns["BMax"].HeaderText = "";
                                break;
                            // Bar type 5 locks DMax and EMax, and leaves BMax, CMax and FMax as
                            // the base-cell checks above set them.
                            case "5":
                                DGVCards.Rows[index].Cells["DMax"].ReadOnly = true;
                                DGVCards.Rows[index].Cells["DMax"].Style.BackColor = System.Drawing.Color.Gray;
                                DGVCards.Columns["DMax"].HeaderCell.Style.BackColor = DGVCards.Columns["DMax"].DefaultCellStyle.BackColor;
                                DGVCards.Columns["DMax"].HeaderText = "";

                                DGVCards.Rows[index].Cells["EMax"].ReadOnly = true;
                                DGVCards.Rows[index].Cells["EMax"].Style.BackColor = System.Drawing.Color.Gray;
                                DGVCards.Columns["EMax"].HeaderCell.Style.BackColor = DGVCards.Columns["EMax"].DefaultCellStyle.BackColor;
                                DGVCards.Columns["EMax"].HeaderText = "";
                                break;
                            // Bar type 12 is listed on purpose with no action, so it keeps the
                            // result of the base-cell checks.
                            case "12":
                                break;
                        }

                        // For the bar types listed here, the varied-sets count is cleared. Max
                        // cells unlocked earlier in this call are not revisited, so a later call
                        // reads the empty count and takes the no-vary branch.
                        if (DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "3" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "6" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "7" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "8" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "9" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "13" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "14" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "16" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "19" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "20" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "21" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "22" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "23" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "24" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "25" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "26" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "27" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "28" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "29" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "30" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "31" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "32" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "33" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "34" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "35" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "36" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "37" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "38" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "39" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "40" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "41" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "42" ||
                            DGVCards.Rows[index].Cells["BarType"].EditedFormattedValue as string == "43")
                        {
                            DGVCards.Rows[index].Cells["VariedSets"].Value = "";
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Shows the shape image for a row's bar type in pictureBox1. While the pointer is over the
        /// tree, it shows blank boxes instead. With no rows, or no row index and no current cell,
        /// the method changes nothing.
        /// </summary>
        private void UpdateTypeDrawing(int rowIndex = -1)
        {
            // Resets all three boxes to their normal size and position and removes their images.
            // The main box turns white and the A and G boxes turn light grey.
            if (mouseInTreeView)
            {
                NormalizePictureBox();
                pictureBox1.BackColor = System.Drawing.Color.White;
                pictureBox1.Image = null;

                NormalizePictureBoxA();
                pictureboxA.BackColor = System.Drawing.Color.LightGray;
                pictureboxA.Image = null;

                NormalizePictureBoxG();
                pictureboxG.BackColor = System.Drawing.Color.LightGray;
                pictureboxG.Image = null;
            }
            else
            {
                if (DGVCards.Rows.Count > 0)
                {
                    if (rowIndex == -1 && currentCell != null)
                    {
                        rowIndex = currentCell.RowIndex;
                    }
                    if (rowIndex > -1)
                    {
                        // Reads the bar type as displayed, including an edit still in progress. A
                        // blank or unexpected value falls to the default case, which shows an
                        // empty white box.
                        string barType = DGVCards.Rows[rowIndex].Cells["BarType"].EditedFormattedValue.ToString();
                        switch (barType)
                        {
                            // Each type from "1" to "43" loads the matching TypeN resource. Types
                            // 1, 16, 39, 40 and 41 use the wider 400 x 170 box, and all the others
                            // use the 182 x 144 box. Adding a new type means adding a case here
                            // and a resource to go with it.
                            case "1":
                                WidenPictureBox();
                                pictureBox1.Image = Properties.Resources.Type1;
                                break;
                            case "2":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type2;
                                break;
                            case "3":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type3;
                                break;
                            case "4":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type4;
                                break;
                            case "5":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type5;
                                break;
                            case "6":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type6;
                                break;
                            case "7":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type7;
                                break;
                            case "8":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type8;
                                break;
                            case "9":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type9;
                                break;
                            case "10":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type10;
                                break;
                            case "11":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type11;
                                break;
                            case "12":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type12;
                                break;
                            case "13":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type13;
                                break;
                            case "14":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type14;
                                break;
                            case "15":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type15;
                                break;
                            case "16":
                                WidenPictureBox();
                                pictureBox1.Image = Properties.Resources.Type16;
                                break;
                            case "17":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type17;
                                break;
                            case "18":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type18;
                                break;
                            case "19":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type19;
                                break;
                            case "20":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type20;
                                break;
                            case "21":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type21;
                                break;
                            case "22":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type22;
                                break;
                            case "23":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type23;
                                break;
                            case "24":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type24;
                                break;
                            case "25":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type25;
                                break;
                            case "26":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type26;
                                break;
                            case "27":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type27;
                                break;
                            case "28":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type28;
                                break;
                            case "29":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type29;
                                break;
                            case "30":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type30;
                                break;
                            case "31":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type31;
                                break;
                            case "32":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type32;
                                break;
                            case "33":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type33;
                                break;
                            case "34":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type34;
                                break;
                            case "35":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type35;
                                break;
                            case "36":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type36;
                                break;
                            case "37":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type37;
                                break;
                            case "38":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type38;
                                break;
                            case "39":
                                WidenPictureBox();
                                pictureBox1.Image = Properties.Resources.Type39;
                                break;
                            case "40":
                                WidenPictureBox();
                                pictureBox1.Image = Properties.Resources.Type40;
                                break;
                            case "41":
                                WidenPictureBox();
                                pictureBox1.Image = Properties.Resources.Type41;
                                break;
                            case "42":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type42;
                                break;
                            case "43":
                                NormalizePictureBox();
                                pictureBox1.Image = Properties.Resources.Type43;
                                break;
                            // Covers values outside "1" to "43", such as an empty cell. The box is
                            // set to normal size, white and with no image, so a stale shape from
                            // an earlier row is not left showing.
                            default:
                                NormalizePictureBox();
                                pictureBox1.BackColor = System.Drawing.Color.White;
                                pictureBox1.Image = null;
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Positions are measured from the tree's current size, so call these helpers again after
        /// the tree is resized. With a tree 1200 wide and 772 high, the box goes to x = 1200 - 820
        /// = 380 and y = 232 (231.6 rounded by Convert.ToInt32), and the label goes to (420, 192).
        /// </summary>
        private void WidenPictureBox()
        {
            pictureBox1.Size = new System.Drawing.Size(400, 170);
            // The wide box starts 820 pixels in from the tree's right edge and is 400 pixels wide,
            // so it ends exactly at width - 420, which is where pictureboxA starts.
            pictureBox1.Location = new System.Drawing.Point((TVunits.Size.Width - 820), Convert.ToInt32(TVunits.Size.Height * .3));
            lblBarType.Location = new System.Drawing.Point(pictureBox1.Location.X + 40, pictureBox1.Location.Y - 40);
        }

        /// <summary>
        /// Puts the normal 182-pixel box at width - 620, which leaves 18 pixels before pictureboxA
        /// at width - 420. Keeping lblBarType 40 pixels right and 40 pixels above the box's corner
        /// ties the label to the box in both layouts.
        /// </summary>
        private void NormalizePictureBox()
        {
            pictureBox1.Size = new System.Drawing.Size(182, 144);
            pictureBox1.Location = new System.Drawing.Point((TVunits.Size.Width - 620), Convert.ToInt32(TVunits.Size.Height * .3));
            lblBarType.Location = new System.Drawing.Point(pictureBox1.Location.X + 40, pictureBox1.Location.Y - 40);
        }

        /// <summary>
        /// Sets pictureboxA 200 pixels to the right of the normal main box at the same height, with
        /// lblA placed in the same way as lblBarType.
        /// </summary>
        private void NormalizePictureBoxA()
        {
            pictureboxA.Size = new System.Drawing.Size(182, 144);
            pictureboxA.Location = new System.Drawing.Point((TVunits.Size.Width - 420), Convert.ToInt32(TVunits.Size.Height * .3));
            lblA.Location = new System.Drawing.Point(pictureboxA.Location.X + 40, pictureboxA.Location.Y - 40);
        }

        /// <summary>
        /// Sets pictureboxG 200 pixels further right again, at width - 220. With a tree 1200 wide,
        /// the three normal boxes start at x = 580, 780 and 980, all at y = 232 for a height of
        /// 772.
        /// </summary>
        private void NormalizePictureBoxG()
        {
            pictureboxG.Size = new System.Drawing.Size(182, 144);
            pictureboxG.Location = new System.Drawing.Point((TVunits.Size.Width - 220), Convert.ToInt32(TVunits.Size.Height * .3));
            lblG.Location = new System.Drawing.Point(pictureboxG.Location.X + 40, pictureboxG.Location.Y - 40);
        }
    }
}
