/*
 * Watches AutoCAD's COPY command and, when it finishes, gives the copied sign pieces new assembly
 * names so they no longer share names with the objects they were copied from. The constructor
 * attaches handlers to the database and the active document. WillStart records each command's
 * global name, and ObjectAppended gathers the ids of objects appended while that name is COPY.
 * CommandEnded, which also runs on failure and cancel, sorts those ids into panel groups, posts,
 * connectors and labels. It renames panels and posts, re-points labels, erases connectors and
 * unmatched labels, re-adds connectors, turns assemblies to face their alignment, and then clears
 * all the static lists those handlers share.
 */
using Autodesk.AutoCAD.DatabaseServices;

using System;
using System.Collections.Generic;
using System.Linq;

namespace APP.PeltelinSigns
{
    /// <summary>
    /// All fields are static, so every instance and every handler reads and writes the same command
    /// name and id lists.
    /// </summary>
    class CopyEvent
    {
        // Holds the name of event which is being executed
        internal static string eventName = string.Empty;

        // holds the copied object Ids
        internal static List<ObjectId> copyIds = new List<ObjectId>();

        /// <summary>
        /// Per-command buckets that CommandEnded fills from copyIds; they are cleared in its
        /// finally block, so they are empty between commands.
        /// </summary>
        internal static List<ObjectId> panelIds = new List<ObjectId>();
        internal static List<ObjectId> postIds = new List<ObjectId>();
        internal static List<ObjectId> connectorIds = new List<ObjectId>();
        internal static List<ObjectId> labelIds = new List<ObjectId>();

        /// <summary>
        /// Subscribes the handlers of this instance; any exception is logged and the rest of the
        /// subscriptions in the block are skipped.
        /// </summary>
        internal CopyEvent()
        {
            try
            {
                // Removing ObjectAppended before adding it keeps this instance's handler from
                // being attached twice; the DoNothing add and remove around it cancel each other
                // out.
                Active.Database.ObjectAppended += new ObjectEventHandler(PeltelinSigns.DoNothing);
                Active.Database.ObjectAppended -= new ObjectEventHandler(ObjectAppended);
                Active.Database.ObjectAppended += new ObjectEventHandler(ObjectAppended);
                Active.Database.ObjectAppended -= new ObjectEventHandler(PeltelinSigns.DoNothing);

                Active.Document.CommandWillStart += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);
                Active.Document.CommandWillStart -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(WillStart);
                Active.Document.CommandWillStart += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(WillStart);
                Active.Document.CommandWillStart -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);

                Active.Document.CommandEnded += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);
                Active.Document.CommandEnded -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(CommandEnded);
                Active.Document.CommandEnded += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(CommandEnded);
                Active.Document.CommandEnded -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);

                Active.Document.CommandFailed += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);
                // Failed and cancelled commands go to the same CommandEnded handler, so objects
                // appended by a COPY that did not complete normally are still processed.
                Active.Document.CommandFailed -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(CommandEnded);
                Active.Document.CommandFailed += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(CommandEnded);
                Active.Document.CommandFailed -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);

                Active.Document.CommandCancelled += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);
                Active.Document.CommandCancelled -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(CommandEnded);
                Active.Document.CommandCancelled += new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(CommandEnded);
                Active.Document.CommandCancelled -= new Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(PeltelinSigns.DoNothing);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("CopyEvents - CopyEvent: " + ex.Message);
            }
        }
        /// <summary>
        /// Runs for every command, so any command that starts overwrites eventName, and the other
        /// handlers act only while it is COPY.
        /// </summary>
        internal void WillStart(object sender, Autodesk.AutoCAD.ApplicationServices.CommandEventArgs e)
        {
            // Record current command
            eventName = e.GlobalCommandName;
        }
        /// <summary>
        /// Post-processing for a COPY; the outer transaction is committed only if every step before
        /// it completes without throwing.
        /// </summary>
        internal void CommandEnded(object sender, Autodesk.AutoCAD.ApplicationServices.CommandEventArgs e)
        {
            try
            {
                // Any command other than COPY ends here; the finally block still runs and empties
                // the lists.
                if (eventName != "COPY")
                    return;
                // Reset first, so that objects appended later in this handler, such as re-added
                // connectors, are not gathered as copies.
                eventName = string.Empty;

                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // asmNames maps a source assembly name to the new panel names made from it, in
                    // order of creation; asmIds maps each new name to its panel blocks, for the
                    // rotation step.
                    Dictionary<string, List<string>> asmNames = new Dictionary<string, List<string>>();
                    Dictionary<string, List<ObjectId>> asmIds = new Dictionary<string, List<ObjectId>>();

                    // copyIds holds every appended object. Groups are expanded into panel groups,
                    // posts and labels are kept only when they carry the matching Xrecord, and
                    // a LINE is taken as a connector only when it carries a Connector Xrecord.
                    foreach (ObjectId id in copyIds)
                    {
                        if (id.ObjectClass.DxfName == "GROUP")
                        {
                            // A copied group is kept only when one of its panel blocks still
                            // carries an assembly name that differs from the group's name.
                            AddGroupIds(panelIds, id);
                        }
                        else if (id.ObjectClass.DxfName == "INSERT")
                        {
                            if (PeltelinSigns.ContainsXrecord(id, "Post"))
                            {
                                postIds.Add(id);
                            }
                        }
                        else if (id.ObjectClass.DxfName == "LINE")
                        {
                            if (PeltelinSigns.ContainsXrecord(id, "Connector"))
                            {
                                connectorIds.Add(id);
                            }
                        }
                        else if (id.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                        {
                            if (PeltelinSigns.ContainsXrecord(id, "Sign") == true)
                            {
                                labelIds.Add(id);
                            }
                        }
                    }

                    // AddGroupIds can add the same group once per mismatching panel, so the lists
                    // are made distinct before any processing.
                    panelIds = panelIds.Distinct().ToList();
                    postIds = postIds.Distinct().ToList();
                    connectorIds = connectorIds.Distinct().ToList();
                    labelIds = labelIds.Distinct().ToList();

                    // Objects appended during the command may have been erased before it ended, so
                    // only live ids go on.
                    panelIds.RemoveAll(x => x.IsNull || !x.IsValid || x.IsErased || x.IsEffectivelyErased);
                    postIds.RemoveAll(x => x.IsNull || !x.IsValid || x.IsErased || x.IsEffectivelyErased);
                    connectorIds.RemoveAll(x => x.IsNull || !x.IsValid || x.IsErased || x.IsEffectivelyErased);
                    labelIds.RemoveAll(x => x.IsNull || !x.IsValid || x.IsErased || x.IsEffectivelyErased);

                    List<ObjectId> blockIds = new List<ObjectId>();
                    Dictionary<string, string> connectorAssemblies = new Dictionary<string, string>();

                    // Every connector is erased here. The assembly it belonged to is remembered
                    // with its layer, so it can be re-added for the renamed post later.
                    foreach (ObjectId id in connectorIds)
                    {
                        AddConnectorAssemblyName(ref connectorAssemblies, id);
                    }

                    foreach (ObjectId id in panelIds)
                    {
                        // newGrpName is created on the first renamed panel and reused for the rest
                        // of the group. grpAssemblyName ends up as the source name read from the
                        // last panel checked.
                        string grpName = GetGroupName(id);
                        List<ObjectId> entIds = GetGroupEntities(id);
                        string newGrpName = String.Empty;
                        string grpAssemblyName = String.Empty;
                        foreach (ObjectId entId in entIds)
                        {
                            // Runs before label matching, so entId already carries the new name.
                            // The label's sign still carries the source name, which is why the
                            // comparison uses grpAssemblyName.
                            UpdatePanelGrpName(entId, ref newGrpName, grpName, ref grpAssemblyName);

                            if (PeltelinSigns.ContainsXrecord(entId, "Panel"))
                            {
                                string position = PeltelinSigns.GetPanelPositionXrecord(entId);
                                ObjectId matchingLabel = ObjectId.Null;

                                // A label matches when its sign is a panel from the same source
                                // assembly at the same position. For example, a label on the
                                // source panel of assembly A at position 2 is re-pointed to the
                                // copy at position 2.
                                foreach (ObjectId labelId in labelIds)
                                {
                                    ObjectId signId = PeltelinSigns.GetLabelSign(labelId);
                                    if (PeltelinSigns.ContainsXrecord(signId, "Panel"))
                                    {
                                        string signAssemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(signId);
                                        if (signAssemblyName != grpAssemblyName)
                                        {
                                            continue;
                                        }
                                        string signPosition = PeltelinSigns.GetPanelPositionXrecord(signId);
                                        if (signPosition != position)
                                        {
                                            continue;
                                        }
                                        else
                                        {
                                            SetLabelSignXrecord(labelId, entId);
                                            matchingLabel = labelId;
                                            break;
                                        }
                                    }
                                }

                                // A matched label is taken off the list, so it can be re-pointed
                                // only once, and so it is not erased later as an orphan.
                                if (matchingLabel.IsNull == false && labelIds.Contains(matchingLabel))
                                {
                                    labelIds.Remove(matchingLabel);
                                }

                                // Panels are grouped under their new name so the whole assembly
                                // can be rotated about a single center.
                                if (asmIds.ContainsKey(newGrpName))
                                {
                                    asmIds[newGrpName].Add(entId);
                                }
                                else
                                {
                                    List<ObjectId> newBlockId = new List<ObjectId>();
                                    newBlockId.Add(entId);
                                    asmIds.Add(newGrpName, newBlockId);
                                }
                            }
                        }

                        // Groups in which no panel was renamed keep their name and add nothing to
                        // asmNames.
                        if (String.IsNullOrWhiteSpace(newGrpName) == false)
                        {
                            SetGroupName(id, newGrpName);
                            blockIds.Add(id);

                            if (asmNames.ContainsKey(grpAssemblyName))
                            {
                                asmNames[grpAssemblyName].Add(newGrpName);
                            }
                            else
                            {
                                List<string> newGrpName1 = new List<string>();
                                newGrpName1.Add(newGrpName);
                                asmNames.Add(grpAssemblyName, newGrpName1);
                            }
                        }
                    }

                    foreach (ObjectId id in postIds)
                    {
                        bool addConnector = false;
                        string postAssemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(id);
                        string newGrpName = string.Empty;

                        // A post takes the first unused new panel name of its source assembly, so
                        // a copied post and a copied panel share a name. If there is none, the
                        // post gets its own next name.
                        UpdatePostGrpName(id, connectorAssemblies, asmNames, ref newGrpName, ref addConnector);
                        ObjectId matchingLabel = ObjectId.Null;

                        // Post labels match on assembly name alone; there is no position check as
                        // there is for panels.
                        foreach (ObjectId labelId in labelIds)
                        {
                            ObjectId signId = PeltelinSigns.GetLabelSign(labelId);
                            if (PeltelinSigns.ContainsXrecord(signId, "Post"))
                            {
                                string signAssemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(signId);
                                if (signAssemblyName != postAssemblyName)
                                {
                                    continue;
                                }
                                else
                                {
                                    SetLabelSignXrecord(labelId, id);
                                    matchingLabel = labelId;
                                    break;
                                }
                            }
                        }

                        if (matchingLabel.IsNull == false && labelIds.Contains(matchingLabel))
                        {
                            labelIds.Remove(matchingLabel);
                        }

                        // A connector is re-added only when the post was paired with a renamed
                        // panel and its source assembly had a connector among the copied objects.
                        if (addConnector)
                        {
                            Connector.AddConnector(newGrpName);
                        }
                    }

                    // Labels still on the list did not match any copied panel or post, and are
                    // erased.
                    foreach (ObjectId id in labelIds)
                    {
                        PeltelinSigns.RemoveEnt(id);
                    }

                    // Each new assembly is turned using the Alignment Xrecord of its first panel.
                    // The first value is read as a hexadecimal handle string.
                    foreach (KeyValuePair<string, List<ObjectId>> kvp in asmIds)
                    {
                        if (PeltelinSigns.ContainsXrecord(kvp.Value[0], "Alignment"))
                        {
                            TypedValue[] alignment = PeltelinSigns.GetXrecordValues(kvp.Value[0], "Alignment");
                            // A value that is not valid hexadecimal throws here. The outer catch
                            // then logs it, the rest is skipped, and the outer transaction is
                            // disposed without Commit.
                            Handle handle = new Handle(Convert.ToInt64(alignment[0].Value.ToString(), 16));
                            ObjectId alignId = ObjectId.Null;
                            Active.Database.TryGetObjectId(handle, out alignId);
                            if (alignId.IsNull == false && alignId.IsValid && alignId.IsErased == false && alignId.IsEffectivelyErased == false)
                            {
                                Autodesk.AutoCAD.Geometry.Point3d pt = PeltelinSigns.GetCenterPoint(kvp.Value);
                                double stationBearing = PeltelinSigns.GetAlignAngle(alignId, true, pt);
                                double blockAngle = PlacementGuide.GetBlockAngle(kvp.Value[0]);
                                // The rotation is the alignment bearing minus the block's current
                                // angle. For example, a bearing of 1.2 and a block angle of 0.5
                                // give a turn of 0.7 about the assembly's center point.
                                PeltelinSigns.RotateBlocks(kvp.Value, pt, stationBearing - blockAngle);
                            }
                        }
                    }

                    // Posts are turned one by one about their own center, with false passed
                    // instead of true to GetAlignAngle.
                    foreach (ObjectId id in postIds)
                    {
                        if (PeltelinSigns.ContainsXrecord(id, "Alignment"))
                        {
                            TypedValue[] alignment = PeltelinSigns.GetXrecordValues(id, "Alignment");
                            Handle handle = new Handle(Convert.ToInt64(alignment[0].Value.ToString(), 16));
                            ObjectId alignId = ObjectId.Null;
                            Active.Database.TryGetObjectId(handle, out alignId);
                            if (alignId.IsNull == false && alignId.IsValid && alignId.IsErased == false && alignId.IsEffectivelyErased == false)
                            {
                                Autodesk.AutoCAD.Geometry.Point3d pt = PeltelinSigns.GetCenterPoint(id);
                                double stationBearing = PeltelinSigns.GetAlignAngle(alignId, false, pt);
                                double blockAngle = PlacementGuide.GetBlockAngle(id);
                                PeltelinSigns.RotateBlocks(id, pt, stationBearing - blockAngle);
                            }
                        }
                    }

                    tr.Commit();
                    // Regen redraws the view after the renamed and rotated objects are committed.
                    Active.Editor.Regen();
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("CopyEvents - CommandEnded: " + ex.Message);
            }
            finally
            {
                // Runs whether or not processing succeeded, so a later COPY never sees ids from an
                // earlier one.
                panelIds.Clear();
                postIds.Clear();
                connectorIds.Clear();
                labelIds.Clear();
                copyIds.Clear();
            }
        }
        internal void ObjectAppended(object o, ObjectEventArgs e)
        {
            // records IDs of the entities which are being copied
            try
            {
                // Objects that an undo puts back are not new copies, so they are ignored.
                if (e.DBObject.IsUndoing)
                    return;

                if (eventName != "COPY")
                {
                    return;
                }

                // Only the id is stored; each object is sorted by class once the command ends.
                copyIds.Add(e.DBObject.ObjectId);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("CopyEvents - ObjectAppended: " + ex.Message);
            }
        }
        /// <summary>
        /// Opens the group read-only and looks only at block references that carry a Panel Xrecord.
        /// It appends the group id to the shared panelIds list once for each such panel whose
        /// assembly name differs from the group's name.
        /// </summary>
        internal static void AddGroupIds(List<ObjectId> blockIds, ObjectId groupId)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Group grp = (Group)tr.GetObject(groupId, OpenMode.ForRead);

                    foreach (ObjectId id in grp.GetAllEntityIds())
                    {
                        if (id.ObjectClass.DxfName != "INSERT")
                        {
                            continue;
                        }
                        if (PeltelinSigns.ContainsXrecord(id, "Panel"))
                        {
                            string assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(id);
                            if (assemblyName == grp.Name)
                            {
                                continue;
                            }
                            else
                            {
                                panelIds.Add(groupId);
                            }
                        }
                    }

                    tr.Commit();
                }

            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("CopyEvents - AddGroupIds: " + ex.Message);
            }
        }
        /// <summary>
        /// Opens the connector line for write. When the first Connector Xrecord value is blank, the
        /// second is read as the hexadecimal handle of a post, and that post's assembly name is
        /// mapped to the connector's layer.
        /// </summary>
        private static void AddConnectorAssemblyName(ref Dictionary<string, string> connectorAssemblies, ObjectId connectorId)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // Get connector entity
                    Line connector = (Line)tr.GetObject(connectorId, OpenMode.ForWrite);

                    // Retrieve Extension Dictionary of the Connector
                    ObjectId extDictID = connector.ExtensionDictionary;
                    if (extDictID.IsNull == false)
                    {
                        DBDictionary exDict = (DBDictionary)tr.GetObject(extDictID, OpenMode.ForWrite);

                        if (exDict.Contains("Connector"))
                        {
                            Xrecord conx = (Xrecord)tr.GetObject(exDict.GetAt("Connector"), OpenMode.ForRead);
                            TypedValue[] cVal = conx.Data.AsArray();

                            if (String.IsNullOrWhiteSpace(cVal[0].Value.ToString()))
                            {
                                Handle handle = new Handle(Convert.ToInt64(cVal[1].Value.ToString(), 16));
                                ObjectId postId1 = ObjectId.Null;
                                Active.Database.TryGetObjectId(handle, out postId1);

                                string assemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(postId1);
                                // When several connectors belong to one assembly, the layer of the
                                // first one stays in the map.
                                if (connectorAssemblies.ContainsKey(assemblyName) == false)
                                {
                                    connectorAssemblies.Add(assemblyName, connector.Layer);
                                }
                            }
                        }
                    }

                    // The erase happens whatever the Xrecord holds, so every connector that opens
                    // without error is removed here.
                    connector.Erase();

                    tr.Commit();
                }

            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("CopyEvents - AddConnectorAssemblyName: " + ex.Message);
            }
        }
        /// <summary>
        /// Renames one panel block. It does nothing for entities that are not block references, for
        /// blocks without a Panel Xrecord, or for panels already named after their group.
        /// </summary>
        private static void UpdatePanelGrpName(ObjectId blockId, ref string newGrpName, string oldGrpName, ref string oldAssemblyName)
        {
            try
            {
                if (blockId.ObjectClass.DxfName != "INSERT")
                {
                    return;
                }
                if (PeltelinSigns.ContainsXrecord(blockId, "Panel") == false)
                {
                    return;
                }
                // Set before the early return below, so the caller learns the source name even
                // when the panel is left unchanged.
                oldAssemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(blockId);
                if (oldAssemblyName == oldGrpName)
                {
                    return;
                }
                // A name is made only once per group: the caller passes the same newGrpName for
                // every entity, so all panels in the group share it.
                if (String.IsNullOrWhiteSpace(newGrpName))
                {
                    newGrpName = PeltelinSigns.GetNextAssemblyName(oldAssemblyName);
                }

                PeltelinSigns.SetPanelAssemblyNameXrecord(blockId, newGrpName);
                if (PeltelinSigns.ContainsXrecord(blockId, "PostCombined") == true)
                {
                    PeltelinSigns.SetPostCombinedAssemblyNameXrecord(blockId, newGrpName);
                }
                // The copy's Connector Xrecord is dropped; connectors are rebuilt from
                // connectorAssemblies instead.
                PeltelinSigns.RemoveXrecord(blockId, "Connector");
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("CopyEvents - UpdatePanelGrpName: " + ex.Message);
            }
        }
        /// <summary>
        /// Gives a post its new name. If the post has no Post Xrecord, it returns before newGrpName
        /// or addConnector are touched.
        /// </summary>
        private static void UpdatePostGrpName(ObjectId postId, Dictionary<string, string> connectorAssemblies, Dictionary<string, List<string>> asmNames, ref string newGrpName, ref bool addConnector)
        {
            try
            {
                if (PeltelinSigns.ContainsXrecord(postId, "Post") == false)
                {
                    return;
                }
                string curAssemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(postId);
                // Reset before any pairing, so a post that gets a fresh name never asks for a
                // connector.
                addConnector = false;

                // The post takes names from the front of its assembly's list. For example, with A
                // mapped to N1 and N2, the first post of A gets N1, the second gets N2 and removes
                // the key, and a third asks GetNextAssemblyName for a fresh name.
                if (asmNames.ContainsKey(curAssemblyName))
                {
                    List<string> panelNames = asmNames[curAssemblyName];
                    newGrpName = panelNames.First();
                    panelNames.Remove(newGrpName);
                    if (panelNames.Count == 0)
                    {
                        asmNames.Remove(curAssemblyName);
                    }
                    else
                    {
                        asmNames[curAssemblyName] = panelNames;
                    }

                    if (connectorAssemblies.ContainsKey(curAssemblyName))
                    {
                        addConnector = true;
                    }
                }
                else
                {
                    newGrpName = PeltelinSigns.GetNextAssemblyName(curAssemblyName);
                }

                // The new name goes into the first value of the Post Xrecord, and the copied
                // Connector Xrecord is removed, just as it is for panels.
                SetPostAssemblyNameXrecord(postId, newGrpName);
                PeltelinSigns.RemoveXrecord(postId, "Connector");
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("CopyEvents - UpdatePostGrpName: " + ex.Message);
            }
        }
        /// <summary>
        /// Returns the group's name, or an empty string if the group cannot be opened.
        /// </summary>
        internal static string GetGroupName(ObjectId id)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    string name = ((Group)tr.GetObject(id, OpenMode.ForRead)).Name;
                    tr.Commit();
                    return name;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("Commons - GetGroupName: " + ex.Message);
            }
            return string.Empty;
        }
        /// <summary>
        /// Returns the entity ids of the group, or null if the group cannot be opened.
        /// </summary>
        internal static List<ObjectId> GetGroupEntities(ObjectId id)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> ids = ((Group)tr.GetObject(id, OpenMode.ForRead)).GetAllEntityIds().ToList();
                    tr.Commit();
                    return ids;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("Commons - GetGroupEntities: " + ex.Message);
            }
            return null;
        }
        /// <summary>
        /// Writes the same string to both the group's name and its description; any error is logged
        /// and the group is left as it was.
        /// </summary>
        internal static void SetGroupName(ObjectId id, string name)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Group group = (Group)tr.GetObject(id, OpenMode.ForWrite);

                    group.Name = name;
                    group.Description = name;

                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("Commons - SetGroupName: " + ex.Message);
            }
        }
        /// <summary>
        /// Reads the Post Xrecord values, replaces the first one with the assembly name as text,
        /// and writes the array back under the same key with AddXrecord. An empty array throws, and
        /// the error is logged.
        /// </summary>
        internal static void SetPostAssemblyNameXrecord(ObjectId id, string assemblyName)
        {
            try
            {
                TypedValue[] postData = PeltelinSigns.GetXrecordValues(id, "Post");
                postData[0] = new TypedValue((int)DxfCode.Text, assemblyName);
                PeltelinSigns.AddXrecord(id, "Post", postData);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("Commons - SetPostAssemblyNameXrecord: " + ex.Message);
            }
        }
        /// <summary>
        /// Points a label at a different sign by replacing the first Sign Xrecord value with the
        /// sign's handle. The other values are written back unchanged.
        /// </summary>
        internal static void SetLabelSignXrecord(ObjectId labelId, ObjectId signId)
        {
            try
            {
                TypedValue[] labelData = PeltelinSigns.GetXrecordValues(labelId, "Sign");
                Handle signHandle = PeltelinSigns.GetHandle(signId);
                labelData[0] = new TypedValue((int)DxfCode.Handle, signHandle);
                PeltelinSigns.AddXrecord(labelId, "Sign", labelData);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("Commons - SetLabelSignXrecord: " + ex.Message);
            }
        }
    }
}
