/*
 * Provides two commands that add picked sign labels to, or remove them from, the drawing group
 * named after the label's sign assembly. Each command saves AUTOSNAP, turns it off, and then calls
 * its worker in a loop, so the user can keep picking labels until they cancel. Each worker returns
 * true to keep prompting, including after a rejected pick, and returns false on cancel or an
 * exception, which ends the loop. Group membership is detected through the entity's persistent
 * reactors, because a group registers itself as a persistent reactor on each of its members.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace APP.PeltelinSigns
{
    public static class GroupLabel
    {
        [CommandMethod("FDOTGROUPLABEL", CommandFlags.UsePickSet)]
        public static void GroupLabelCommand()
        {
            // The current value is read before the try block so that the finally block can always
            // restore it, whether the loop ends normally or through an exception.
            int autoSnapMode = int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("AUTOSNAP").ToString());

            try
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", 0);

                // The loop body is empty on purpose. All the work happens in GroupLabelAdd, and
                // the loop only ends when that method returns false.
                while (GroupLabelAdd())
                {
                    //doing nothing with the loop
                    //do not remove
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("GroupLabel - GroupLabelCommand: " + ex.Message);
            }
            finally
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", autoSnapMode);
            }
        }


        [CommandMethod("FDOTUNGROUPLABEL", CommandFlags.UsePickSet)]
        public static void UnGroupLabelCommand()
        {
            int autoSnapMode = int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("AUTOSNAP").ToString());

            try
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", 0);

                // This works like the add loop: it repeats GroupLabelRemove until that method
                // returns false because the user cancelled or an error occurred.
                while (GroupLabelRemove())
                {
                    //doing nothing with the loop
                    //do not remove
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("GroupLabel - UnGroupLabelCommand: " + ex.Message);
            }
            finally
            {

                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", autoSnapMode);
            }
        }

        /// <summary>
        /// Validates one picked label and appends it to the group whose dictionary key equals the
        /// assembly name of the label's sign. The assembly name is read from the sign's Panel
        /// xrecord if it has one, and otherwise from its Post xrecord.
        /// </summary>
        public static bool GroupLabelAdd()
        {
            try
            {
                using (Transaction Tx = Active.Database.TransactionManager.StartTransaction())
                {

                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();


                    // Clearing the pickfirst set means GetEntity always asks for a fresh pick and
                    // does not consume a selection made earlier.
                    Active.Editor.SetImpliedSelection(new ObjectId[0]);

                    PromptEntityResult per = Active.Editor.GetEntity("\nSelect label:");

                    // A cancel or any other non-OK status is the only normal way for this method
                    // to end the command loop.
                    if (per.Status != PromptStatus.OK) { return false; }

                    // Rejected picks return true, so the user is prompted again instead of leaving
                    // the command.
                    if (!PeltelinSigns.ContainsXrecord(per.ObjectId, "Sign"))
                    { PeltelinSigns.DisplayMessage("Not a valid PELTELIN label.", false); return true; }

                    ObjectId signId = PeltelinSigns.GetLabelSign(per.ObjectId);

                    string assemblyName = string.Empty;

                    if (PeltelinSigns.ContainsXrecord(signId, "Panel")) { assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(signId); }

                    else if (PeltelinSigns.ContainsXrecord(signId, "Post")) { assemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(signId); }

                    else { PeltelinSigns.DisplayMessage("Assembly not found.", false); return true; }


                    // A label already belongs to some group if any group lists it, whichever group
                    // that is, so it is never placed in two groups.
                    if (InGroup(per.ObjectId)) { PeltelinSigns.DisplayMessage("Label already in group.", false); return true; }

                    // AddToGroup runs its own transaction and logs its own failures, so a label
                    // whose assembly has no group is rejected here and nothing is added.
                    DBDictionary groupDict = (DBDictionary)Tx.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);
                    if (!groupDict.Contains(assemblyName)) { PeltelinSigns.DisplayMessage("Assembly group not found.", false); return true; }

                    AddToGroup(per.ObjectId, assemblyName);


                    PeltelinSigns.DisplayMessage("Label added to group.", true);
                    // Tx is only read in this method, and the group change itself is committed
                    // inside AddToGroup.
                    Tx.Commit();
                }

                return true;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("GroupLabel - GroupLabelAdd: " + ex.Message);
            }

            return false;
        }


        /// <summary>
        /// Removes a picked label from the first group found among its persistent reactors. A label
        /// counts as valid only if its extension dictionary holds a "Sign" entry.
        /// </summary>
        public static bool GroupLabelRemove()
        {
            try
            {
                using (Transaction Tx = Active.Database.TransactionManager.StartTransaction())
                {

                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();


                    Active.Editor.SetImpliedSelection(new ObjectId[0]);


                    PromptEntityResult per = Active.Editor.GetEntity("\nSelect label:");

                    if (per.Status != PromptStatus.OK) { return false; }

                    Entity ent = (Entity)Tx.GetObject(per.ObjectId, OpenMode.ForRead);


                    ObjectId exID = ent.ExtensionDictionary;


                    // An entity with no extension dictionary cannot carry the Sign xrecord, so it
                    // is rejected before the dictionary is opened.
                    if (exID.IsNull) { PeltelinSigns.DisplayMessage("Not a valid PELTELIN label.", false); return true; }


                    DBDictionary extDict = (DBDictionary)Tx.GetObject(exID, OpenMode.ForRead);


                    if (!extDict.Contains("Sign")) { PeltelinSigns.DisplayMessage("Not a valid PELTELIN label.", false); return true; }


                    Xrecord xRec = (Xrecord)Tx.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead);


                    foreach (ObjectId o in ent.GetPersistentReactorIds())
                    {
                        // The reactor list can also contain non-group objects, so each entry is
                        // filtered by its DXF class name.
                        if (o.ObjectClass.DxfName == "GROUP")
                        {
                            Group grp = (Group)Tx.GetObject(o, OpenMode.ForWrite);
                            grp.Remove(ent.ObjectId);
                            PeltelinSigns.DisplayMessage("Label removed from group.", true);
                            // The commit happens before returning, so only this path persists a
                            // change. The "not in a group" path leaves the read-only transaction
                            // uncommitted.
                            Tx.Commit();
                            return true;
                        }
                    }


                    PeltelinSigns.DisplayMessage("Label not in a group.", false);
                }

                return true;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("GroupLabel - GroupLabelRemove: " + ex.Message);
            }

            return false;
        }


        /// <summary>
        /// Uses the same reactor test as GroupLabelRemove. If anything fails, it logs the error and
        /// reports false.
        /// </summary>
        private static bool InGroup(ObjectId entId)
        {
            try
            {
                using (Transaction Tx = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Entity ent = (Entity)Tx.GetObject(entId, OpenMode.ForRead);

                    foreach (ObjectId o in ent.GetPersistentReactorIds())
                    {
                        if (o.ObjectClass.DxfName == "GROUP") { Tx.Commit(); return true; }
                    }

                    Tx.Commit(); return false;
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("GroupLabel - InGroup: " + ex.Message);
            }

            return false;
        }


        private static void AddToGroup(ObjectId entId, string assemblyName)
        {
            try
            {
                // An open-close transaction is used here, so the group is opened and changed
                // independently of the caller's still-open transaction.
                using (Transaction Tx = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    DBDictionary groupDict = (DBDictionary)Tx.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);
                    // The caller has already checked that this key exists. The id obtained here is
                    // the Group object that Append extends.
                    ObjectId id = groupDict.GetAt(assemblyName);
                    Group grp = (Group)Tx.GetObject(id, OpenMode.ForWrite);
                    grp.Append(entId);

                    Tx.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("GroupLabel - AddToGroup: " + ex.Message);
            }
        }
    }
}
