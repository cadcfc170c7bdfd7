/*
 * Provides AutoCAD/Civil 3D commands that read sign data stored in xrecords on block references
 * and turn it into Civil 3D general note labels for sign panels and posts, plus three commands
 * that print a picked object's xrecord values. A label command first resolves a sign, either from
 * PeltelinSigns.contextId or by a hover-and-pick LabelSelectJig, then reads fixed xrecord slots
 * and builds label lines. It reuses or creates a style whose name encodes the layout, creates the
 * label at the origin and drags it into place with LabelPlaceJig. Each label command clears
 * contextId and restores AUTOSNAP on exit, and re-posts itself only after a committed run.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil;
using Autodesk.Civil.DatabaseServices;
using System.Reflection;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.AutoCAD.ApplicationServices.Core;  //need Acmgd.dll, does not include core but does include core classes
using Common;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Label = Autodesk.Civil.DatabaseServices.Label;

namespace BelneVel
{
    /// <summary>
    /// Holds the command entry points and the helpers they share; the three static shape codes at
    /// the bottom are the values stored as the shape type of each label line.
    /// </summary>
    public static class pnlLabelCommands
    {
        #region Diagnostic - Read Xdata XRecords

        /// <summary>
        /// Prints every value in the picked entity's "Panel" xrecord to the command line, each
        /// prefixed with the value's type name; a cancelled pick ends the command before any
        /// transaction starts.
        /// </summary>
        [CommandMethod("FDOTPANELXDATA")]
        public static void ReadPanelXData()
        {
            PromptEntityOptions promptEntityOptions = new PromptEntityOptions(Environment.NewLine + "Select Panel: ");
            promptEntityOptions.SetRejectMessage("Must select panel.");
            PromptEntityResult signSelection = Active.Editor.GetEntity(promptEntityOptions);

            if (signSelection.Status != PromptStatus.OK) return;

            // The transaction is never committed; it only scopes the read of the xrecord and is
            // discarded when the using block ends.
            using (Active.Database.TransactionManager.StartTransaction())
            {
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                // The result is enumerated directly, so this path relies on GetXrecordValues
                // returning an array rather than null.
                TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(signSelection.ObjectId, "Panel");

                List<TypedValue> list = typedValues.ToList();
                Active.InfoMessage(Environment.NewLine);
                foreach (TypedValue v in list)
                {
                    // GetType().Name of a TypedValue is its struct name, so each line reads
                    // "TypedValue>> " followed by the value's own text form.
                    string message = String.Format("{0} {1}", v.GetType().Name + ">>", v.ToString());
                    Active.InfoMessage(message);
                }
            }
        }

        /// <summary>
        /// Same flow as the panel reader, but it reads the "Post" xrecord and prefixes each value
        /// with "&gt;&gt; ".
        /// </summary>
        [CommandMethod("FDOTPOSTXDATA")]
        public static void ReadPostXData()
        {
            PromptEntityOptions promptEntityOptions = new PromptEntityOptions(Environment.NewLine + "Select Post: ");
            promptEntityOptions.SetRejectMessage("Must select post.");
            PromptEntityResult signSelection = Active.Editor.GetEntity(promptEntityOptions);

            if (signSelection.Status != PromptStatus.OK) return;

            using (Active.Database.TransactionManager.StartTransaction())
            {
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(signSelection.ObjectId, "Post");

                List<TypedValue> list = typedValues.ToList();
                Active.InfoMessage(Environment.NewLine);
                foreach (TypedValue v in list)
                {
                    string message = string.Format("{0} {1}", ">> ", v.ToString());
                    Active.InfoMessage( message);
                }
            }
        }

        /// <summary>
        /// Same flow again for the "Connector" xrecord, printing each value's text form with no
        /// prefix.
        /// </summary>
        [CommandMethod("FDOTCONNECTORXDATA")]
        public static void ReadConnectorData()
        {
            PromptEntityOptions promptEntityOptions = new PromptEntityOptions(Environment.NewLine + "Select Connector: ");
            promptEntityOptions.SetRejectMessage("Must select connector.");
            PromptEntityResult signSelection = Active.Editor.GetEntity(promptEntityOptions);

            if (signSelection.Status != PromptStatus.OK) return;

            using (Active.Database.TransactionManager.StartTransaction())
            {
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(signSelection.ObjectId, "Connector");

                List<TypedValue> list = typedValues.ToList();
                Active.InfoMessage(Environment.NewLine);
                foreach (TypedValue v in list)
                {
                    Active.InfoMessage(v.ToString());
                }
            }
        }
        #endregion

       
        #region Label Panel 

        /// <summary>
        /// Labels one panel. It checks the label settings and gets the panel, then reads name, size
        /// and state from the panel xrecord. It optionally confirms replacing existing labels and
        /// hands off to DrawC3DLabel, which places the new label interactively.
        /// </summary>
        [CommandMethod("FDOTPANELLABEL")]
        static public void CreatePanelLabel()
        {
            // The current AUTOSNAP value is saved before the try so the finally block can restore
            // it, whatever path the command leaves by.
            int autoSnapValue = int.Parse(AcadApp.GetSystemVariable("AUTOSNAP").ToString());

            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // With all three panel label parts switched off there is nothing to build, so
                    // the command stops before touching AUTOSNAP or prompting; the finally block
                    // then writes back the same value.
                    if (Properties.Settings.Default.userLabelPanelName == false &&
                        Properties.Settings.Default.userLabelPanelSize == false &&
                        Properties.Settings.Default.userLabelPanelState == false)
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw.", false);
                        tr.Commit();
                        return;
                    }

                    // AUTOSNAP is cleared for the picking and dragging that follow; the finally
                    // block puts the saved value back.
                    AcadApp.SetSystemVariable("AUTOSNAP", 0);
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                    ObjectId signId = ObjectId.Null;
                    //label panel contextId set when using PELTELIN Signs Manager
                    if (PeltelinSigns.contextId.IsNull)
                    {
                        // Run writes the picked point back into this variable, or the origin when
                        // the prompt does not return OK.
                        Point3d picked = new Point3d();
                        //jig shows sign details as window is moved, picking was difficult when sign was under dialog even though .Hide() was used.
                        LabelSelectJig selectPnlJig = new LabelSelectJig(true);
                        // Run returns after one entity pick; Finished must follow it to close the
                        // hover windows the jig opened.
                        string msg = selectPnlJig.Run(ref picked);
                        selectPnlJig.Finished();
                        // The origin is the jig's marker for a cancelled or failed pick, so it
                        // ends the command with no label and no re-post.
                        if (picked.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(msg)) PeltelinSigns.DisplayMessage(msg, false);
                            return;
                        }
                        // SignId comes from the cached panel whose extents contain the picked
                        // point and whose midpoint is nearest; a pick outside every cached panel
                        // leaves it Null.
                        if (selectPnlJig.SignId.IsNull)
                        {
                            PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                            return;
                        }
                        signId = selectPnlJig.SignId;
                    }
                    else signId = PeltelinSigns.contextId;

                    // The xrecord check also covers a contextId supplied by the Signs Manager,
                    // which never went through the jig.
                    if (!PeltelinSigns.ContainsXrecord(signId, "Panel"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                        return;
                    }
                    // Panel xrecord slots used: 0 is the assembly, also used as the group name; 3
                    // is the first label line; 5 is the size; 6 is a state code that
                    // GetLabelStateText turns into display text.
                    TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(signId, "Panel");
                    List<string> payItems = new List<string>(); 
                    payItems.Add(typedValues[3].Value.ToString());
                    string assembly = typedValues[0].Value.ToString();
                    string panelSize = typedValues[5].Value.ToString();
                    string labelState = PeltelinSigns.appSettings.GetLabelStateText(typedValues[6].Value.ToString());
                    // Appends the "PostCombined" xrecord value, if any, as a second line after the
                    // panel's own entry.
                    GetCombinedPayItemNames(signId, ref payItems);

                    // Repeats the first settings check with the real state text: a state that is
                    // switched on but blank still leaves nothing to draw.
                    if (!Properties.Settings.Default.userLabelPanelName &&
                        !Properties.Settings.Default.userLabelPanelSize &&
                        string.IsNullOrWhiteSpace(labelState))
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw: State is blank for panel.", false); 
                        return;
                    }

                    // Existing labels are only collected here; DrawC3DLabel erases them after the
                    // new label has been placed, and leaves them in place if placement is
                    // cancelled.
                    List<ObjectId> labelIds = PeltelinSigns.GetLabels(signId);
                    if (labelIds.Count() != 0)
                    {
                        // With the warning setting off, existing labels are replaced without
                        // asking; Cancel in the dialog ends the command with nothing changed.
                        if (Properties.Settings.Default.userLabelWarning)
                        {
                            DialogResult dr =
                            MessageBox.Show("Placing label will delete " + labelIds.Count().ToString() + " existing label(s).  Continue?", "Warning", MessageBoxButtons.OKCancel);
                            if (dr != DialogResult.OK) return;
                        }
                    }

                    // Arguments are the panel lines, size as second line, state as third, isPanel
                    // true, not an xref, assembly as group name and no xref id. A false result
                    // returns without Commit, so the outer transaction is aborted. DrawC3DLabel's
                    // own changes were made in separate open-close transactions.
                    if (!DrawC3DLabel(payItems, panelSize, labelState, true, false, assembly, ObjectId.Null, signId, labelIds)) return;
                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                // Errors are only logged; returning from the catch also skips the command re-post
                // that follows the finally block.
                LogUtility.Log("labelcmds - CreatePanelLabel: " + ex.Message);
                return;
            }
            finally
            {
                // Runs on every exit, including the early returns inside the using block.
                AcadApp.SetSystemVariable("AUTOSNAP", autoSnapValue);
                // Clearing contextId means the next run, including the re-posted one, falls back
                // to interactive picking.
                PeltelinSigns.contextId = ObjectId.Null;
            }
            ((Autodesk.AutoCAD.Interop.IAcadDocument)Active.AcadDocument).PostCommand("FDOTPANELLABEL" + "\n");
        }

        /// <summary>
        /// Returns the names of all layers in the active drawing, or an empty list if reading the
        /// layer table throws. Callers test configured layer names against it before assigning
        /// them, falling back to layer 0.
        /// </summary>
        private static List<string> LayerList()
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<string> layerList = new List<string>();
                    // The layer table is opened read-only, and each record is opened only to read
                    // its name.
                    SymbolTable symbolTable = (SymbolTable)t.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                    foreach (ObjectId id in symbolTable)
                    {
                        LayerTableRecord record = (LayerTableRecord)t.GetObject(id, OpenMode.ForRead);
                        layerList.Add(record.Name);
                    }
                    t.Commit();
                    return layerList;
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - LayerList: " + ex.Message); }
            return new List<string>();
        }

        /// <summary>
        /// Same as LayerList but for text style names; SetLabelStyleProperties uses it to apply the
        /// configured text style only when the drawing has it.
        /// </summary>
        private static List<string> TextStylesList()
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<string> textStyleList = new List<string>();
                    SymbolTable symbolTable = (SymbolTable)t.GetObject(Active.Database.TextStyleTableId, OpenMode.ForRead);
                    foreach (ObjectId id in symbolTable)
                    {
                        TextStyleTableRecord record = (TextStyleTableRecord)t.GetObject(id, OpenMode.ForRead);
                        textStyleList.Add(record.Name);
                    }
                    t.Commit();
                    return textStyleList;
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - TextStylesList: " + ex.Message); }
            return new List<string>();
        }

        /// <summary>
        /// Tests in plan only. Z is ignored and the bounds are inclusive, so for extents
        /// (0,0)-(10,5) the point (10,2,99) counts as inside and (10.1,2) does not.
        /// </summary>
        private static bool ptInsideExtents(Point3d pickPt, Extents3d ext)
        {
            try
            {
                Point2d minPt = new Point2d(ext.MinPoint.X, ext.MinPoint.Y);
                Point2d maxPt = new Point2d(ext.MaxPoint.X, ext.MaxPoint.Y);
                Point2d pt = new Point2d(pickPt.X, pickPt.Y);
                if (pt.X >= minPt.X && pt.Y >= minPt.Y && pt.X <= maxPt.X && pt.Y <= maxPt.Y) return true;
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - ptInsideExtents: " + ex.Message); }
            return false;
        }

        /// <summary>
        /// Interactive sign picker. On construction it caches the extents and label data of every
        /// panel or post block in the drawing. While the cursor moves, it finds the sign under it
        /// and shows its details in a floating window beside the cursor.
        /// </summary>
        public class LabelSelectJig
        {
            /// <summary>
            /// Chooses which xrecord ("Panel" or "Post") qualifies a block and which of the two
            /// info windows is used.
            /// </summary>
            private bool isPanel = false;
            /// <summary>
            /// Last cursor position in screen pixels, used to place the info window.
            /// </summary>
            System.Drawing.Point screenPoint = System.Drawing.Point.Empty;
            /// <summary>
            /// Filled once by GetSigns in the constructor and not refreshed during the pick;
            /// SignCurrent on it is the result the caller reads.
            /// </summary>
            SignsInfo signsInfo = new SignsInfo();

            Forms.WindowPanel windowPanel = null;   //panel properties window
            Forms.WindowPost windowPost = null;

            /// <summary>
            /// Both windows are created in either mode. GetSigns scans the drawing here, so
            /// construction cost grows with the number of block references.
            /// </summary>
            public LabelSelectJig(bool _isPanel)
            {
                try
                {
                    isPanel = _isPanel;
                    windowPanel = new Forms.WindowPanel();   //panel properties window
                    windowPost = new Forms.WindowPost();
                    GetSigns(isPanel);
                }
                catch (System.Exception ex) { LogUtility.Log("labelcmds - LabelSelectJig: " + ex.Message); }
            }

            /// <summary>
            /// Hooks the editor's PointMonitor so hovering updates the info window, then asks for
            /// one entity pick. insertPoint receives the picked point, or the origin on a non-OK
            /// prompt; the returned text is always empty.
            /// </summary>
            public string Run(ref Point3d insertPoint)
            {
                try
                {
                    // Adding DoNothing and removing it again leaves only PointMonitor added.
                    // Removing PointMonitor before adding it keeps a single subscription if Run is
                    // called again.
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor += PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;

                    string msgSelect;
                    if (isPanel) msgSelect = "\nSelect Panel:";
                    else msgSelect = "\nSelect Post:";
                    PromptEntityOptions peo = new PromptEntityOptions(msgSelect);

                    // Only PickedPoint is used from the result; the selected entity itself is
                    // ignored and the sign is found from the cached extents instead.
                    PromptEntityResult res = Active.Editor.GetEntity(peo);
                    if (res.Status != PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }
                    insertPoint = res.PickedPoint;
                    // One last update at the exact pick point sets SignCurrent, which the caller
                    // then reads through SignId.
                    UpdatePosition(res.PickedPoint);
                    return string.Empty;
                }
                catch (System.Exception ex) { LogUtility.Log("labelcmds - Run: " + ex.Message); }
                finally
                {
                    // Unhooks PointMonitor on every exit, so the info window stops following the
                    // cursor once the pick ends.
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;
                }
                // Reached only after a logged exception; insertPoint then holds either the
                // caller's value or the pick, if it was already assigned.
                return string.Empty;
            }

            /// <summary>
            /// Called for each cursor move during the prompt; ComputedPoint is the point after
            /// object snaps and tracking are applied.
            /// </summary>
            internal void PointMonitor(System.Object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Refreshes SignCurrent for the point. When no sign is hit it hides the window for
            /// this mode; otherwise it fills, moves and shows that window.
            /// </summary>
            internal void UpdatePosition(Point3d point)
            {
                try
                {
                    // GetBlock resets SignCurrent to null on a miss, so a later SignId read falls
                    // back to Null.
                    bool sign = signsInfo.GetBlock(point.X, point.Y);
                    if (!sign)
                    {
                        if (isPanel)
                        {
                            if (windowPanel.Visibility != System.Windows.Visibility.Hidden) windowPanel.Hide();
                        }
                        else
                        {
                            if (windowPost.Visibility != System.Windows.Visibility.Hidden) windowPost.Hide();
                        }
                        return;
                    }

                    // The window goes to the mouse position in screen pixels, not to a converted
                    // drawing point.
                    screenPoint = System.Windows.Forms.Cursor.Position;
                    if (isPanel)
                    {
                        string payitem = string.Empty;
                        // Only the first pay item is shown for a panel; an empty pay item list
                        // shows a blank.
                        if (signsInfo.SignCurrent.PayItems.Count > 0) payitem = signsInfo.SignCurrent.PayItems[0];
                        windowPanel.SetText(signsInfo.SignCurrent.PanelName, signsInfo.SignCurrent.Size, payitem, signsInfo.SignCurrent.Assembly,
                            signsInfo.SignCurrent.Alignment);
                        windowPanel.Move(screenPoint.X, screenPoint.Y);  //doesn't work if AC window off monitor...window.Panel... stays 
                        // The window is shown modeless once and then only moved. Focus goes back
                        // to the drawing view so the pick prompt keeps receiving input.
                        if (windowPanel.Visibility != System.Windows.Visibility.Visible)
                        {
                            AcadApp.ShowModelessWindow(null, windowPanel, false);
                            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                        }
                    }
                    else
                    {
                        // Posts show every pay item plus the station text cached by AddPost.
                        windowPost.SetText(signsInfo.SignCurrent.PayItems, signsInfo.SignCurrent.Station, signsInfo.SignCurrent.Assembly,
                            signsInfo.SignCurrent.Alignment);
                        windowPost.Move(screenPoint.X, screenPoint.Y);  //doesn't work if AC window off monitor...window.Panel... stays 
                        if (windowPost.Visibility != System.Windows.Visibility.Visible)
                        {
                            AcadApp.ShowModelessWindow(null, windowPost, false);
                            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                        }
                    }
                }
                catch (System.Exception ex) { LogUtility.Log("labelcmds - UpdatePosition: " + ex.Message); }
            }

            /// <summary>
            /// Scans every block reference. A block joins the cache only if it carries the xrecord
            /// for the mode and PlacementGuide reports bounds for it. Midpoints are the centres of
            /// the extents box, e.g. X from 2 to 6 gives MidX 4.
            /// </summary>
            private void GetSigns(bool isPanel)
            {
                try
                {
                    List<ObjectId> blkRefIds1 = PeltelinSigns.GetIds("INSERT");
                    foreach (ObjectId id in blkRefIds1)
                    {
                        // The alignment name is read for every block reference, including those
                        // skipped below.
                        string alignmentName = PeltelinSigns.GetAlignmentNameFromSign(id);
                        if (isPanel && PeltelinSigns.ContainsXrecord(id, "Panel"))
                        {
                            // Blocks without bounds cannot be hit-tested against extents, so they
                            // are left out of the cache.
                            if (!PlacementGuide.HasBounds(id)) continue;
                            Extents3d blockExtents = PlacementGuide.GetExtents(id);
                            List<string> payitems = new List<string>();
                            GetCombinedPayItemNames(id, ref payitems);
                            TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(id, "Panel");
                            // Slot 3 is cached as PanelName. Only the "PostCombined" entry, if
                            // present, becomes PayItems, so the info window's first pay item comes
                            // from it.
                            signsInfo.AddPanel(id, alignmentName, typedValues[0].Value.ToString(), typedValues[3].Value.ToString(),
                                typedValues[5].Value.ToString(), PeltelinSigns.appSettings.GetLabelStateText(typedValues[6].Value.ToString()), payitems,
                                blockExtents.MinPoint.X, (blockExtents.MinPoint.X + blockExtents.MaxPoint.X) / 2.0, blockExtents.MaxPoint.X,
                                blockExtents.MinPoint.Y, (blockExtents.MinPoint.Y + blockExtents.MaxPoint.Y) / 2.0, blockExtents.MaxPoint.Y);
                        }
                        else if (!isPanel && PeltelinSigns.ContainsXrecord(id, "Post"))
                        {
                            if (!PlacementGuide.HasBounds(id)) continue;
                            Extents3d blockExtents = PlacementGuide.GetExtents(id);
                            TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(id, "Post");
                            List<string> payitems = new List<string>();
                            // Post slot 1 is the first pay item, followed by unique PayItem= xdata
                            // entries. Slot 0 is stored as Assembly and slot 4 as the state code's
                            // text.
                            payitems.Add(typedValues[1].Value.ToString());
                            GetEntityManagerPayItems(id, ref payitems);
                            // GetStation's text is stored as given here; AddPost swaps a null or
                            // empty value for "N/A".
                            string station = PeltelinSigns.GetStation(id); 
                            signsInfo.AddPost(id, alignmentName, typedValues[0].Value.ToString(), payitems,
                                PeltelinSigns.appSettings.GetLabelStateText(typedValues[4].Value.ToString()), station,
                                blockExtents.MinPoint.X, (blockExtents.MinPoint.X + blockExtents.MaxPoint.X) / 2.0, blockExtents.MaxPoint.X,
                                blockExtents.MinPoint.Y, (blockExtents.MinPoint.Y + blockExtents.MaxPoint.Y) / 2.0, blockExtents.MaxPoint.Y);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    // An exception stops the scan, leaving the signs cached so far available for
                    // picking.
                    LogUtility.Log("labelcmds - GetSigns: " + ex.Message);
                }
            }

            /// <summary>
            /// Closes both windows, shown or not; the callers run it right after Run and before
            /// reading SignId.
            /// </summary>
            public void Finished()
            {
                try
                {
                    if (windowPanel != null) windowPanel.Close();
                    if (windowPost != null) windowPost.Close();
                }
                catch (System.Exception ex) { LogUtility.Log("labelcmds - Finished: " + ex.Message); }
            }

            /// <summary>
            /// This and the properties below expose SignCurrent fields, falling back to Null, empty
            /// text or a new empty list when no sign was hit.
            /// </summary>
            public ObjectId SignId
            {
                get
                {
                    if (signsInfo.SignCurrent != null) return signsInfo.SignCurrent.SignId;
                    return ObjectId.Null;
                }
            }

            public string State
            {
                get
                {
                    if (signsInfo.SignCurrent != null) return signsInfo.SignCurrent.State;
                    return string.Empty;
                }
            }

            public List<string> PayItems
            {
                get
                {
                    if (signsInfo.SignCurrent != null) return signsInfo.SignCurrent.PayItems;
                    return new List<string>();
                }
            }

            public string Size
            {
                get
                {
                    if (signsInfo.SignCurrent != null) return signsInfo.SignCurrent.Size;
                    return string.Empty;
                }
            }

            public string PanelName
            {
                get
                {
                    if (signsInfo.SignCurrent != null) return signsInfo.SignCurrent.PanelName;
                    return string.Empty;
                }
            }

            public string Station
            {
                get
                {
                    if (signsInfo.SignCurrent != null) return signsInfo.SignCurrent.Station;
                    return string.Empty;
                }
            }
            /// <summary>
            /// The list of cached sign records plus the one last hit by GetBlock.
            /// </summary>
            private class SignsInfo
            {
                private List<SignInfo> Signs { get; set; }
                public SignInfo SignCurrent { get; set; }

                public SignsInfo()
                {
                    Signs = new List<SignInfo>();
                }

                // Block extent X/Yidth and design line length don't match (not proportional)
                public void AddPanel(ObjectId panelId, string alignment, string assembly, string panelName, string size,
                    string state, List<string> payItems, double minX, double midX, double maxX, double minY, double midY, double maxY)
                {
                    try
                    {
                        SignInfo s = new SignInfo();
                        s.SignId = panelId;
                        s.Alignment = alignment;
                        s.Assembly = assembly;
                        s.PanelName = panelName;
                        s.Size = size;
                        s.State = state;
                        // The list is stored by reference, so later changes to the caller's list
                        // show up in the cached record.
                        s.PayItems = payItems;
                        s.MinX = minX;
                        s.MidX = midX;
                        s.MaxX = maxX;
                        s.MinY = minY;
                        s.MidY = midY;
                        s.MaxY = maxY;
                        Signs.Add(s);
                    }
                    catch (System.Exception ex) { LogUtility.Log("labelcmds - AddPanel: " + ex.Message); }
                }

                /// <summary>
                /// Post version of AddPanel; PanelName and Size stay null, and a null or empty
                /// station is stored as "N/A" while a whitespace-only one is kept.
                /// </summary>
                public void AddPost(ObjectId postId, string alignment, string assembly, List<string> payItems, string state,
                    string station, double minX, double midX, double maxX, double minY, double midY, double maxY)
                {
                    try
                    {
                        SignInfo s = new SignInfo();
                        s.SignId = postId;
                        s.Alignment = alignment;
                        s.Assembly = assembly;
                        s.PayItems = payItems;
                        s.State = state;
                        if (!string.IsNullOrEmpty(station)) s.Station = station;  
                        else s.Station = "N/A";;
                        s.MinX = minX;
                        s.MidX = midX;
                        s.MaxX = maxX;
                        s.MinY = minY;
                        s.MidY = midY;
                        s.MaxY = maxY;
                        Signs.Add(s);
                    }
                    catch (System.Exception ex) { LogUtility.Log("labelcmds - AddPost: " + ex.Message); }
                }

                //closest midpoint
                public bool GetBlock(double x, double y)
                {
                    try
                    {
                        // First it keeps every sign whose box contains the point, edges included,
                        // then it picks the one whose midpoint is nearest by |dx|+|dy|. Example:
                        // at point (5,5), A with mid (4,5) scores 1 and B with mid (7,6) scores 3,
                        // so A wins. On a tie, OrderBy keeps the scan order.
                        List<SignInfo> found = new List<SignInfo>();
                        // Cleared before the search so a miss never leaves an earlier sign
                        // selected.
                        SignCurrent = null;
                        foreach (SignInfo s in Signs)
                        {
                            if (s.MinX <= x && s.MaxX >= x)
                            {
                                if (s.MinY <= y && s.MaxY >= y)
                                {
                                    found.Add(s);
                                }
                            }
                        }
                        // No box contains the point, so the caller hides the info window.
                        if (found.Count == 0) return false;
                        found = found.OrderBy(a => Math.Abs(a.MidX - x) + Math.Abs(a.MidY - y)).ToList();
                        SignCurrent = found.First();
                        return true;
                    }
                    catch (System.Exception ex) { LogUtility.Log("labelcmds - GetBlock: " + ex.Message); }
                    return false;
                }

                /// <summary>
                /// A plain record of one cached sign: its id, display texts, and the extents box
                /// with its centre.
                /// </summary>
                public class SignInfo
                {
                    public ObjectId SignId { get; set; }
                    public string Alignment { get; set; }
                    public string Assembly { get; set; }
                    public string PanelName { get; set; }
                    public List<string> PayItems { get; set; }
                    public string Size { get; set; }
                    public string State { get; set; }
                    public string Station { get; set; }
                    public double MinX { get; set; }
                    public double MidX { get; set; }
                    public double MaxX { get; set; }
                    public double MinY { get; set; }
                    public double MidY { get; set; }
                    public double MaxY { get; set; }
                }
            }
        }

        /// <summary>
        /// Moves an existing label with the cursor during one pick prompt and leaves it at the
        /// picked point.
        /// </summary>
        public class LabelPlaceJig
        {
            ObjectId labelId;
            Point3d BasePt = new Point3d(0, 0, 0);
            public LabelPlaceJig(ObjectId _labelId)
            {
                // Only the label's id is kept; each move reopens the label from it.
                labelId = _labelId;

            }

            /// <summary>
            /// Same PointMonitor hooking as LabelSelectJig.Run. The label follows ComputedPoint
            /// until the entity pick ends, and insertPoint gets the picked point, or the origin on
            /// a non-OK prompt.
            /// </summary>
            public string Run(ref Point3d insertPoint)
            {
                try
                {
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor += PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;

                    PromptEntityOptions peo = new PromptEntityOptions("\nPlace label: ");
                    PromptEntityResult res = Active.Editor.GetEntity(peo);
                    if (res.Status != PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }
                    insertPoint = res.PickedPoint;
                    // The final move uses the picked point itself rather than the last
                    // ComputedPoint.
                    UpdatePosition(res.PickedPoint);
 
                    return string.Empty;
                }
                catch (System.Exception ex) { LogUtility.Log("labelcmds - Run: " + ex.Message); }
                finally
                {
                    // Unhooks the monitor on every exit so the label stops following the cursor.
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;
                }
                return string.Empty;
            }

            internal void PointMonitor(System.Object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Translates the label so its LabelLocation lands on the point; location (10,10) and
            /// point (12,15) give a move of (2,5). Each call opens, moves and commits in its own
            /// open-close transaction, so every cursor step is written at once.
            /// </summary>
            internal void UpdatePosition(Point3d point)
            {
                try
                {
                    using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        Label label = (Label)t.GetObject(labelId, OpenMode.ForWrite);

                        Vector3d vecMove = point - label.LabelLocation;
                        Matrix3d moveMatrix = Matrix3d.Displacement(vecMove);

                        label.TransformBy(moveMatrix);

                        t.Commit();
                    }
                }
                catch (System.Exception ex) { LogUtility.Log("labelcmds - UpdatePosition: " + ex.Message); }
            }
        }
        #endregion

        #region Draw Labels

        /// <summary>
        /// Places a single "&lt;n&gt; EA" label for a picked panel, where n is the number of
        /// connectors that Connector.GetPanelConnectorIds returns for it.
        /// </summary>
        [CommandMethod("FDOTPOSTLABELCOUNT")]
        static public void CreatePostLabelCount()
        {
            int autoSnapValue = int.Parse(AcadApp.GetSystemVariable("AUTOSNAP").ToString());

            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // Gated by the same panel label settings as FDOTPANELLABEL, even though the
                    // count label uses none of those parts.
                    if (Properties.Settings.Default.userLabelPanelName == false &&
                        Properties.Settings.Default.userLabelPanelSize == false &&
                        Properties.Settings.Default.userLabelPanelState == false)
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw.", false);
                        tr.Commit();
                        return;
                    }

                    AcadApp.SetSystemVariable("AUTOSNAP", 0);
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                    ObjectId signId = ObjectId.Null;
                    //label panel contextId set when using PELTELIN Signs Manager
                    if (PeltelinSigns.contextId.IsNull)
                    {
                        Point3d picked = new Point3d();
                        //jig shows sign details as window is moved, picking was difficult when sign was under dialog even though .Hide() was used.
                        LabelSelectJig selectPnlJig = new LabelSelectJig(true);
                        string msg = selectPnlJig.Run(ref picked);
                        selectPnlJig.Finished();
                        // The origin from Run means no pick, and the command ends without a
                        // re-post.
                        if (picked.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(msg)) PeltelinSigns.DisplayMessage(msg, false);
                            return;
                        }
                        if (selectPnlJig.SignId.IsNull)
                        {
                            PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                            return;
                        }
                        signId = selectPnlJig.SignId;
                    }
                    else signId = PeltelinSigns.contextId;

                    if (!PeltelinSigns.ContainsXrecord(signId, "Panel"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                        return;
                    }

                    // Zero connectors still produces a "0 EA" label.
                    List<ObjectId> connIds = Connector.GetPanelConnectorIds(signId);
                    int connCount = connIds.Count();

                    TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(signId, "Panel");
                    List<string> payItems = new List<string>();
                    payItems.Add(typedValues[3].Value.ToString());
                    // Slot 0 of the panel xrecord is passed on as the group name for the new
                    // label.
                    string panelSize = typedValues[0].Value.ToString();

                    // The boolean result is not checked, so the transaction is committed and the
                    // command re-posted even when placement is cancelled.
                    DrawC3DPostLabelCount(signId, connCount, panelSize);

                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                // Logged only; the catch return skips the re-post.
                LogUtility.Log("labelcmds - CreatePanelLabelCount: " + ex.Message);
                return;
            }
            finally
            {
                // Restores AUTOSNAP and clears contextId on every exit.
                AcadApp.SetSystemVariable("AUTOSNAP", autoSnapValue);
                PeltelinSigns.contextId = ObjectId.Null;
            }
            ((Autodesk.AutoCAD.Interop.IAcadDocument)Active.AcadDocument).PostCommand("FDOTPOSTLABELCOUNT" + "\n");
        }

        /// <summary>
        /// Labels one post. Post size, pay items, station and state come from the "Post" xrecord,
        /// the block's xdata and PeltelinSigns.GetStation, and DrawC3DLabel places the label.
        /// </summary>
        [CommandMethod("FDOTPOSTLABEL")]
        static public void CreatePostLabel()
        {
            int autoSnapValue = int.Parse(AcadApp.GetSystemVariable("AUTOSNAP").ToString());
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // With all three post parts off it returns at once, without a message and
                    // before AUTOSNAP changes; the finally block still runs.
                    if (Properties.Settings.Default.userLabelPostPayItem == false &&
                        Properties.Settings.Default.userLabelPostStation == false &&
                        Properties.Settings.Default.userLabelPostState == false) return;

                    AcadApp.SetSystemVariable("AUTOSNAP", 0);
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                    ObjectId signId = ObjectId.Null;
                    //label panel contextId set when using PELTELIN Signs Manager
                    if (PeltelinSigns.contextId.IsNull)
                    {
                        //jig shows sign details as window is moved, picking was difficult when sign was under dialog even though .Hide() was used.
                        Point3d picked = new Point3d();
                        // false selects post mode, so only blocks with a "Post" xrecord can be
                        // hit.
                        LabelSelectJig selectPostJig = new LabelSelectJig(false);
                        string msg = selectPostJig.Run(ref picked);
                        selectPostJig.Finished();

                        if (picked.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(msg)) PeltelinSigns.DisplayMessage(msg, false);
                            return;
                        }
                        if (selectPostJig.SignId.IsNull)
                        {
                            PeltelinSigns.DisplayMessage("Not a valid post.", false);
                            return;
                        }
                        signId = selectPostJig.SignId;
                    }
                    else signId = PeltelinSigns.contextId;

                    // Also validates a contextId handed over by the Signs Manager.
                    if (!PeltelinSigns.ContainsXrecord(signId, "Post"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid post.", false);
                        return;
                    }
                    TypedValue[] typedValues = PeltelinSigns.GetXrecordValues(signId, "Post");
                    List<string> payItems = new List<string>();
                    payItems.Add(typedValues[1].Value.ToString());    //first is base pay item
                    {
                        // Adds extra pay items from indexes 10, 12, 14 and so on. Each is turned
                        // to text with TypedValue.ToString, which gives "(code,value)", and the
                        // "(1," prefix and every ")" are stripped. A text value ABC at index 10
                        // becomes ABC; values with other codes keep their prefix.
                        int index = 0;
                        string payitem = "";
                        foreach (TypedValue v in typedValues)           //combined with the other pay items  //Optimzed Bridge Pay Item: @3(1,            
                        {
                            if (index > 9 && index % 2 == 0)
                            {
                                payitem = v.ToString().Replace("(1,", ""); //gets rid of the 1 is second value
                                payitem = payitem.Replace(")", "");
                                payItems.Add(payitem);
                            }
                            index++;
                        }
                    }
                    // final second and third pay items from entity manager... optimize for duplicated names
                    GetEntityManagerPayItems(signId, ref payItems);

                    // Slot 0 goes to DrawC3DLabel as the group name; slot 4 is the state code.
                    string postSize = typedValues[0].Value.ToString();
                    string labelState = PeltelinSigns.appSettings.GetLabelStateText(typedValues[4].Value.ToString());
                    // GetStation's text is used as given here; rounding to decimal places happens
                    // later in DrawC3DLabel.
                    string stationValue = PeltelinSigns.GetStation(signId);

                    // Same second check as for panels: pay items and station off plus a blank
                    // state means nothing to draw.
                    if (!Properties.Settings.Default.userLabelPostPayItem &&
                        !Properties.Settings.Default.userLabelPostStation &&
                        string.IsNullOrWhiteSpace(labelState))
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw: State is blank for post.", false); 
                        return;
                    }

                    // The prefix makes the station line longer than 5 characters, so 1234.567
                    // becomes STA. 1234.567 and an empty station becomes STA. N/A.
                    if (stationValue.Trim().Length > 0) stationValue = "STA. " + stationValue;
                    else stationValue = "STA. N/A";

                    // Same replace-with-warning step as for panels.
                    List<ObjectId> labelIds = PeltelinSigns.GetLabels(signId);
                    if (labelIds.Count() != 0)
                    {
                        if (Properties.Settings.Default.userLabelWarning)
                        {
                            DialogResult dr =
                            MessageBox.Show("Placing label will delete " + labelIds.Count().ToString() + " existing label(s).  Continue?", "Warning", MessageBoxButtons.OKCancel);
                            if (dr != DialogResult.OK) return;
                        }
                    }

                    // The station text is the second line and postSize is the group name. A false
                    // result returns without Commit.
                    if (!DrawC3DLabel(payItems, stationValue, labelState, false, false, postSize, ObjectId.Null, signId, labelIds)) return;

                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("labelcmds - CreatePostLabel: " + ex.Message);
                return;
            }
            finally
            {
                // Restores AUTOSNAP and clears contextId on all exits.
                AcadApp.SetSystemVariable("AUTOSNAP", autoSnapValue);
                PeltelinSigns.contextId = ObjectId.Null;
            }

            ((Autodesk.AutoCAD.Interop.IAcadDocument)Active.AcadDocument).PostCommand("FDOTPOSTLABEL" + "\n");
        }

        /// <summary>
        /// Wraps a single id for the collection overload.
        /// </summary>
        private static void AddLabelToGroup(string groupName, ObjectId objId)
        {
            ObjectIdCollection objIds = new ObjectIdCollection();
            objIds.Add(objId);
            AddLabelToGroup(groupName, objIds);
        }

        /// <summary>
        /// Appends the ids to the first group whose name matches exactly. If no group has that
        /// name, nothing is added and no group is created.
        /// </summary>
        private static void AddLabelToGroup(string groupName, ObjectIdCollection objIds)
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    DBDictionary groupDict = (DBDictionary)t.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);
                    foreach (DBDictionaryEntry entry in groupDict)
                    {
                        Group group = (Group)t.GetObject(entry.Value, OpenMode.ForRead);
                        if (group.Name == groupName)
                        {
                            // The group is reopened for write only after the name matches, so the
                            // others stay read-only.
                            group = (Group)t.GetObject(entry.Value, OpenMode.ForWrite);
                            group.Append(objIds);
                            break;
                        }
                    }
                    t.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - AddLabelToGroup: " + ex.Message); }
        }

        /// <summary>
        /// Fills the builder's lines in a fixed order: name or pay item lines, then size or
        /// station, then state, each only if its setting is on and its text is present. For
        /// example, a panel with pay items A and B, a size set and a blank state gives A rounded, B
        /// rectangle, then size with no shape.
        /// </summary>
        private static void InitializeC3DLabelStyleProperties(ref C3DLabelStyleBuilder csb, List<string> sNameOrPI, string sSizeOrStation, string sLabelState, bool isPanel)
        {
            try
            {
                // The list is replaced, so any lines already on the builder are dropped.
                csb.LabelLines = new List<C3DLabelStyleBuilder.LabelLine>();
                csb.IsPanel = isPanel;

                bool addLabel1;
                // An empty name or pay item list suppresses the first group of lines whatever the
                // setting says.
                if (sNameOrPI.Count > 0 &&
                    ((isPanel && Properties.Settings.Default.userLabelPanelName) || 
                    (!isPanel && Properties.Settings.Default.userLabelPostPayItem))) addLabel1 = true;
                else addLabel1 = false;
                bool addLabel2;
                if (!string.IsNullOrWhiteSpace(sSizeOrStation) &&
                    ((isPanel && Properties.Settings.Default.userLabelPanelSize) ||
                    (!isPanel && Properties.Settings.Default.userLabelPostStation))) addLabel2 = true;
                else addLabel2 = false;
                bool addLabel3;
                if (!string.IsNullOrWhiteSpace(sLabelState) &&
                    ((isPanel && Properties.Settings.Default.userLabelPanelState) ||
                    (!isPanel && Properties.Settings.Default.userLabelPostState))) addLabel3 = true;
                else addLabel3 = false;

                if (addLabel1)
                {
                    bool first = true;
                    foreach (string pi in sNameOrPI)
                    {
                        // Only the first line of a panel is rounded; every post pay item line and
                        // every later panel line is a rectangle.
                        if (isPanel && first)  //panel is first so has rounded shape
                        {
                            csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(pi, ROUNDED));
                            first = false;
                        }
                        else csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(pi, RECTANGLE));
                    }
                }
                if (addLabel2) csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(sSizeOrStation, NOSHAPE));
                if (addLabel3) csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(sLabelState, NOSHAPE));
                // The shapes flag, drag side and spacing all feed into GetLabelName, so changing
                // any of them yields a different style name.
                csb.AddShapes = Properties.Settings.Default.userAddLabelShapes;
                // Drag is true only for the exact setting text "Left".
                csb.Drag = Properties.Settings.Default.userLabelDrag == "Left" ? true : false;
                if (isPanel) csb.Spacing = Properties.Settings.Default.userLabelPanelSpacing;
                else csb.Spacing = Properties.Settings.Default.userLabelPostSpacing;
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - InitializeC3DLabelStyleProperties: " + ex.Message); }
        }

        /// <summary>
        /// Builds a one-line label "&lt;n&gt; EA" (3 connectors give "3 EA"), reuses or creates its
        /// style, creates it at the origin on the post-count layer, and lets the user drag it into
        /// place. Unlike DrawC3DLabel it adds no sign xrecord and erases no older labels.
        /// </summary>
        private static bool DrawC3DPostLabelCount(ObjectId entityId, int numberOfConnectors, string groupName)
        {
            // isPanel is fixed true, so the style name and layer rules follow the panel branch.
            bool isPanel = true;
            try
            {
                C3DLabelStyleBuilder csb = new C3DLabelStyleBuilder();
                csb.LabelLines = new List<C3DLabelStyleBuilder.LabelLine>();
                csb.IsPanel = isPanel;
                string label = String.Format("{0} EA", numberOfConnectors);
                csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(label, NOSHAPE));

                if (csb.LabelLines.Count == 0) return false;
                ObjectId id = ObjectId.Null;
                List<string> layerList = LayerList();
                string name = GetLabelName(csb, isPanel, layerList);
                // A style with the derived name is reused; otherwise the builder creates one under
                // that name.
                if (Active.NoteLabelStyles.Contains(name)) id = GetLabelStyleId(name);  //style may have been made per placement on different layer
                else id = csb.CreateSignsLabelStyle(name);
                if (id.IsNull) return false;

                SetLabelStyleProperties(id, isPanel, layerList);
                ObjectId newLabelId = NoteLabel.Create(Point3d.Origin, id, ObjectId.Null);
                // With isPanel true, SetLabelLayer uses the layer passed here, the post count
                // layer setting, or 0 if the drawing lacks it.
                SetLabelLayer(newLabelId, isPanel, layerList, Properties.Settings.Default.userLabelPostCountLayer);
                OverrideText(csb, newLabelId);

                Point3d insertPoint = new Point3d();
                LabelPlaceJig placeId = new LabelPlaceJig(newLabelId);
                string msg = placeId.Run(ref insertPoint);
                // A cancelled placement erases the label that was just created.
                if (insertPoint.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(msg)) PeltelinSigns.DisplayMessage(msg, false);
                    RemoveLabels(new List<ObjectId> { newLabelId });
                    return false;
                }

                // Grouping requires a non-blank group name and the group-panels setting.
                if (!string.IsNullOrWhiteSpace(groupName) && Properties.Settings.Default.userGroupPanels) AddLabelToGroup(groupName, newLabelId);
                Active.Editor.Regen();
                return true;
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - DrawC3DLabelCount: " + ex.Message); }
            return false;
        }

        /// <summary>
        /// Shared drawing path for panel and post labels. It rounds the station if asked, builds
        /// the lines, gets a style by derived name, and creates the note label with its layer, text
        /// and sign link. It then drags the label into place, and only after that erases older
        /// labels and groups the new one. It returns false when nothing is drawn or the user
        /// cancels.
        /// </summary>
        private static bool DrawC3DLabel(List<string> sNameOrPI, string sSizeOrStation, string sLabelState, bool isPanel, bool isXref, string groupName,
            ObjectId xrefId, ObjectId signId, List<ObjectId> labelIds)
        {
            try
            {
                //round off station to specified decimal places
                if (!isPanel && Properties.Settings.Default.userLabelPostStation && sSizeOrStation.Length > 5)
                {
                    // Rounding applies only to post station text longer than 5 characters.
                    // "Request" asks each time; any other setting value is used as it stands.
                    string decimalChoice = Properties.Settings.Default.userDecimalPlaces;
                    if (decimalChoice == "Request")
                    {
                        PromptResult pr = null;
                        PromptKeywordOptions pkoIsPanel = new PromptKeywordOptions("\nSelect number of decimal places for station:");
                        pkoIsPanel.Keywords.Add("0");
                        pkoIsPanel.Keywords.Add("2");
                        pkoIsPanel.AllowArbitraryInput = false;
                        pkoIsPanel.AllowNone = false;
                        pr = Active.Editor.GetKeywords(pkoIsPanel);
                        // Cancelling the keyword prompt draws nothing.
                        if (pr.Status == PromptStatus.Cancel) return false;
                        decimalChoice = pr.StringResult;
                    }
                    // Only a period after index 5 counts, which skips the one in the STA. prefix.
                    // For STA. 1234.567 the period is at 9: choice 0 gives STA. 1234 and choice 2
                    // gives STA. 1234.56. With two or fewer decimals, choice 2 leaves the text
                    // alone.
                    int lastPeriod = sSizeOrStation.LastIndexOf('.');
                    if (lastPeriod > 5)
                    {
                        if (decimalChoice == "0") sSizeOrStation = sSizeOrStation.Remove(lastPeriod);
                        else if (decimalChoice == "2" && lastPeriod < sSizeOrStation.Length - 3) sSizeOrStation = sSizeOrStation.Remove(lastPeriod + 3);
                    }
                }

                C3DLabelStyleBuilder csb = new C3DLabelStyleBuilder();
                InitializeC3DLabelStyleProperties(ref csb, sNameOrPI, sSizeOrStation, sLabelState, isPanel);
                // No lines means every part was switched off or blank, so nothing is created.
                if (csb.LabelLines.Count == 0) return false;
                ObjectId id = ObjectId.Null;
                List<string> layerList = LayerList();
                // Labels with the same layout share one style; their text differs only through the
                // overrides set below.
                string name = GetLabelName(csb, isPanel, layerList);
                if (Active.NoteLabelStyles.Contains(name)) id = GetLabelStyleId(name);  //style may have been made per placement on different layer
                else id = csb.CreateSignsLabelStyle(name);
                // A null id from either lookup or creation stops here, before any label exists.
                if (id.IsNull) return false;

                // Style properties are reapplied even to a reused style, so the current layer and
                // text style settings take effect.
                SetLabelStyleProperties(id, isPanel, layerList);
                // The label starts at the origin, and LabelPlaceJig then moves it under the
                // cursor.
                ObjectId newLabelId = NoteLabel.Create(Point3d.Origin, id, ObjectId.Null);
                string selectedLayer = isPanel ? Properties.Settings.Default.userLabelPanelLayer : Properties.Settings.Default.userLabelPostLayer;
                SetLabelLayer(newLabelId, isPanel, layerList, selectedLayer);
                OverrideText(csb, newLabelId);
                // The label is linked to its sign through an extension dictionary xrecord before
                // it is placed.
                AddLabelXrecord(newLabelId, signId, isXref, xrefId);

                Point3d insertPoint = new Point3d();
                LabelPlaceJig placeId = new LabelPlaceJig(newLabelId);
                string msg = placeId.Run(ref insertPoint);
                // The origin means the placement prompt was cancelled, so the new label is erased
                // and older labels stay.
                if (insertPoint.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(msg)) PeltelinSigns.DisplayMessage(msg, false);
                    RemoveLabels(new List<ObjectId> { newLabelId });
                    return false;
                }

                // Existing labels are erased only once the new one is placed. The erase runs in
                // its own open-close transaction, which is separate from the caller's transaction.
                RemoveLabels(labelIds);

                // Xref labels are never grouped.
                if (!string.IsNullOrWhiteSpace(groupName) && !isXref && Properties.Settings.Default.userGroupPanels) AddLabelToGroup(groupName, newLabelId);
                // Regenerates so the new label and its overridden text are redrawn.
                Active.Editor.Regen();
                return true;
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - DrawC3DLabel: " + ex.Message); }
            return false;
        }

        /// <summary>
        /// Derives a style name from every setting that shapes the style, joined by ¦. The parts
        /// are zzFSL, Panel or Post, shapes T/F, the text style cut to 100 characters, the label
        /// layer (or 0 if missing), spacing, drag T/F, and one letter per line. Example: panel,
        /// shapes on, style Standard, missing layer, drag off, lines rounded then plain gives
        /// zzFSL¦Panel¦T¦Standard¦0¦&lt;spacing&gt;¦F¦O¦N.
        /// </summary>
        private static string GetLabelName(C3DLabelStyleBuilder csb, bool isPanel, List<string> layerList)
        {
            try
            {
                string name = "zzFSL";
                if (isPanel)
                {
                    name += "¦Panel";
                    if (csb.AddShapes) name += "¦T";
                    else name += "¦F";
                    // Longer text style names are cut to their first 100 characters, which keeps
                    // the name length bounded.
                    if (Properties.Settings.Default.userLabelTextStyle.Length <= 100) name += "¦" + Properties.Settings.Default.userLabelTextStyle;
                    else name += "¦" + Properties.Settings.Default.userLabelTextStyle.Substring(0,100);
                    if (layerList.Contains(Properties.Settings.Default.userLabelPanelLayer)) name += "¦" + Properties.Settings.Default.userLabelPanelLayer;
                    else name += "¦0";
                    name += "¦" + csb.Spacing.ToString();
                    if (csb.Drag) name += "¦T";
                    else name += "¦F";
                    foreach (C3DLabelStyleBuilder.LabelLine ll in csb.LabelLines)
                    {
                        // Letters follow the shape codes: N for NOSHAPE, O for ROUNDED, R for
                        // anything else.
                        if (ll.ShapeType == NOSHAPE) name += "¦N";
                        else if (ll.ShapeType == ROUNDED) name += "¦O";
                        else name += "¦R";
                    }
                }
                else
                {
                    name += "¦Post";
                    if (csb.AddShapes) name += "¦T";
                    else name += "¦F";
                    if (Properties.Settings.Default.userLabelTextStyle.Length <= 100) name += "¦" + Properties.Settings.Default.userLabelTextStyle;
                    else name += "¦" + Properties.Settings.Default.userLabelTextStyle.Substring(0, 100);
                    if (layerList.Contains(Properties.Settings.Default.userLabelPostLayer)) name += "¦" + Properties.Settings.Default.userLabelPostLayer;
                    else name += "¦0";
                    name += "¦" + csb.Spacing.ToString();
                    if (csb.Drag) name += "¦T";
                    else name += "¦F";
                    foreach (C3DLabelStyleBuilder.LabelLine ll in csb.LabelLines)
                    {
                        if (ll.ShapeType == NOSHAPE) name += "¦N";
                        else if (ll.ShapeType == ROUNDED) name += "¦O";
                        else name += "¦R";
                    }
                }
                return name;
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - GetLabelName: " + ex.Message); }
            // An exception yields an empty name, which then goes on to the style lookup or
            // creation.
            return string.Empty;
        }

        /// <summary>
        /// Appends pay items found in the block reference's xdata. Any value whose text contains
        /// PayItem= and is longer than 8 characters contributes the text after its first 8
        /// characters, so PayItem=ABC adds ABC. Values already in the list are skipped, which also
        /// keeps a base pay item from repeating.
        /// </summary>
        internal static void GetEntityManagerPayItems(ObjectId blockId, ref List<string> payitems)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // The cast expects a block reference; any other entity throws and is only
                    // logged, leaving the list unchanged.
                    BlockReference blkRef = (BlockReference)tr.GetObject(blockId, OpenMode.ForRead);
                    // exit if no xdata
                    if (blkRef.XData == null)
                    {
                        tr.Commit();
                        return;
                    }
                    // loop through xdata for pay item fields
                    ResultBufferEnumerator xdataBufferEnum = blkRef.XData.GetEnumerator();
                    TypedValue val;
                    while (xdataBufferEnum.MoveNext())
                    {
                        val = xdataBufferEnum.Current;
                        string value = val.Value.ToString();
                        // An entry of exactly PayItem= with nothing after it is skipped.
                        if (!value.Contains(@"PayItem=")) continue;
                        if (value.Length <= "PayItem=".Length) continue;
                        value = value.Substring("PayItem=".Length);
                        if (!payitems.Contains(value)) payitems.Add(value);
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - GetEntityManagerPayItems: " + ex.Message); }
        }

        /// <summary>
        /// Finds a general note label style by exact name with a linear scan; returns Null when
        /// none matches or on error.
        /// </summary>
        internal static ObjectId GetLabelStyleId(string labelName)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    LabelStyleCollection labStyles = Active.CivilDoc.Styles.LabelStyles.GeneralNoteLabelStyles;

                    foreach (ObjectId id in labStyles)
                    {
                        LabelStyle ls = tr.GetObject(id, OpenMode.ForRead) as LabelStyle;
                        if (ls.Name == labelName)
                        {
                            ObjectId tmpId = ls.Id;
                            tr.Commit();
                            return tmpId;
                        }
                    }
                    tr.Commit();
                }

            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - GetLabelStyleId: " + ex.Message); }
            return ObjectId.Null;
        }

        /// <summary>
        /// Sets the style to orient to the view and to always show dragged-state content. It puts
        /// the style on the configured panel or post layer, or 0, and applies the configured text
        /// style only if the drawing has it; otherwise the text style is left unchanged.
        /// </summary>
        internal static void SetLabelStyleProperties(ObjectId styleId, bool isPanel, List<string> layerList)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    LabelStyle ls = tr.GetObject(styleId, OpenMode.ForWrite) as LabelStyle;

                    ls.Properties.Behavior.OrientationReference.Value = OrientationReferenceType.View;
                    ls.Properties.DraggedStateComponents.DisplayType.Value = LabelContentDisplayType.Always;

                    if (isPanel)
                    {
                        if (layerList.Contains(Properties.Settings.Default.userLabelPanelLayer))
                            ls.Properties.Label.Layer.Value = Properties.Settings.Default.userLabelPanelLayer;
                        else ls.Properties.Label.Layer.Value = "0";
                    }
                    else
                    {
                        if (layerList.Contains(Properties.Settings.Default.userLabelPostLayer))
                            ls.Properties.Label.Layer.Value = Properties.Settings.Default.userLabelPostLayer;
                        else ls.Properties.Label.Layer.Value = "0";
                    }

                    if (TextStylesList().Contains(Properties.Settings.Default.userLabelTextStyle))  //need to save ttf fonts with the supporing files...
                        ls.Properties.Label.TextStyle.Value = Properties.Settings.Default.userLabelTextStyle;

                    tr.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - SetLabelStyleProperties: " + ex.Message); }
        }

        /// <summary>
        /// Puts the label entity itself on a layer: for panels the layerName argument, for posts
        /// the post layer setting whatever layerName holds. A name not in layerList falls back to
        /// 0.
        /// </summary>
        internal static void SetLabelLayer(ObjectId noteId, bool isPanel, List<string> layerList, string layerName)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    NoteLabel nl = (NoteLabel)tr.GetObject(noteId, OpenMode.ForWrite);

                    if (isPanel)
                    {
                        if (layerList.Contains(layerName)) nl.Layer = layerName;
                        else nl.Layer = "0";
                    }
                    else
                    {
                        if (layerList.Contains(Properties.Settings.Default.userLabelPostLayer)) nl.Layer = Properties.Settings.Default.userLabelPostLayer;
                        else nl.Layer = "0";
                    }

                    tr.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - SetLabelLayer: " + ex.Message); }
        }

        /// <summary>
        /// Writes each label line into the text component named L1, L2 and so on by position, so
        /// component L2 gets the second line's text. Components with other names, or with numbers
        /// beyond the line count, keep the style's text.
        /// </summary>
        internal static void OverrideText(C3DLabelStyleBuilder csb, ObjectId noteId)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    NoteLabel nl = (NoteLabel)tr.GetObject(noteId, OpenMode.ForWrite);

                    ObjectIdCollection contentIds = nl.GetTextComponentIds();

                    foreach (ObjectId id in contentIds)
                    {
                        LabelStyleTextComponent lstc = (LabelStyleTextComponent)tr.GetObject(id, OpenMode.ForWrite);
                        int index = 0;
                        foreach (C3DLabelStyleBuilder.LabelLine ll in csb.LabelLines)
                        {
                            // The first line has index 0, so it matches the component L1.
                            if (lstc.Name == "L" + (index + 1).ToString())
                            {
                                nl.SetTextComponentOverride(id, ll.LabelText);
                                break;
                            }
                            index++;
                        }
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - OverrideText: " + ex.Message); }
        }

        /// <summary>
        /// Creates the label's extension dictionary and stores one xrecord that points back to the
        /// sign. It is "Sign" holding a soft pointer to the sign's handle, or for an xref
        /// "SignXref" holding the xref's handle and then the sign's.
        /// </summary>
        internal static void AddLabelXrecord(ObjectId noteId, ObjectId signId, bool isXref, ObjectId xrefId)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    //modelpanel and xref panel/post
                    NoteLabel nl = (NoteLabel)tr.GetObject(noteId, OpenMode.ForWrite);
                    // Called without checking for an existing dictionary; the only caller passes a
                    // label it has just created.
                    nl.CreateExtensionDictionary();

                    DBDictionary extDict = (DBDictionary)tr.GetObject(nl.ExtensionDictionary, OpenMode.ForWrite);
                    Xrecord xrec = new Xrecord();
                    ResultBuffer rb = new ResultBuffer();

                    Entity xrefEntity = null;
                    // The xref entity is opened only when an id is given; for the non-xref branch
                    // it stays null and unused.
                    if (!xrefId.IsNull) xrefEntity = (Entity)tr.GetObject(xrefId, OpenMode.ForRead);
                    Entity signEntity = (Entity)tr.GetObject(signId, OpenMode.ForRead);

                    if (!isXref)
                    {
                        rb.Add(new TypedValue((int)DxfCode.SoftPointerId, signEntity.Handle));  //.Handle is an object, cannost send as .ToString 
                        xrec.Data = rb;
                        extDict.SetAt("Sign", xrec);
                        // The new xrecord is registered with the transaction after SetAt gives it
                        // an owner.
                        tr.AddNewlyCreatedDBObject(xrec, true);
                    }
                    else
                    {
                        rb.Add(new TypedValue((int)DxfCode.SoftPointerId, xrefEntity.Handle));
                        rb.Add(new TypedValue((int)DxfCode.SoftPointerId, signEntity.Handle));  
                        xrec.Data = rb;
                        extDict.SetAt("SignXref", xrec);
                        tr.AddNewlyCreatedDBObject(xrec, true);
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - AddLabelXrecord: " + ex.Message); }
        }
        
        /// <summary>
        /// Erases every listed entity in one open-close transaction; an empty list commits an empty
        /// transaction. An exception on any id skips Commit and is logged.
        /// </summary>
        internal static void RemoveLabels(List<ObjectId> labelIds)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    foreach (ObjectId id in labelIds)
                    {
                        Entity ent = (Entity)tr.GetObject(id, OpenMode.ForWrite);
                        ent.Erase();
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - RemoveLabels: " + ex.Message); }
        }


        /// <summary>
        /// Appends the second value of the entity's "PostCombined" extension dictionary xrecord;
        /// with no extension dictionary or no such entry the list is unchanged.
        /// </summary>
        internal static void GetCombinedPayItemNames(ObjectId entityId, ref List<string> names)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Entity ent = (Entity)tr.GetObject(entityId, OpenMode.ForRead);
                    ObjectId extDictId = ent.ExtensionDictionary;
                    if (!extDictId.IsNull)
                    {
                        DBDictionary xdict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead);
                        if (xdict.Contains("PostCombined"))
                        {
                            Xrecord xrec = (Xrecord)tr.GetObject(xdict.GetAt("PostCombined"), OpenMode.ForRead);
                            TypedValue[] typedValues = xrec.Data.AsArray();
                            // Index 1 is read, so an xrecord with fewer than two values throws and
                            // is logged.
                            names.Add(typedValues[1].Value.ToString());
                        }
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex) { LogUtility.Log("labelcmds - GetCombinedPayItemNames: " + ex.Message); }
        }
        #endregion

        /// <summary>
        /// Shape codes for label lines. GetLabelName writes them as R, O and N, and
        /// InitializeC3DLabelStyleProperties uses ROUNDED only for a panel's first line.
        /// </summary>
        private static int RECTANGLE = 2;
        private static int ROUNDED = 1;
        private static int NOSHAPE = 0;
    }
}
