/*
 * Adds a "PELTELIN Signs" submenu to the AutoCAD right-click menu for block references, lines and
 * Civil labels. Each time the menu pops up, the pickfirst selection is scanned in an open-close
 * transaction. Sign panels, posts, connector lines and note labels are resolved to assembly names
 * through their xrecords. Items are offered only when the whole selection resolves to exactly one
 * distinct assembly name. The popup leaves that name, a panel/post flag and the collected ids in
 * static fields, which the click handlers read later, so every click acts on the most recent
 * popup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.Windows;

namespace BelneVel.Forms
{
    internal static class PeltelinSignsContextMenu
    {
        /// <summary>
        /// Check if should add context menu and do it if applicable
        /// </summary>
        public static void AddContextMenu()
        {
            // Three extension objects are created, one per object class, and all share one Popup
            // handler. The handler rebuilds their items from the current selection.
            try
            {
                ContextMenuExtension cmeBlock = new Autodesk.AutoCAD.Windows.ContextMenuExtension();
                cmeBlock.Title = "PELTELIN Signs";
                cmeBlock.Popup += new EventHandler(ContextMenu_Popup);
                ContextMenuExtension cmeLine = new Autodesk.AutoCAD.Windows.ContextMenuExtension();
                cmeLine.Title = "PELTELIN Signs";
                cmeLine.Popup += new EventHandler(ContextMenu_Popup);
                ContextMenuExtension cmeLabel = new Autodesk.AutoCAD.Windows.ContextMenuExtension();
                cmeLabel.Title = "PELTELIN Signs";
                cmeLabel.Popup += new EventHandler(ContextMenu_Popup);

                // Registration is per RX class, so the submenu appears only when the right-clicked
                // object is a block reference, a line or a Civil label.
                Application.AddObjectContextMenuExtension(Autodesk.AutoCAD.Runtime.RXObject.GetClass(typeof(Autodesk.AutoCAD.DatabaseServices.BlockReference)), cmeBlock);
                Application.AddObjectContextMenuExtension(Autodesk.AutoCAD.Runtime.RXObject.GetClass(typeof(Autodesk.AutoCAD.DatabaseServices.Line)), cmeLine);
                Application.AddObjectContextMenuExtension(Autodesk.AutoCAD.Runtime.RXObject.GetClass(typeof(Autodesk.Civil.DatabaseServices.Label)), cmeLabel);
            }
            catch (System.Exception exc)
            {
                // Only the exception message is logged; if registration fails, the menu is simply
                // not added.
                Common.LogUtility.Log("ContextMenuExt - AddContextMenu: " + exc.Message);
            }
        }

        /// <summary>
        /// Shared state between ContextMenu_Popup and the click handlers. The id lists and
        /// assemblyName are reset at each popup, but isPanel keeps its last value until a panel or
        /// post selection sets it again.
        /// </summary>
        static bool isPanel = true;
        static string assemblyName = string.Empty;
        static List<ObjectId> panelIds;
        static List<ObjectId> postIds;
        static List<ObjectId> labelIds;
        static List<ObjectId> lineIds;

        private static void ContextMenu_Popup(object sender, EventArgs e)
        {
            try
            {
                // Fresh lists on every popup keep ids from an earlier right-click out of the click
                // handlers.
                panelIds = new List<ObjectId>();
                postIds = new List<ObjectId>();
                labelIds = new List<ObjectId>();
                lineIds = new List<ObjectId>();
                assemblyName = string.Empty;

                var cme = sender as ContextMenuExtension;
                if (cme == null)
                    return;

                // The same extension object is reused for every popup, so its items are cleared
                // first; otherwise they would accumulate.
                cme.MenuItems.Clear();

                // SelectImplied returns the objects already selected when the menu opened. If
                // nothing is selected, the status is not OK and the submenu stays empty.
                PromptSelectionResult selResult = Active.Editor.SelectImplied();

                if (selResult.Status == PromptStatus.OK)
                {
                    SelectionSet selectionSet = selResult.Value as SelectionSet;
                    ObjectId[] explodeObjectArry = selectionSet.GetObjectIds();    //Array of ObjectIds of selected objects

                    var assemblyNamesPanel = new List<string>();
                    var assemblyNamesPost = new List<string>();
                    var assemblyNamesConnector = new List<string>();
                    var assemblyNamesLabel = new List<string>();

                    using (Active.Document.LockDocument())
                    {
                        using (Autodesk.AutoCAD.DatabaseServices.Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                        {
                            foreach (ObjectId objectId in explodeObjectArry)
                            {
                                // Blocks are classified by xrecord, with "Panel" checked before
                                // "Post", so a block carrying both counts as a panel. Names are
                                // stored once per kind, but every matching id is kept.
                                if (objectId.ObjectClass.DxfName == "INSERT")
                                {
                                    if (PeltelinSigns.ContainsXrecord(objectId, "Panel"))
                                    {
                                        string panelName = PeltelinSigns.GetPanelAssemblyNameXrecord(objectId);
                                        if (!assemblyNamesPanel.Contains(panelName))
                                            assemblyNamesPanel.Add(panelName);

                                        panelIds.Add(objectId);
                                    }
                                    else if (PeltelinSigns.ContainsXrecord(objectId, "Post"))
                                    {
                                        string postName = PeltelinSigns.GetPostAssemblyNameXrecord(objectId);
                                        if (!assemblyNamesPost.Contains(postName))
                                            assemblyNamesPost.Add(postName);

                                        postIds.Add(objectId);
                                    }
                                }
                                else if (objectId.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                                {
                                    // A note label is tied to its panel by the "Sign" xrecord,
                                    // whose first value holds the panel handle as a hex string;
                                    // for example "1A3F" parses to 6719.
                                    var note = (Autodesk.Civil.DatabaseServices.NoteLabel)tr.GetObject(objectId, OpenMode.ForRead);
                                    ObjectId extDictId = note.ExtensionDictionary;
                                    // Labels without an extension dictionary or a "Sign" entry are
                                    // skipped and add neither a name nor an id.
                                    if (extDictId == ObjectId.Null)
                                    {
                                        continue;
                                    }

                                    DBDictionary extDict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead);
                                    if (!extDict.Contains("Sign"))
                                    {
                                        continue;
                                    }
                                    Xrecord xRec = (Xrecord)tr.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead);
                                    TypedValue[] xRecValues = xRec.Data.AsArray();

                                    Handle anHandle = new Handle(Convert.ToInt64((xRecValues[0].Value).ToString(), 16));
                                    ObjectId panelId = ObjectId.Null;
                                    Active.Database.TryGetObjectId(anHandle, out panelId);
                                    // If the handle does not resolve to a live object, the label
                                    // is ignored, so a label whose panel was erased cannot bring
                                    // up the menu.
                                    if (panelId == ObjectId.Null || !panelId.IsValid || panelId.IsErased || panelId.IsEffectivelyErased)
                                    {
                                        continue;
                                    }

                                    string panelName = PeltelinSigns.GetPanelAssemblyNameXrecord(panelId);
                                    assemblyNamesLabel.Add(panelName);

                                    labelIds.Add(objectId);

                                }
                                else if (objectId.ObjectClass.DxfName == "LINE")
                                {
                                    // A line takes part only if it carries a "Connector" xrecord;
                                    // plain lines are skipped.
                                    Autodesk.AutoCAD.DatabaseServices.Line line = (Autodesk.AutoCAD.DatabaseServices.Line)tr.GetObject(objectId, OpenMode.ForRead);
                                    ObjectId extDictId = line.ExtensionDictionary;
                                    if (extDictId == ObjectId.Null)
                                    {
                                        continue;
                                    }

                                    DBDictionary extDict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead);
                                    if (!extDict.Contains("Connector"))
                                    {
                                        continue;
                                    }

                                    Xrecord xRec = (Xrecord)tr.GetObject(extDict.GetAt("Connector"), OpenMode.ForRead);
                                    TypedValue[] xRecValues = xRec.Data.AsArray();

                                    // The connector xrecord holds pairs of values. When value 0 is
                                    // blank, the handle in value 1 is used; otherwise, when value
                                    // 2 is blank, the handle in value 3 is used. If neither is
                                    // blank, slID stays Null and the line is skipped below.
                                    ObjectId slID = ObjectId.Null;
                                    if (String.IsNullOrWhiteSpace((xRecValues[0].Value).ToString()))
                                    {
                                        Handle anHandle = new Handle(Convert.ToInt64((xRecValues[1].Value).ToString(), 16));
                                        Active.Database.TryGetObjectId(anHandle, out slID);
                                    }
                                    else if (String.IsNullOrWhiteSpace((xRecValues[2].Value).ToString()))
                                    {
                                        Handle anHandle = new Handle(Convert.ToInt64((xRecValues[3].Value).ToString(), 16));
                                        Active.Database.TryGetObjectId(anHandle, out slID);
                                    }
                                    if (slID == ObjectId.Null || !slID.IsValid || slID.IsErased || slID.IsEffectivelyErased)
                                    {
                                        continue;
                                    }

                                    // The connected object counts as a panel if it has a "Panel"
                                    // xrecord; otherwise its post assembly name is read.
                                    string sName = string.Empty;
                                    if (PeltelinSigns.ContainsXrecord(slID, "Panel"))
                                        sName = PeltelinSigns.GetPanelAssemblyNameXrecord(slID);
                                    else
                                        sName = PeltelinSigns.GetPostAssemblyNameXrecord(slID);

                                    assemblyNamesConnector.Add(sName);

                                    lineIds.Add(objectId);
                                }
                            }
                            tr.Commit();
                        }
                    }

                    // Names from all four kinds are merged and made distinct. For example, two
                    // panels of assembly "A" plus a label of "A" give ["A"] and a menu is shown,
                    // while panel "A" with post "B" gives two names and no items.
                    var assemblyNames = new List<string>();
                    assemblyNames.AddRange(assemblyNamesPanel);
                    assemblyNames.AddRange(assemblyNamesPost);
                    assemblyNames.AddRange(assemblyNamesConnector);
                    assemblyNames.AddRange(assemblyNamesLabel);
                    assemblyNames = assemblyNames.Distinct().ToList();

                    // With zero names, or more than one, no items are added and the extension
                    // shows nothing.
                    if (assemblyNames.Count == 1)
                    {
                        // Panels, or a single post assembly name, get the full five-item menu
                        // including Connect and Label. isPanel records which kind was chosen so
                        // Label_Click can post the matching command.
                        if (assemblyNamesPanel.Count != 0 || assemblyNamesPost.Count == 1)
                        {
                            MenuItem parent = new MenuItem("PELTELIN Signs");
                            cme.MenuItems.Add(parent);

                            var content = new Autodesk.AutoCAD.Windows.MenuItem("Connect");
                            content.Click += new System.EventHandler(Connect_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("Edit");
                            content.Click += new System.EventHandler(Edit_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("Highlight");
                            content.Click += new System.EventHandler(Highlight_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("Label");
                            content.Click += new System.EventHandler(Label_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("View");
                            content.Click += new System.EventHandler(View_Click);
                            parent.MenuItems.Add(content);

                            assemblyName = assemblyNames[0];
                            if (assemblyNamesPanel.Count != 0)
                                isPanel = true;
                            else
                                isPanel = false;

                        }
                        else if (assemblyNamesConnector.Count != 0)
                        {
                            // Connector-only selections get Edit, Highlight and View. Connect and
                            // Label are not offered, and isPanel is left untouched.
                            MenuItem parent = new MenuItem("PELTELIN Signs");
                            cme.MenuItems.Add(parent);

                            var content = new Autodesk.AutoCAD.Windows.MenuItem("Edit");
                            content.Click += new System.EventHandler(Edit_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("Highlight");
                            content.Click += new System.EventHandler(Highlight_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("View");
                            content.Click += new System.EventHandler(View_Click);
                            parent.MenuItems.Add(content);

                            assemblyName = assemblyNames[0];
                        }
                        else if (assemblyNamesLabel.Count != 0)
                        {
                            // Label-only selections get the same three items as connectors.
                            MenuItem parent = new MenuItem("PELTELIN Signs");
                            cme.MenuItems.Add(parent);

                            var content = new Autodesk.AutoCAD.Windows.MenuItem("Edit");
                            content.Click += new System.EventHandler(Edit_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("Highlight");
                            content.Click += new System.EventHandler(Highlight_Click);
                            parent.MenuItems.Add(content);

                            content = new Autodesk.AutoCAD.Windows.MenuItem("View");
                            content.Click += new System.EventHandler(View_Click);
                            parent.MenuItems.Add(content);

                            assemblyName = assemblyNames[0];
                        }

                    }


                }
            }
            catch (System.Exception exc)
            {
                // Any failure during the scan leaves the menu with whatever items were added
                // before it, and only the message is logged.
                Common.LogUtility.Log("ContextMenuExt - ContextMenu_Popup: " + exc.Message);
            }

        }

        private static void Connect_Click(object sender, EventArgs e)
        {
            // Uses the assembly name stored by the last popup.
            Connector.AddConnector(assemblyName);
        }

        private static void Edit_Click(object sender, EventArgs e)
        {
            // The handler returns quietly if the stored name no longer matches a loaded assembly.
            // Otherwise it shows the palette, activates its first tab, selects the assembly and
            // then sets the mode to "Edit".
            try
            {
                // switch to PELTELIN signs palette
                if (!PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                    return;

                SignsApp.peltelinSigns.toolboxPS.Visible = true;
                SignsApp.peltelinSigns.toolboxPS.Activate(0); //default to the first 
                SignsApp.peltelinSigns.toolboxAssembly.SelectAssembly(assemblyName);

                PeltelinSigns.Mode = "Edit";
            }
            catch (System.Exception exc)
            {
                Common.LogUtility.Log("ContextMenuExt - Edit_Click: " + exc.Message);
            }

        }

        private static void View_Click(object sender, EventArgs e)
        {
            try
            {
                // switch to PELTELIN signs palette
                if (!PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                    return;

                // Same steps as Edit_Click, except that the assembly is selected before the
                // palette is shown and the mode is set to "View".
                SignsApp.peltelinSigns.toolboxAssembly.SelectAssembly(assemblyName);

                SignsApp.peltelinSigns.toolboxPS.Visible = true;
                SignsApp.peltelinSigns.toolboxPS.Activate(0); //default to the first 
                PeltelinSigns.Mode = "View";
            }
            catch (System.Exception exc)
            {
                Common.LogUtility.Log("ContextMenuExt - View_Click: " + exc.Message);
            }

        }

        private static void Label_Click(object sender, EventArgs e)
        {
            try
            {
                // For panels, a context object is set only when exactly one panel was selected;
                // several panels give ObjectId.Null. For posts, the first collected post id is
                // used.
                if (isPanel)
                {
                    if (panelIds.Count == 1)
                        PeltelinSigns.contextId = panelIds[0];
                    else
                        PeltelinSigns.contextId = ObjectId.Null;
                }
                else
                    PeltelinSigns.contextId = postIds[0];

                // The active placement command is cleared before the label command is posted. The
                // trailing newline submits the posted command as if it were typed and confirmed.
                PlacementGuide.ClearCommand();

                if (isPanel)
                    Active.AcadDocument.PostCommand("FDOTPANELLABEL" + "\n");
                else
                    Active.AcadDocument.PostCommand("FDOTPOSTLABEL" + "\n");
            }
            catch (System.Exception exc)
            {
                Common.LogUtility.Log("ContextMenuExt - Label_Click: " + exc.Message);
            }
        }

        private static void Highlight_Click(object sender, EventArgs e)
        {
            // Highlighting is delegated using the assembly name stored by the last popup.
            ZoomAndHighlight.ProcessHighlight(assemblyName);
        }
    }
}
