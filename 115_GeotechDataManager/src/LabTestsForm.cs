/*
 * Lets the user edit a caller-supplied list of lab tests in three grids, split by SampleType into
 * "Sample", "Core" and "Undisturbed" groups. Load binds each grid to copies of its group's tests.
 * Right-clicking a row selects it and opens that grid's menu, whose Delete item removes the row
 * after a confirmation. Save rebuilds the shared list in place: it keeps the other tests, stamps
 * each grid's items with their group type, appends them and sorts.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using PELTELIN.CADD.Common.Xml;

namespace GeotechDataManager
{
    public partial class LabTestsForm : Form
    {
        /// <summary>
        /// This is the caller's own list, not a copy, so edits made by SaveLabTestData reach the
        /// caller through its reference.
        /// </summary>
        private List<LabTest> labTests;

        public LabTestsForm(List<LabTest> labTestsIn)
        {
            InitializeComponent();
            // The list is stored as passed; a null list makes the Where calls in Load throw
            // ArgumentNullException.
            labTests = labTestsIn;
        }

        #region Form Events
        private void LabTestsForm_Load(object sender, EventArgs e)
        {
            // The grids edit copies, so an edit reaches labTests only when Save puts the copies in
            // its place. A test whose SampleType is none of the three strings shows in no grid.
            Func<LabTest, LabTest> copy = item => new LabTest { StartDepth = item.StartDepth, EndDepth = item.EndDepth,
                SampleType = item.SampleType, SampleNumber = item.SampleNumber, Sample1 = item.Sample1, Sample2 = item.Sample2,
                Sample3 = item.Sample3, Sample4 = item.Sample4, Sample5 = item.Sample5, Sample6 = item.Sample6,
                Sample7 = item.Sample7, CustomLabels = item.CustomLabels };
            // The string comparison is case-sensitive, so a type such as "sample" falls into no
            // group and is kept only by SaveLabTestData's other-tests filter.
            List<LabTest> list1 = labTests.Where(item => item.SampleType == "Sample").Select(copy).ToList();
            List<LabTest> list2 = labTests.Where(item => item.SampleType == "Core").Select(copy).ToList();
            List<LabTest> list3 = labTests.Where(item => item.SampleType == "Undisturbed").Select(copy).ToList();

            // A List<LabTest> is bound so grid row adds and removes change that list.
            // SaveLabTestData reads the list back by casting DataSource.
            labTestSampleBindingSource.DataSource = list1;
            labTestCoreBindingSource.DataSource = list2;
            labTestUndisturbedBindingSource.DataSource = list3;
        }
        #endregion

        #region Control Events
        private void DeleteLabTest(DataGridView dataGridView)
        {
            // Nothing happens when no row is selected or the user cancels. The prompt names only
            // the first selected row. Removing a bound row also drops its LabTest from the list
            // behind the grid, so Save no longer includes it.
            if (dataGridView.SelectedRows.Count > 0)
            {
                LabTest labTest = (LabTest)dataGridView.SelectedRows[0].DataBoundItem;

                if (MessageBox.Show("Are you sure you want to Delete Sample Number: " + labTest.SampleNumber + "?", "Delete " + labTest.SampleType + " Lab Test", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) == DialogResult.OK)
                {
                    foreach (DataGridViewRow row in dataGridView.SelectedRows)
                    {
                        dataGridView.Rows.Remove(row);
                    }
                }
            }
        }

        private void SaveLabTestData()
        {
            // The other tests must be collected before Clear, because Clear empties this same
            // list.
            List<LabTest> otherTests = labTests.Where(item => item.SampleType != "Sample" && item.SampleType != "Core" && item.SampleType != "Undisturbed").ToList();
            labTests.Clear();
            labTests.AddRange(otherTests);

            // The type column is hidden in every grid, so rows added there get their type only
            // here.
            foreach (LabTest labTest in (List<LabTest>)labTestSampleBindingSource.DataSource)
            {
                labTest.SampleType = "Sample";
            }

            foreach (LabTest labTest in (List<LabTest>)labTestCoreBindingSource.DataSource)
            {
                labTest.SampleType = "Core";
            }

            foreach (LabTest labTest in (List<LabTest>)labTestUndisturbedBindingSource.DataSource)
            {
                labTest.SampleType = "Undisturbed";
            }

            labTests.AddRange(((List<LabTest>)labTestSampleBindingSource.DataSource));
            labTests.AddRange(((List<LabTest>)labTestCoreBindingSource.DataSource));
            labTests.AddRange(((List<LabTest>)labTestUndisturbedBindingSource.DataSource));

            // Sort uses LabTest's default ordering. If it throws, labTests has already been
            // rebuilt, and the exception reaches buttonSave_Click's catch.
            labTests.Sort();
        }
        #endregion

        #region Grid Events
        private void dataGridViewSampleData_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // HitTest gives -1 for points outside any row, such as headers or empty space. The
                // new-row placeholder is skipped because it has no LabTest to delete. Selecting
                // the row makes DeleteLabTest act on the row that was clicked.
                int rowIndex = dataGridViewSampleData.HitTest(e.X, e.Y).RowIndex;

                if (rowIndex >= 0 && !dataGridViewSampleData.Rows[rowIndex].IsNewRow)
                {
                    dataGridViewSampleData.Rows[rowIndex].Selected = true;
                    contextMenuStripSample.Show(dataGridViewSampleData, new Point(e.X, e.Y));
                }
            }
        }

        private void dataGridViewCoreData_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // Works the same way as the sample grid handler, but for the core grid and its
                // menu.
                int rowIndex = dataGridViewCoreData.HitTest(e.X, e.Y).RowIndex;

                if (rowIndex >= 0 && !dataGridViewCoreData.Rows[rowIndex].IsNewRow)
                {
                    dataGridViewCoreData.Rows[rowIndex].Selected = true;
                    contextMenuStripCore.Show(dataGridViewCoreData, new Point(e.X, e.Y));
                }
            }
        }

        private void dataGridViewUndisturbedData_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // Works the same way as the sample grid handler, but for the undisturbed grid and
                // its menu.
                int rowIndex = dataGridViewUndisturbedData.HitTest(e.X, e.Y).RowIndex;

                if (rowIndex >= 0 && !dataGridViewUndisturbedData.Rows[rowIndex].IsNewRow)
                {
                    dataGridViewUndisturbedData.Rows[rowIndex].Selected = true;
                    contextMenuStripUndisturbed.Show(dataGridViewUndisturbedData, new Point(e.X, e.Y));
                }
            }
        }
        #endregion

        #region ToolStripMenu Events
        private void deleteSampleTestToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Each Delete item acts only on its own grid, using the selection set by that grid's
            // MouseClick handler.
            DeleteLabTest(dataGridViewSampleData);
        }

        private void deleteCoreTestToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DeleteLabTest(dataGridViewCoreData);
        }

        private void deleteUndisturbedTestToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DeleteLabTest(dataGridViewUndisturbedData);
        }
        #endregion

        #region Buttons
        private void buttonSave_Click(object sender, EventArgs e)
        {
            // The finally block restores the cursor whether the save succeeds or fails.
            Cursor.Current = Cursors.WaitCursor;

            try
            {
                SaveLabTestData();

                MessageBox.Show("Changes Successfully Saved.", "Geotechnical Data Manager", MessageBoxButtons.OK, MessageBoxIcon.Information);
                // The form closes only on success. On error it stays open with the grid edits
                // intact, though labTests may already have changed.
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Save Changes\n\nError: " + ex.Message, "Geotechnical Data Manager", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            // Closing without Save discards the grid copies, so labTests stays exactly as it was
            // passed in.
            Close();
        }
        #endregion
    }
}
