/*
 * Moves sign labels into and out of AutoCAD groups through two drawing commands. Each command
 * turns AUTOSNAP off and calls its helper repeatedly. A helper returns true after handling one
 * pick, even a rejected one, and false when the user cancels or an exception is logged, which ends
 * the loop; finally restores the saved AUTOSNAP value. Adding finds the label's sign through its
 * Sign record, reads the assembly name from the sign's Panel or Post record, and appends the label
 * to the existing group of that name. Removing detaches the label from the first group found among
 * its reactors.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Common;

using App = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.AutoCAD.Runtime;

namespace BelneVel
{
    public static class GroupLabel
    {
        [CommandMethod("FDOTGROUPLABEL", CommandFlags.UsePickSet)]
        public static void GroupLabelCommand()
        {
            // The value is read before the try so finally always has something to restore; if
            // reading fails, the command throws before AUTOSNAP is changed.
            int autoSnap = int.Parse(App.GetSystemVariable("AUTOSNAP").ToString());
            try
            {
                App.SetSystemVariable("AUTOSNAP", 0);
                while (GroupLabelAdd()) ;
            }
            catch (Exception ex) { LogUtility.Log("GroupLabel - GroupLabelCommand: " + ex.Message); }
            finally { App.SetSystemVariable("AUTOSNAP", autoSnap); }
        }

        [CommandMethod("FDOTUNGROUPLABEL", CommandFlags.UsePickSet)]
        public static void UnGroupLabelCommand()
        {
            int autoSnap = int.Parse(App.GetSystemVariable("AUTOSNAP").ToString());

            try
            {
                App.SetSystemVariable("AUTOSNAP", 0);
                while (GroupLabelRemove()) ;
            }
            catch (Exception ex) { LogUtility.Log("GroupLabel - UnGroupLabelCommand: " + ex.Message); }
            finally { App.SetSystemVariable("AUTOSNAP", autoSnap); }
        }

        /// <summary>
        /// Handles one pick. A label is accepted only if it carries a Sign record, its sign carries
        /// a Panel or Post record, it belongs to no group, and a group named after the assembly
        /// already exists. Each failed check shows a message and returns true so the next pick is
        /// prompted. Early returns skip Commit, which only discards reads.
        /// </summary>
        public static bool GroupLabelAdd()
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // set focus and clear impliedSelection
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                    // Emptying the implied selection drops any highlighted pick set before the
                    // user is asked for a label.
                    Active.Editor.SetImpliedSelection(new ObjectId[0]);

                    // get entity and return false if not selected
                    PromptEntityResult result = Active.Editor.GetEntity("\nSelect label:");
                    if (result.Status != PromptStatus.OK)
                        return false;

                    // check the label carries sign data
                    if (!PeltelinSigns.ContainsXrecord(result.ObjectId, "Sign"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid PELTELIN label.", false);
                        return true;
                    }

                    // get the Sign from the label;
                    ObjectId signId = PeltelinSigns.GetLabelSign(result.ObjectId);

                    // get the assembly name from the sign
                    string assemblyName = string.Empty;
                    // Panel is checked first, so a sign holding both records is grouped by its
                    // panel assembly name.
                    if (PeltelinSigns.ContainsXrecord(signId, "Panel"))
                        assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(signId);
                    else if (PeltelinSigns.ContainsXrecord(signId, "Post"))
                        assemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(signId);
                    else
                    {
                        PeltelinSigns.DisplayMessage("Assembly not found.", false);
                        return true;
                    }

                    // add the label to the proper group

                    if (InGroup(result.ObjectId))
                    {
                        PeltelinSigns.DisplayMessage("Label already in group.", false);
                        return true;
                    }

                    // A group named after the assembly must already exist. If it does not,
                    // the pick is rejected and nothing is added.
                    DBDictionary groupDict = (DBDictionary)tr.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);
                    if (!groupDict.Contains(assemblyName))
                    {
                        PeltelinSigns.DisplayMessage("Assembly group not found.", false);
                        return true;
                    }
                    // The Contains check above ensures GetAt in AddToGroup finds the group.
                    AddToGroup(result.ObjectId, assemblyName);
                    PeltelinSigns.DisplayMessage("Label added to group.", true);

                    tr.Commit();
                    return true;
                }
            }
            catch (Exception ex) { LogUtility.Log("GroupLabel - GroupLabelAdd: " + ex.Message); }
            // Reached only after an exception was logged; false stops the command loop.
            return false;
        }

        /// <summary>
        /// Validity is checked directly on the picked entity's extension dictionary, which must
        /// exist and contain a Sign entry.
        /// </summary>
        public static bool GroupLabelRemove()
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                {
                    // set focus and clear impliedSelection
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                    Active.Editor.SetImpliedSelection(new ObjectId[0]);
                    // get entity and return false if not selected
                    PromptEntityResult result = Active.Editor.GetEntity("\nSelect label:");
                    if (result.Status != PromptStatus.OK)
                        return false;

                    // check there is an extensionDictionary (in case user selected something else)
                    Entity ent = (Entity)trans.GetObject(result.ObjectId, OpenMode.ForRead);
                    ObjectId extDictId = ent.ExtensionDictionary;
                    if (extDictId.IsNull)
                    {
                        PeltelinSigns.DisplayMessage("Not a valid PELTELIN label.", false);
                        return true;
                    }

                    // check extensionDictionary owner if user selected a valid extension dictionary owner
                    DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);
                    if (!extDict.Contains("Sign"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid PELTELIN label.", false);
                        return true;
                    }

                    // get xRecord of label
                    Xrecord xRecord = (Xrecord)trans.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead);

                    // remove label from group
                    ObjectIdCollection groups = ent.GetPersistentReactorIds();
                    Group group = null;
                    foreach (ObjectId groupId in groups)
                    {
                        if (groupId.ObjectClass.DxfName != "GROUP")
                            continue;

                        // remove label from group
                        group = (Group)trans.GetObject(groupId, OpenMode.ForWrite);
                        group.Remove(ent.ObjectId);
                        PeltelinSigns.DisplayMessage("Label removed from group.", true);
                        trans.Commit();
                        return true;
                    }

                    // label didn't have a group if this code is hit
                    PeltelinSigns.DisplayMessage("Label not in a group.", false);
                    // No group reactor was found; nothing changed, so the transaction ends without
                    // commit.
                    return true;
                }
            }
            catch (Exception ex) { LogUtility.Log("GroupLabel - GroupLabelRemove: " + ex.Message); }
            return false;
        }

        /// <summary>
        /// Returns true if any persistent reactor of the entity is a group. An exception is logged
        /// and reported as false, which lets GroupLabelAdd go on to the group lookup.
        /// </summary>
        private static bool InGroup(ObjectId entId)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // get any group references
                    Entity ent = (Entity)tr.GetObject(entId, OpenMode.ForRead);
                    ObjectIdCollection reactors = ent.GetPersistentReactorIds();

                    foreach (ObjectId groupId in reactors)
                        if (groupId.ObjectClass.DxfName == "GROUP")
                        {
                            tr.Commit();
                            return true;
                        }
                    tr.Commit();
                    return false;
                }
            }
            catch (Exception ex) { LogUtility.Log("GroupLabel - InGroup: " + ex.Message); }
            return false;
        }

        /// <summary>
        /// Appends the entity to the named group in a separate open-close transaction. The group
        /// must already be in the group dictionary, which GroupLabelAdd checks beforehand. Failures
        /// are logged, not rethrown.
        /// </summary>
        private static void AddToGroup(ObjectId entId, string assemblyName)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // add 'entId' to appropriate group
                    DBDictionary groupDict = (DBDictionary)tr.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);
                    Group group = (Group)tr.GetObject(groupDict.GetAt(assemblyName), OpenMode.ForWrite);
                    group.Append(entId);
                    tr.Commit();
                }
            }
            catch (Exception ex) { LogUtility.Log("GroupLabel - AddToGroup: " + ex.Message); }
        }
    }
}
