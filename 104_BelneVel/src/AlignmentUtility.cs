using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using BelneVel.Forms;

namespace BelneVel
{
    /// <summary>
    /// Fills the alignment picker from the active drawing and restores the user's saved choice when
    /// that name is still present.
    /// </summary>
    public static class AlignmentUtility
    {
        public static void SetAlignmentNames(ToolboxAssembly toolboxassembly)
        {
            // Populate list of drawing alignments
            GetListOfAlignments();

            // Check for and retrieve active alignment
            string userActiveAlignment = Properties.Settings.Default.userActiveAlignmentName;

            // Add all valid alignments to the combobox
            toolboxassembly.cbAlignment.Items.Clear();
            // The list always starts with a blank entry, so the picker offers a "no alignment"
            // choice.
            foreach (string name in PeltelinSigns.CbAlignmentCollection)
            {
                toolboxassembly.cbAlignment.Items.Add(name);
            }

            // Set comboalignment to user's active (if it's a valid alignment name)
            if (PeltelinSigns.CbAlignmentCollection.Contains(userActiveAlignment))
                toolboxassembly.cbAlignment.SelectedItem = userActiveAlignment;
        }

        /// <summary>
        /// Rebuilds the shared alignment name list from scratch on every call, so names from a
        /// previously open drawing never linger.
        /// </summary>
        private static void GetListOfAlignments()
        {
            // Clear alignment collection
            PeltelinSigns.CbAlignmentCollection = [];

            // Add a blank item
            PeltelinSigns.CbAlignmentCollection.Add("");

            ObjectIdCollection alignmentIds;

            using Transaction aTransaction = Active.Database.TransactionManager.StartTransaction();
            {
                // Civil 3D returns alignment ids for the whole document; each one is opened
                // read-only only to read its name.
                alignmentIds = CivilApplication.ActiveDocument.GetAlignmentIds();

                foreach (ObjectId alignmentId in alignmentIds)
                {
                    Alignment alignment = (Alignment)aTransaction.GetObject(alignmentId, OpenMode.ForRead);
                    string name = alignment.Name;

                    PeltelinSigns.CbAlignmentCollection.Add(name);
                }
            }
        }
    }
}
