/*
 * Opens a sheet set database through the AutoCAD sheet set manager COM components and collects its
 * named subsets. Load must run before GetSubsets. It replaces db and mgr, and leaves db null when
 * opening fails, in which case GetSubsets returns an empty list. GetSubsets locks the database
 * around a walk of the sheet set's top-level components, which ProcessEnumerator filters down to
 * subsets.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices.Core;

namespace TRNSport_AutoCAD.AutoCAD_TableDrawing
{
    class SSMWrapper
    {
        public ACSMCOMPONENTS24Lib.AcSmDatabase db = null;
        public ACSMCOMPONENTS24Lib.AcSmSheetSetMgr mgr = null;

        public SSMWrapper()
        {
            
        }

        /// <summary>
        /// Needs an active document, whose editor receives the error text when opening fails.
        /// </summary>
        public void Load( string db_path )
        {
            Editor editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            db = new ACSMCOMPONENTS24Lib.AcSmDatabase();
            if (mgr != null) mgr.Close(db);
            mgr = new ACSMCOMPONENTS24Lib.AcSmSheetSetMgr();

            try
            {
                db = ( ACSMCOMPONENTS24Lib.AcSmDatabase ) mgr.OpenDatabase(db_path, false);
            }
            catch(Exception e)
            {
                // Leaving db null makes GetSubsets return an empty list.
                editor.WriteMessage(e.ToString());
                db = null;
            }
        }

        public List<ACSMCOMPONENTS24Lib.AcSmSubset> GetSubsets()
        {
            List<ACSMCOMPONENTS24Lib.AcSmSubset> subsets = new List<ACSMCOMPONENTS24Lib.AcSmSubset>();

            if (db == null) return subsets;

            // The lock is held only while the sheet set is read; the true passed to UnlockDb is
            // the second argument of the release.
            db.LockDb(db);

            ACSMCOMPONENTS24Lib.AcSmSheetSet objSheetSet = db.GetSheetSet();
            
            ProcessEnumerator(objSheetSet.GetSheetEnumerator(), subsets); 

            db.UnlockDb(db, true);

            return subsets;
        }

        /// <summary>
        /// Walks a single level of components and does not descend into nested subsets. Only
        /// components whose type name is "AcSmSubset" and that have a non-empty name are added;
        /// other types are ignored. Cast or name errors are swallowed, so that component is just
        /// skipped.
        /// </summary>
        private void ProcessEnumerator(ACSMCOMPONENTS24Lib.IAcSmEnumComponent iter, List<ACSMCOMPONENTS24Lib.AcSmSubset> subsets)
        {
            ACSMCOMPONENTS24Lib.IAcSmComponent component = iter.Next();

            while (component != null)
            {

                string compType = component.GetTypeName();

                switch (compType)
                {
                    case "AcSmSubset":
                        try
                        {
                            ACSMCOMPONENTS24Lib.AcSmSubset subset = (ACSMCOMPONENTS24Lib.AcSmSubset)component;

                            string subset_name = subset.GetName();

                            if(!string.IsNullOrEmpty(subset_name))
                            {
                                subsets.Add(subset);
                            }
                        }
                        catch
                        {
                            
                        }
                        break;
                }

                component = iter.Next();
            }
        }
    }
}
