using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using APP.PeltelinSigns.Forms;

namespace APP.PeltelinSigns
{
    public static class AlignmentUtility
    {
        /// <summary>
        /// Rebuilds the shared alignment list and copies it into the combo box, so the old items
        /// are cleared first to avoid duplicates.
        /// </summary>
        public static void SetAlignmentNames(ToolboxAssembly toolboxassembly)
        {
            //get list of alignments
            GetListOfAlignments();

            toolboxassembly.cbAlignment.Items.Clear();  //clear the existing alignments


            //set the alignment names so the placement window can refresh the interface
            foreach (string item in APP.PeltelinSigns.PeltelinSigns.CbAlignmentCollection)
            {
                toolboxassembly.cbAlignment.Items.Add(item); //add the initial alignment names
            }
        }

        
        private static void GetListOfAlignments()
        {
            //set the alignment names so the placement window can refresh the interface
            APP.PeltelinSigns.PeltelinSigns.CbAlignmentCollection = new System.Collections.ObjectModel.ObservableCollection<string>();

            // The empty first entry lets the user leave the alignment unselected.
            APP.PeltelinSigns.PeltelinSigns.CbAlignmentCollection.Add("");  //add a blank alignment


            // The transaction is never committed; this is harmless because it only opens
            // alignments for reading.
            using (Autodesk.AutoCAD.DatabaseServices.Transaction transaction = Active.Database.TransactionManager.StartTransaction())
            {

                foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId id in CivilApplication.ActiveDocument.GetAlignmentIds())
                {
                    Autodesk.Civil.DatabaseServices.Alignment alignment = (Autodesk.Civil.DatabaseServices.Alignment)transaction.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);
                    string name = alignment.Name;
                    APP.PeltelinSigns.PeltelinSigns.CbAlignmentCollection.Add(name); //add the alignment name
                }
            }

              
        }

    }
}
