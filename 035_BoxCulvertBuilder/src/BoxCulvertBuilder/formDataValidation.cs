using System;
using System.Windows.Forms;

namespace BoxCulvertBuilder
{
    /// <summary>
    /// Shows which parts of the workbook were read (valid) and which were not; OK draws the box anyway, Cancel stops.
    /// </summary>
    public partial class formDataValidation : Form
    {
        public formDataValidation()
        {
            InitializeComponent();
        }

        /// <summary>Checks the box of each part whose data is valid.</summary>
        internal void SetControlStatus(BoxCulvertData boxCulvertData)
        {
            checkBoxBarrel.Checked = boxCulvertData.barrelData.ValidData;
            checkBoxLeftHeadCutoffWall.Checked = boxCulvertData.LeftHeadCutoffWallData.ValidData;
            checkBoxRightHeadCutoffWall.Checked = boxCulvertData.RightHeadCutoffWallData.ValidData;
            checkBoxLeftBeginWingWall.Checked = boxCulvertData.LeftBeginWingWallData.ValidData;
            checkBoxLeftEndWingWall.Checked = boxCulvertData.LeftEndWingWallData.ValidData;
            checkBoxRightBeginWingWall.Checked = boxCulvertData.RightBeginWingWallData.ValidData;
            checkBoxRightEndWingWall.Checked = boxCulvertData.RightEndWingWallData.ValidData;
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
