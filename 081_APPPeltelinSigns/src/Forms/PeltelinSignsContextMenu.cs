/*
 * Adds a "PELTELIN Signs" submenu to the right-click menu for block references, lines and Civil 3D
 * labels, and routes its clicks to the sign tools. When a menu opens, ContextMenu_Popup reads the
 * pickfirst selection and sorts each object into panel, post, label or connector line by its DXF
 * name and xrecords. It then resolves each of those objects to a sign assembly name. The submenu
 * is built only when the whole selection resolves to exactly one assembly. That name, the isPanel
 * flag and the id lists are kept in static fields, so each click handler acts on whatever the
 * latest popup found.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;
using Autodesk.Civil.DatabaseServices;
using SignsCommon;
using System.Collections.Generic;
using System.Linq;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Exception = System.Exception;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// Its static state is shared by all three registered menus, since each of them uses the same
    /// Popup handler.
    /// </summary>
    internal static class PeltelinSignsContextMenu
    {
        /// <summary>
        /// Ids of the selected objects by kind, rebuilt on every popup. Label_Click reads panelIds
        /// and postIds to choose which block the label command targets; lineIds and labelIds are
        /// only filled here.
        /// </summary>
        private static List<ObjectId> panelIds;
        private static List<ObjectId> postIds;
        private static List<ObjectId> labelIds;
        private static List<ObjectId> lineIds;

        /// <summary>
        /// Registers one extension per object class, each with the same title and each routed to
        /// ContextMenu_Popup, so the submenu can show for block references, lines and labels. If a
        /// step throws, the error is logged and the registrations after it are not made.
        /// </summary>
        public static void AddContextMenu()
        {
            try
            {
                ContextMenuExtension contextMenu2 = new ContextMenuExtension();
                contextMenu2.Title = "PELTELIN Signs";
                contextMenu2.Popup += ContextMenu_Popup;

                ContextMenuExtension contextMenu3 = new ContextMenuExtension();
                contextMenu3.Title = "PELTELIN Signs";
                contextMenu3.Popup += ContextMenu_Popup;

                ContextMenuExtension contextMenu4 = new ContextMenuExtension();
                contextMenu4.Title = "PELTELIN Signs";
                contextMenu4.Popup += ContextMenu_Popup;

                Application.AddObjectContextMenuExtension(RXObject.GetClass(typeof(BlockReference)), contextMenu2);
                Application.AddObjectContextMenuExtension(RXObject.GetClass(typeof(Line)), contextMenu3);
                Application.AddObjectContextMenuExtension(RXObject.GetClass(typeof(Label)), contextMenu4);
            }
            catch (Exception ex)
            {
                LogUtility.Log($"ContextMenuExt - AddContextMenu: {ex.Message}");
            }
        }

        /// <summary>
        /// Runs each time one of the menus opens. The items are cleared first, so a selection that
        /// does not resolve to exactly one assembly leaves the menu empty instead of showing the
        /// items from the previous popup.
        /// </summary>
        private static void ContextMenu_Popup(object sender, System.EventArgs e)
        {
            try
            {
                // Reset so that ids and the name from an earlier selection can't carry into this
                // one. isPanel is not reset here; it is set only in the branch that also adds the
                // Label item, which is its only reader.
                panelIds = new List<ObjectId>();
                postIds = new List<ObjectId>();
                labelIds = new List<ObjectId>();
                lineIds = new List<ObjectId>();
                assemblyName = string.Empty;


                ContextMenuExtension contextMenu = (ContextMenuExtension)sender;
                if (contextMenu is null)
                {
                    return;
                }
                contextMenu.MenuItems.Clear();

                // Perform the process
                var promptSelectionResult = Active.Editor.SelectImplied();
                // SelectImplied returns the pickfirst set, the objects already selected when the
                // user right-clicks. With any other status no items are added.
                if (promptSelectionResult.Status == PromptStatus.OK)
                {
                    var objectIds = promptSelectionResult.Value.GetObjectIds();
                    // Assembly names found per kind of object. The panel and post lists skip
                    // duplicates as they go; the line and label lists keep them, and the later
                    // Distinct merges all four.
                    var siblings = new List<string>{ };
                    var siblingsPost = new List<string> { };
                    var lineSiblings = new List<string> { };
                    var labelSiblings = new List<string>{ };

                    // Objects are opened read-only while the active document is locked, inside an
                    // open-close transaction that is committed once every id has been examined.
                    using (Active.Document.LockDocument())
                    {
                        using (Transaction tx = Active.Database.TransactionManager.StartOpenCloseTransaction())
                        {
                            foreach (var objectId in objectIds)
                            {
                                // A block counts only if it carries a Panel or Post xrecord,
                                // checked in that order, so a block with both is taken as a panel.
                                // Other blocks add no name and so don't prevent the menu.
                                if (objectId.ObjectClass.DxfName == "INSERT")
                                {
                                    if (objectId.ContainsXrecord("Panel"))
                                    {
                                        var siblingName = objectId.GetPanelAssemblyNameXrecord();
                                        if (!siblings.Contains(siblingName))
                                        {
                                            siblings.Add(siblingName);
                                        }
                                        panelIds.Add(objectId);
                                    }
                                    else if (objectId.ContainsXrecord("Post"))
                                    {
                                        var siblingName = objectId.GetPostAssemblyNameXrecord();
                                        if (!siblingsPost.Contains(siblingName))
                                        {
                                            siblingsPost.Add(siblingName);
                                        }
                                        postIds.Add(objectId);
                                    }
                                }
                                else if (objectId.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                                {
                                    // A label counts only when its extension dictionary holds a
                                    // Sign xrecord whose handle resolves to a live panel.
                                    ObjectId extDicObjId = tx.GetObject(objectId, OpenMode.ForRead).ExtensionDictionary;
                                    if (!extDicObjId.IsNull)
                                    {
                                        DBDictionary extDic = (DBDictionary)tx.GetObject(extDicObjId, OpenMode.ForRead);
                                        if (extDic.Contains("Sign"))
                                        {
                                            TypedValue[] typedValues1 = ((Xrecord)tx.GetObject(extDic.GetAt("Sign"), OpenMode.ForRead)).Data.AsArray();

                                            // The first value of the label's Sign xrecord is the
                                            // panel's handle, stored as hex text. For example
                                            // "1A3" parses to 419. A handle no longer in the drawing
                                            // gives a null id, so that label is skipped.
                                            Handle panelHandle = new Handle(System.Convert.ToInt64(((typedValues1[0].Value).ToString()), 16));
                                            ObjectId panelObjectId = ObjectId.Null;
                                            Active.Database.TryGetObjectId(panelHandle, out panelObjectId);

                                            if (!panelObjectId.IsNull && panelObjectId.IsValid && !panelObjectId.IsErased && !panelObjectId.IsEffectivelyErased)
                                            {
                                                var siblingName = panelObjectId.GetPanelAssemblyNameXrecord();
                                                labelSiblings.Add(siblingName);
                                                labelIds.Add(objectId);
                                            }
                                        }
                                    }
                                }
                                else if (objectId.ObjectClass.DxfName == "LINE")
                                {
                                    // A line counts only as a connector: its extension dictionary
                                    // must hold a Connector xrecord.
                                    ObjectId extDicObjId = tx.GetObject(objectId, OpenMode.ForRead).ExtensionDictionary;
                                    if (!extDicObjId.IsNull)
                                    {
                                        DBDictionary extDic = (DBDictionary)tx.GetObject(extDicObjId, OpenMode.ForRead);
                                        if (extDic.Contains("Connector"))
                                        {
                                            TypedValue[] typedValues1 = ((Xrecord)tx.GetObject(extDic.GetAt("Connector"), OpenMode.ForRead)).Data.AsArray();

                                            // The xrecord is read as two pairs. When value 0 is
                                            // blank, the hex handle at index 1 is used; otherwise,
                                            // when value 2 is blank, the handle at index 3 is
                                            // used. If neither is blank, id stays null and the
                                            // line is skipped. For example, values "" and "2F"
                                            // give handle 0x2F, that is 47.
                                            ObjectId id = ObjectId.Null;
                                            if (string.IsNullOrWhiteSpace((typedValues1[0].Value).ToString()))
                                            {
                                                Handle connectorHandle2 = new Handle(System.Convert.ToInt64(((typedValues1[1].Value).ToString()), 16));
                                                Active.Database.TryGetObjectId(connectorHandle2, out id);
                                            }
                                            else if (string.IsNullOrWhiteSpace((typedValues1[2].Value).ToString()))
                                            {
                                                Handle connectorHandle2 = new Handle(System.Convert.ToInt64(((typedValues1[3].Value).ToString()), 16));
                                                Active.Database.TryGetObjectId(connectorHandle2, out id);
                                            }

                                            if (!id.IsNull && id.IsValid && !id.IsErased && !id.IsEffectivelyErased)
                                            {
                                                string siblingName = string.Empty;
                                                // The connected object gives the panel assembly name
                                                // if it has a Panel xrecord; anything else is read
                                                // as a post.
                                                if (id.ContainsXrecord("Panel"))
                                                {
                                                    siblingName = id.GetPanelAssemblyNameXrecord();
                                                }
                                                else 
                                                {
                                                    siblingName = id.GetPostAssemblyNameXrecord();
                                                }
                                                lineSiblings.Add(siblingName);
                                                lineIds.Add(objectId);
                                            }
                                        }
                                    }
                                }
                            }
                            tx.Commit();
                        }
                    }

                    // Merging and de-duplicating the names decides whether a menu appears. Zero
                    // names (nothing recognised) or two or more (several assemblies) both leave it
                    // empty. For example, two panels of assembly A plus a connector line to a post
                    // of A give the single name A.
                    var allSiblings = new List<string>();
                    allSiblings.AddRange(siblings);
                    allSiblings.AddRange(siblingsPost);
                    allSiblings.AddRange(lineSiblings);
                    allSiblings.AddRange(labelSiblings);
                    //Only works with one sign assembly
                    allSiblings = allSiblings.Distinct().ToList();
                    if (allSiblings.Count != 1)
                    {
                        return;
                    }

                    // Since exactly one name remains, siblingsPost holds at most one entry. This
                    // branch is therefore taken whenever a panel or post block is in the
                    // selection, and only then are Connect and Label offered.
                    if (siblings.Count != 0 || siblingsPost.Count == 1)
                    {
                        MenuItem peltelinSigns = new MenuItem($"PELTELIN Signs");
                        contextMenu.MenuItems.Add(peltelinSigns);

                        MenuItem connect = new MenuItem($"Connect");
                        connect.Click += new System.EventHandler(Connect_Click);
                        peltelinSigns.MenuItems.Add(connect);

                        MenuItem edit = new MenuItem($"Edit");
                        edit.Click += new System.EventHandler(Edit_Click);
                        peltelinSigns.MenuItems.Add(edit);

                        MenuItem highlight = new MenuItem($"Highlight");
                        highlight.Click += new System.EventHandler(Highlight_Click);
                        peltelinSigns.MenuItems.Add(highlight);

                        MenuItem label = new MenuItem($"Label");
                        label.Click += new System.EventHandler(Label_Click);
                        peltelinSigns.MenuItems.Add(label);

                        MenuItem view = new MenuItem($"View");
                        view.Click += new System.EventHandler(View_Click);
                        peltelinSigns.MenuItems.Add(view);

                        // allSiblings[0] is the single assembly name that every click handler will
                        // use.
                        assemblyName = allSiblings[0];
                        // When both panels and posts are selected, the label command targets
                        // panels.
                        if (siblings.Count != 0)
                        {
                            isPanel = true;
                        }
                        else
                        {
                            isPanel = false;
                        }
                    }
                    else if (lineSiblings.Count != 0)
                    {
                        MenuItem peltelinSigns = new MenuItem($"PELTELIN Signs");
                        contextMenu.MenuItems.Add(peltelinSigns);

                        MenuItem edit = new MenuItem($"Edit");
                        edit.Click += new System.EventHandler(Edit_Click);
                        peltelinSigns.MenuItems.Add(edit);

                        MenuItem highlight = new MenuItem($"Highlight");
                        highlight.Click += new System.EventHandler(Highlight_Click);
                        peltelinSigns.MenuItems.Add(highlight);

                        MenuItem view = new MenuItem($"View");
                        view.Click += new System.EventHandler(View_Click);
                        peltelinSigns.MenuItems.Add(view);

                        assemblyName = allSiblings[0];
                    }
                    else if (labelSiblings.Count != 0)
                    {
                        MenuItem peltelinSigns = new MenuItem($"PELTELIN Signs");
                        contextMenu.MenuItems.Add(peltelinSigns);

                        MenuItem edit = new MenuItem($"Edit");
                        edit.Click += new System.EventHandler(Edit_Click);
                        peltelinSigns.MenuItems.Add(edit);

                        MenuItem highlight = new MenuItem($"Highlight");
                        highlight.Click += new System.EventHandler(Highlight_Click);
                        peltelinSigns.MenuItems.Add(highlight);

                        MenuItem view = new MenuItem($"View");
                        view.Click += new System.EventHandler(View_Click);
                        peltelinSigns.MenuItems.Add(view);

                        assemblyName = allSiblings[0];
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log($"ContextMenuExt - ContextMenu_Popup: {ex.Message}");
            }
        }

        /// <summary>
        /// Chooses the label command in Label_Click. It is true when the last full menu came from a
        /// selection that contained a panel block.
        /// </summary>
        private static bool isPanel = true;
        /// <summary>
        /// The single assembly name resolved by the latest popup, read by every click handler.
        /// </summary>
        private static string assemblyName = string.Empty;

        /// <summary>
        /// Hands the assembly name captured at popup time to the connector tool.
        /// </summary>
        private static void Connect_Click(object sender, System.EventArgs e)
        {
            Connector.AddConnector(assemblyName);
        }

        /// <summary>
        /// Does nothing when the name no longer matches a loaded assembly. Otherwise it shows the
        /// toolbox, calls Activate(0), selects the assembly and then sets the mode to Edit.
        /// </summary>
        private static void Edit_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Check if the assemblyName exists
                if (!PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                {
                    return;
                }

                SignsApp.peltelinSigns.toolboxPS.Visible = true;
                SignsApp.peltelinSigns.toolboxPS.Activate(0);
                SignsApp.peltelinSigns.toolboxAssembly.SelectAssembly(assemblyName);
                PeltelinSigns.Mode = "Edit";
            }
            catch (Exception ex)
            {
                LogUtility.Log($"ContextMenuExt - Edit_Click: {ex.Message}");
            }
        }

        /// <summary>
        /// Uses the same check as Edit_Click, but the assembly is selected before the toolbox is
        /// shown, and the mode becomes View.
        /// </summary>
        private static void View_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Check if the assemblyName exists
                if (!PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                {
                    return;
                }

                SignsApp.peltelinSigns.toolboxAssembly.SelectAssembly(assemblyName);
                SignsApp.peltelinSigns.toolboxPS.Visible = true;
                SignsApp.peltelinSigns.toolboxPS.Activate(0);
                PeltelinSigns.Mode = "View";
            }
            catch (Exception ex)
            {
                LogUtility.Log($"ContextMenuExt - View_Click: {ex.Message}");
            }
        }

        private static void Label_Click(object sender, System.EventArgs e)
        {
            try
            {
                // With panels, the target is set only when a single panel was selected; several
                // panels leave it null. In the post branch postIds has at least one id, because
                // isPanel is false only when a post block was selected and no panel was.
                if (isPanel)
                {
                    if (panelIds.Count == 1)
                    {
                        PeltelinSigns.contextId = panelIds[0];
                    }
                    else
                    {
                        PeltelinSigns.contextId = ObjectId.Null;
                    }
                }
                else
                {
                    PeltelinSigns.contextId = postIds[0];
                }

                // The placement guide command is cleared before the label command is queued.
                PlacementGuide.ClearCommand();

                // PostCommand queues the text on the command line, and the trailing newline acts
                // as Enter so the command starts without further input.
                if (isPanel)
                {
                    Active.AcadDocument.PostCommand($"FDOTPANELLABEL\n");
                }
                else
                {
                    Active.AcadDocument.PostCommand($"FDOTPOSTLABEL\n");
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log($"ContextMenuExt - Label_Click: {ex.Message}");
            }
        }

        /// <summary>
        /// Highlights the assembly resolved by the latest popup.
        /// </summary>
        private static void Highlight_Click(object sender, System.EventArgs e)
        {
            ZoomAndHighlight.ProcessHighlight(assemblyName);
        }
    }
}
