/*
 * Drives a cascading pick of a part list, pipe and structure families and their sizes, handing
 * each choice to static fields on Commands. Loading fills the part list; each selection change
 * stores the new name on Commands first, then asks Commands for the next level's entries, sorts
 * them and rebinds the dependent combo box. OK copies all five displayed texts back to Commands
 * before closing.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;


namespace BelvaFen
{
    public partial class SwapPartsForm : Form
    {
        public SwapPartsForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Reads the part list names from the pipe settings inside a transaction on the active
        /// document's database, then returns them sorted alphabetically.
        /// </summary>
        public static List<string> GetPartList()
        {
            var sStrings = new List<string>();
            using (Transaction tr = tm.StartTransaction())
            {
                MyC3DUtilities util = new MyC3DUtilities();
                Autodesk.AECC.Interop.Pipe.AeccPipeSettingsRoot pipeSettings = (Autodesk.AECC.Interop.Pipe.AeccPipeSettingsRoot)(util.AeccPipeDoc.Settings);
                var partListCol = pipeSettings.PartLists;
                foreach (Autodesk.AECC.Interop.Pipe.AeccPartList partList in partListCol)
                {
                    sStrings.Add(partList.Name);
                }
                tr.Commit();
            }

            sStrings.Sort();
            return sStrings;
        }

        private void SwapPartsForm_Load(object sender, EventArgs e)
        {
            cmbPartList.DataSource = GetPartList();
            // Picks the fourth sorted name, and only when there are at least four. For example,
            // five lists select the entry at index 3; three lists keep the combo box's default
            // selection.
            if (cmbPartList.Items.Count > 3)
            {
                cmbPartList.SelectedIndex = 3;
            }
        }

        private void cmbPartList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The part list name must be stored before the family queries, which are called with
            // no arguments and so depend on this static value.
            Commands.g_sPartListName = cmbPartList.Text;
            var pipePartFamilyCol = Commands.GetListOfPipePartFamily();
            if (pipePartFamilyCol != null)
            {
                pipePartFamilyCol.Sort();
                // The data source is cleared before Items.Clear because WinForms does not allow
                // Items to be changed while a data source is bound. A null result from Commands
                // leaves the old entries in place.
                cmbPipePartFamily.DataSource = null;
                cmbPipePartFamily.Items.Clear();
                cmbPipePartFamily.DataSource = pipePartFamilyCol;
                if (pipePartFamilyCol.Count > 0)
                {
                    cmbPipePartFamily.SelectedIndex = 0;
                }
            }

            var structurePartFamilyCol = Commands.GetListOfStructurePartFamily();
            if (structurePartFamilyCol != null)
            {
                structurePartFamilyCol.Sort();
                cmbStructurePartFamily.DataSource = null;
                cmbStructurePartFamily.Items.Clear();
                cmbStructurePartFamily.DataSource = structurePartFamilyCol;
                if (structurePartFamilyCol.Count > 0)
                {
                    cmbStructurePartFamily.SelectedIndex = 0;
                }
            }

        }

        private void cmbPipePartFamily_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Same order as the part list handler: store the family name first, because
            // GetPipeSizes takes no arguments.
            Commands.g_sPipePartFamilyName = (string)cmbPipePartFamily.SelectedItem;

            var pipeCol = Commands.GetPipeSizes();
            if (pipeCol != null)
            {
                pipeCol.Sort();

                cmbPipe.DataSource = null;
                cmbPipe.Items.Clear();
                cmbPipe.DataSource = pipeCol;
                if (pipeCol.Count > 0)
                {
                    cmbPipe.SelectedIndex = 0;
                }
            }
        }

        private void cmbStructurePartFamily_SelectedIndexChanged(object sender, EventArgs e)
        {
            Commands.g_sStructurePartFamilyName = (string)cmbStructurePartFamily.SelectedItem;
            var structureCol = Commands.GetStructureSizes();
            if (structureCol != null)
            {
                structureCol.Sort();

                cmbStructure.DataSource = null;
                cmbStructure.Items.Clear();
                cmbStructure.DataSource = structureCol;
                if (structureCol.Count > 0)
                {
                    cmbStructure.SelectedIndex = 0;
                }
            }
        }
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Overwrites the values set during selection with the final displayed texts, including
            // the pipe and structure names, which only this handler stores.
            Commands.g_sPipePartFamilyName = cmbPipePartFamily.Text;
            Commands.g_sPipeName = cmbPipe.Text;
            Commands.g_sStructurePartFamilyName = cmbStructurePartFamily.Text;
            Commands.g_sStructureName = cmbStructure.Text;
            Commands.g_sPartListName = cmbPartList.Text;

            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Static values already written by the selection handlers are left as they are.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        
    }
}
