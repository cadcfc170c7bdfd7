/*
 * Edits one column's value for every row selected in the main form's sheet grid. The label passed
 * to the constructor picks the editor: "Component Name:" gets a list of default sheet components,
 * "County1:" to "County3:" get a county list, and any other label keeps the text box. Apply writes
 * the chosen value into the ECSO_SheetData bound to each selected row. On success it clears the
 * grid selection, resizes the columns and closes. A placeholder selection shows an error and keeps
 * the form open.
 */
using PELTELIN.CADD.Common.Core;
using PELTELIN.CADD.Civil3D.Core;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
	public partial class CellEditForm : Form
	{
		/// <summary>
		/// The combo boxes are built with every form, but only the one whose label matches is added
		/// to Controls. Each gets item 0 as a placeholder that Apply rejects.
		/// </summary>
		private ComboBox comboBoxComponents = new ComboBox();
		private ComboBox comboBoxCounties1 = new ComboBox();
		private ComboBox comboBoxCounties2 = new ComboBox();
		private ComboBox comboBoxCounties3 = new ComboBox();
		/// <summary>
		/// County names are loaded once per form and fill whichever county box is shown.
		/// </summary>
		private List<CountyData> counties = Counties.GetCounties();

		private PELTELIN.CADD.Common.ComponentsXMLData sheetComponents = Utilities.GetDefaultSheetComponents();

		public CellEditForm(string cellColumnLabel)
		{
			InitializeComponent();
			labelColumnName.Text = cellColumnLabel;

			// Labels are matched exactly, trailing colon included. At most one of the four checks
			// can match; each non-matching check hides its own combo box.
			if (cellColumnLabel == "Component Name:")
			{
				Controls.Add(comboBoxComponents);
				comboBoxComponents.Location = new System.Drawing.Point(12, 31);
				comboBoxComponents.Size = new System.Drawing.Size(320, 20);
				comboBoxComponents.Visible = true;
				comboBoxComponents.Items.Add("--- Select Component ---");
				comboBoxComponents.SelectedIndex = 0;
				// DropDownList stops free typing, so Text is always a listed component name or the
				// placeholder.
				comboBoxComponents.DropDownStyle = ComboBoxStyle.DropDownList;
				txtValue.Visible = false;
				comboBoxCounties1.Visible = false;
				comboBoxCounties2.Visible = false;
				comboBoxCounties3.Visible = false;

				foreach (PELTELIN.CADD.Common.ComponentsXMLData.ComponentData comp in sheetComponents.ComponentsList)
				{
					comboBoxComponents.Items.Add(comp.ComponentName);
				}
			}
			else
			{
				txtValue.Focus();
				comboBoxComponents.Visible = false;
			}

			if (cellColumnLabel == "County1:")
			{
				Controls.Add(comboBoxCounties1);
				comboBoxCounties1.Location = new System.Drawing.Point(12, 31);
				comboBoxCounties1.Size = new System.Drawing.Size(320, 20);
				comboBoxCounties1.Visible = true;
				comboBoxCounties1.Items.Add("--- Select County1 ---");
				comboBoxCounties1.SelectedIndex = 0;
				comboBoxCounties1.DropDownStyle = ComboBoxStyle.DropDownList;
				txtValue.Visible = false;
				comboBoxComponents.Visible = false;
				comboBoxCounties2.Visible = false;
				comboBoxCounties3.Visible = false;

				foreach (CountyData county in counties)
				{
					comboBoxCounties1.Items.Add(county.Name);
				}
			}
			else
			{
				txtValue.Focus();
				comboBoxCounties1.Visible = false;
			}

			if (cellColumnLabel == "County2:")
			{
				Controls.Add(comboBoxCounties2);
				comboBoxCounties2.Location = new System.Drawing.Point(12, 31);
				comboBoxCounties2.Size = new System.Drawing.Size(320, 20);
				comboBoxCounties2.Visible = true;
				comboBoxCounties2.Items.Add("--- Select County2 ---");
				comboBoxCounties2.SelectedIndex = 0;
				comboBoxCounties2.DropDownStyle = ComboBoxStyle.DropDownList;
				txtValue.Visible = false;
				comboBoxComponents.Visible = false;
				comboBoxCounties1.Visible = false;
				comboBoxCounties3.Visible = false;

				foreach (CountyData county in counties)
				{
					comboBoxCounties2.Items.Add(county.Name);
				}
			}
			else
			{
				txtValue.Focus();
				comboBoxCounties2.Visible = false;
			}

			if (cellColumnLabel == "County3:")
			{
				Controls.Add(comboBoxCounties3);
				comboBoxCounties3.Location = new System.Drawing.Point(12, 31);
				comboBoxCounties3.Size = new System.Drawing.Size(320, 20);
				comboBoxCounties3.Visible = true;
				comboBoxCounties3.Items.Add("--- Select County3 ---");
				comboBoxCounties3.SelectedIndex = 0;
				comboBoxCounties3.DropDownStyle = ComboBoxStyle.DropDownList;
				txtValue.Visible = false;
				comboBoxComponents.Visible = false;
				comboBoxCounties1.Visible = false;
				comboBoxCounties2.Visible = false;

				foreach (CountyData county in counties)
				{
					comboBoxCounties3.Items.Add(county.Name);
				}
			}
			else
			{
				txtValue.Focus();
				comboBoxCounties3.Visible = false;
			}
		}

		/// <summary>
		/// Set when a placeholder is still selected; the end of btnApply_Click reads it to keep the
		/// form open and then clears it for the next click.
		/// </summary>
		private bool errorMessage = false;

		private void btnApply_Click(object sender, EventArgs e)
		{
			// OK is set first so the component branch passes OK to UpdatePlotFileChanges; each
			// successful branch later switches it to Cancel, and the error path resets it to None.
			DialogResult = DialogResult.OK;

			if (comboBoxComponents.Visible)
			{
				// Index 0 is the placeholder added in the constructor, so nothing has been chosen
				// yet.
				if (comboBoxComponents.SelectedIndex == 0)
				{
					MessageBox.Show("Please select a Component!", "Edit Cell(s) Value",
							MessageBoxButtons.OK, MessageBoxIcon.Error);
					errorMessage = true;
				}
				else
				{
					// Every selected row must be bound to a ECSO_SheetData, or the cast
					// throws.
					foreach (DataGridViewRow selectedRows in SheetSetOrganizerCore.mainForm.dataGridViewSheets.SelectedRows)
					{
						ECSO_SheetData sheetData = (ECSO_SheetData)selectedRows.DataBoundItem;
						sheetData.ComponentName = comboBoxComponents.Text;
					}
					// Only the component branch calls UpdatePlotFileChanges and refreshes the tree
					// view images. The county branches enable the save button and menu item
					// directly instead.
					SheetSetOrganizerCore.mainForm.UpdatePlotFileChanges(DialogResult);
					SheetSetOrganizerCore.mainForm.UpdateComponentsTreeViewImages();
					DialogResult = DialogResult.Cancel;
				}
			}
			if (comboBoxCounties1.Visible)
			{
				if (comboBoxCounties1.SelectedIndex == 0)
				{
					MessageBox.Show("Please select a County!", "Edit Cell(s) Value",
							MessageBoxButtons.OK, MessageBoxIcon.Error);
					errorMessage = true;
				}
				else
				{
					foreach (DataGridViewRow selectedRows in SheetSetOrganizerCore.mainForm.dataGridViewSheets.SelectedRows)
					{
						ECSO_SheetData sheetData = (ECSO_SheetData)selectedRows.DataBoundItem;
						sheetData.County1 = comboBoxCounties1.Text;
						SheetSetOrganizerCore.mainForm.btnSaveChanges.Enabled = true;
						SheetSetOrganizerCore.mainForm.saveChangesToolStripMenuItem.Enabled = true;
					}
					DialogResult = DialogResult.Cancel;
				}
			}
			if (comboBoxCounties2.Visible)
			{
				if (comboBoxCounties2.SelectedIndex == 0)
				{
					MessageBox.Show("Please select a County!", "Edit Cell(s) Value",
							MessageBoxButtons.OK, MessageBoxIcon.Error);
					errorMessage = true;
				}
				else
				{
					foreach (DataGridViewRow selectedRows in SheetSetOrganizerCore.mainForm.dataGridViewSheets.SelectedRows)
					{
						ECSO_SheetData sheetData = (ECSO_SheetData)selectedRows.DataBoundItem;
						sheetData.County2 = comboBoxCounties2.Text;
						SheetSetOrganizerCore.mainForm.btnSaveChanges.Enabled = true;
						SheetSetOrganizerCore.mainForm.saveChangesToolStripMenuItem.Enabled = true;
					}
					DialogResult = DialogResult.Cancel;
				}
			}
			if (comboBoxCounties3.Visible)
			{
				if (comboBoxCounties3.SelectedIndex == 0)
				{
					MessageBox.Show("Please select a County!", "Edit Cell(s) Value",
							MessageBoxButtons.OK, MessageBoxIcon.Error);
					errorMessage = true;
				}
				else
				{
					foreach (DataGridViewRow selectedRows in SheetSetOrganizerCore.mainForm.dataGridViewSheets.SelectedRows)
					{
						ECSO_SheetData sheetData = (ECSO_SheetData)selectedRows.DataBoundItem;
						sheetData.County3 = comboBoxCounties3.Text;
						SheetSetOrganizerCore.mainForm.btnSaveChanges.Enabled = true;
						SheetSetOrganizerCore.mainForm.saveChangesToolStripMenuItem.Enabled = true;
					}
					DialogResult = DialogResult.Cancel;
				}
			}

			// For each selected row, the cell whose header equals the label minus its trailing
			// colon is found. For example, "Road #:" becomes "Road #", which sets RoadNumber.
			if (txtValue.Visible)
			{
				foreach (DataGridViewRow selectedRows in SheetSetOrganizerCore.mainForm.dataGridViewSheets.SelectedRows)
				{
					var sheetData = (ECSO_SheetData)selectedRows.DataBoundItem;

					foreach (DataGridViewCell cell in selectedRows.Cells)
					{
						// TrimEnd removes every trailing ':' character, so the header must carry
						// none.
						if (cell.OwningColumn.HeaderText == labelColumnName.Text.TrimEnd(':'))
						{
							// A header matched above but missing from this switch changes no
							// property, though its cell is still coloured green.
							switch (cell.OwningColumn.HeaderText)
							{
								case "Sheet Title":
									sheetData.SheetTitle = txtValue.Text;
									break;
								case "Sheet Description":
									sheetData.SheetDescription = txtValue.Text;
									break;

								case "FPID1":
									sheetData.FPID1 = txtValue.Text;
									break;

								case "FPID2":
									sheetData.FPID2 = txtValue.Text;
									break;

								case "FPID3":
									sheetData.FPID3 = txtValue.Text;
									break;

								case "Road #":
									sheetData.RoadNumber = txtValue.Text;
									break;

								case "Project Description":
									sheetData.ProjectDescription = txtValue.Text;
									break;

								case "Structures Project Name":
									sheetData.StructProjectName = txtValue.Text;
									break;

								case "Designed By":
									sheetData.DesignedBy = txtValue.Text;
									break;

								case "Design Checked By":
									sheetData.DesignCheckedBy = txtValue.Text;
									break;

								case "Drawn By":
									sheetData.DrawnBy = txtValue.Text;
									break;

								case "Drawing Checked By":
									sheetData.DrawingCheckedBy = txtValue.Text;
									break;
							}
							// Green marks the cells that were edited; the break stops at the first
							// matching cell in the row.
							cell.Style.ForeColor = System.Drawing.Color.Green;
							break;
						}
					}
				}
			}

			// With no error, the selection is cleared, every column is sized to its content and
			// the grid's edit state is refreshed before closing.
			if (!errorMessage)
			{
				SheetSetOrganizerCore.mainForm.dataGridViewSheets.ClearSelection();
				SheetSetOrganizerCore.mainForm.dataGridViewSheets.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
				SheetSetOrganizerCore.mainForm.dataGridViewSheets.RefreshEdit();
				Close();
			}
			else
			{
				// None keeps the form on screen so the user can pick a real item; the flag is
				// cleared for the next attempt.
				DialogResult = DialogResult.None;
				errorMessage = false;
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			// No row data is changed here; only the grid selection is cleared.
			DialogResult = DialogResult.Cancel;
			SheetSetOrganizerCore.mainForm.dataGridViewSheets.ClearSelection();
			Close();
		}

		private void txtValue_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Keystrokes are filtered only while the label is exactly "Sheet Title:"; all other
			// columns accept any character.
			string column = "";
			//Getting the name of the column
			column = labelColumnName.Text;

			//Checking if the column is "Sheet Title:" if it's true it'll go to the next conditional
			if (column == "Sheet Title:")
			{
				//Checking the values that'll appear on the screen,
				//in case if there is a special character that can crash the program the
				//next conditional will appear on the screen
				if (e.KeyChar is '\\'
					|| e.KeyChar is ','
					|| e.KeyChar is '<'
					|| e.KeyChar is '>'
					|| e.KeyChar is '/'
					|| e.KeyChar is '?'
					|| e.KeyChar is '\"'
					|| e.KeyChar is '\''
					|| e.KeyChar is ':'
					|| e.KeyChar is ';'
					|| e.KeyChar is '*'
					|| e.KeyChar is '=' || e.KeyChar is '|')
				{
					MessageBox.Show(" Invalid character ' " + e.KeyChar + " ' for this field.",
						"SheetSetOrganizer Character Error",
						MessageBoxButtons.OK, MessageBoxIcon.Error);
					// Marking the event handled discards the character, so it never reaches the
					// text box.
					e.Handled = true;
				}
			}
		}
	}
}
