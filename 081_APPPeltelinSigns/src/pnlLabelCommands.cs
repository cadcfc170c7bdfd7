/*
 * Places Civil 3D general note labels for sign panels and posts, and prints the Xrecord values
 * stored on panels, posts and connectors. A label command gets its sign in one of two ways: it
 * takes PeltelinSigns.contextId when that is set, or it lets the user pick through LabelSelectJig,
 * which caches every panel or post block with its extents and shows a floating info window under
 * the cursor. The command then reads the sign's "Panel" or "Post" Xrecord and hands text lines to
 * DrawC3DLabel. DrawC3DLabel builds a style name from the user settings, reuses or creates that
 * note label style, creates the label at the origin, sets its layer and text, and links it back to
 * the sign. It then lets the user drag the label into place with LabelPlaceJig before erasing
 * older labels and grouping the new one. AUTOSNAP and contextId are restored in every command's
 * finally block, and a command that completes re-posts itself so the user can label the next sign.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using APP.PeltelinSigns.Forms;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Colors;
using System.IO;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace APP.PeltelinSigns
{
    public static partial class pnlLabelCommands
    {
        /// <summary>
        /// Prompts for one entity and prints every value of its "Panel" Xrecord to the command
        /// line. The transaction is only used for reading and is disposed without a commit, so
        /// nothing in the drawing changes.
        /// </summary>
        [CommandMethod("FDOTPANELXDATA")]
        public static void ReadPanelXData()
        {
            // The leading newline starts the prompt on a fresh command-line row instead of after
            // earlier output.
            PromptEntityOptions promptEntityOptions = new PromptEntityOptions(System.Environment.NewLine + "Select Panel: ");
            promptEntityOptions.SetRejectMessage("Must select panel.");
            // Any status other than OK, such as Escape or an empty pick, skips the whole body and
            // prints nothing.
            PromptEntityResult promptEntityResult = Active.Editor.GetEntity(promptEntityOptions);
            if (promptEntityResult.Status == PromptStatus.OK)
            {
                using (Active.Database.TransactionManager.StartTransaction())
                {
                    Utils.SetFocusToDwgView();

                    // get panel Xrecords on selected item
                    List<TypedValue> typedValues = PeltelinSigns.GetXrecordValues(promptEntityResult.ObjectId, "Panel").ToList();

                    Active.InfoMessage(System.Environment.NewLine);
                    foreach (TypedValue tv in typedValues)
                    {
                        // tv is a TypedValue struct, so GetType().Name yields the same type name
                        // on every row; only the value part differs between rows.
                        Active.InfoMessage(string.Format("{0} {1}", tv.GetType().Name + ">>", tv.ToString())); 
                    }
                }
            }
        }

        /// <summary>
        /// Works like the panel dump but reads the "Post" Xrecord and prefixes each row with
        /// "&gt;&gt; " instead of the type name.
        /// </summary>
        [CommandMethod("FDOTPOSTXDATA")]
        public static void ReadPostXData()
        {
            PromptEntityOptions promptEntityOptions = new PromptEntityOptions(System.Environment.NewLine + "Select Post: ");
            promptEntityOptions.SetRejectMessage("Must select post.");
            PromptEntityResult promptEntityResult = Active.Editor.GetEntity(promptEntityOptions);
            if (promptEntityResult.Status == PromptStatus.OK)
            {
                using (Active.Database.TransactionManager.StartTransaction())
                {
                    Utils.SetFocusToDwgView();

                    // get posts Xrecords on selected item
                    List<TypedValue> typedValues = PeltelinSigns.GetXrecordValues(promptEntityResult.ObjectId, "Post").ToList();

                    Active.InfoMessage(System.Environment.NewLine);
                    foreach (TypedValue tv in typedValues)
                    {
                        Active.InfoMessage(string.Format("{0} {1}", ">> ", tv.ToString()));
                    }
                }
            }
        }

        /// <summary>
        /// Same pattern for the "Connector" Xrecord, with each value printed bare and no prefix.
        /// </summary>
        [CommandMethod("FDOTCONNECTORXDATA")]
        public static void ReadConnectorData()
        {
            PromptEntityOptions promptEntityOptions = new PromptEntityOptions(System.Environment.NewLine + "Select Connector: ");
            promptEntityOptions.SetRejectMessage("Must select connector.");
            PromptEntityResult promptEntityResult = Active.Editor.GetEntity(promptEntityOptions);
            if (promptEntityResult.Status == PromptStatus.OK)
            {
                using (Active.Database.TransactionManager.StartTransaction())
                {
                    Utils.SetFocusToDwgView();
                    List<TypedValue> typedValues = PeltelinSigns.GetXrecordValues(promptEntityResult.ObjectId, "Connector").ToList();
                    Active.InfoMessage(System.Environment.NewLine);
                    foreach (TypedValue tv in typedValues)
                    {
                        Active.InfoMessage(tv.ToString());
                    }
                }
            }
        }

        /// <summary>
        /// Labels one panel and then re-posts itself, so the user can keep labelling panels until
        /// an early return ends the loop. The label lines are the panel's first name value plus any
        /// combined pay item, the size, and the state text, each kept only when its user setting is
        /// on.
        /// </summary>
        [CommandMethod("FDOTPANELLABEL")]
        public static void CreatePanelLabel()
        {
            // The current AUTOSNAP value is captured before anything changes so the finally block
            // can put it back on every exit path.
            int autoSnapValue = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            try
            {
                using (Transaction transaction = Active.Database.TransactionManager.StartTransaction())
                {
                    // When all three panel label options are off there is nothing to put in a
                    // label, so the command stops before any pick. Returning here also skips the
                    // re-post below, which ends the repeat loop.
                    if (!Dralelin.Properties.Settings.Default.userLabelPanelName &&
                        !Dralelin.Properties.Settings.Default.userLabelPanelSize &&
                        !Dralelin.Properties.Settings.Default.userLabelPanelState)
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw.", false);
                        transaction.Commit();
                        return;
                    }

                    // AUTOSNAP 0 turns off snap markers and tooltips while the user hovers and
                    // picks, so only the info window follows the cursor.
                    Application.SetSystemVariable("AUTOSNAP", 0);
                    Utils.SetFocusToDwgView();

                    ObjectId signId = ObjectId.Null;
                    // A non-null contextId means the panel was chosen before the command started,
                    // so the pick jig is skipped. The finally block resets it to Null, so the
                    // re-posted run prompts for a pick again.
                    if (PeltelinSigns.contextId.IsNull)
                    {                        
                        Point3d pickPt = new Point3d();
                        // Building the jig scans the drawing for panel blocks, Run drives the
                        // pick, and Finished closes the info windows, so Finished must run even
                        // when the pick fails.
                        LabelSelectJig labelSelectJig = new LabelSelectJig(true);
                        string sError = labelSelectJig.Run(ref pickPt);
                        labelSelectJig.Finished();
                        // Run reports a cancelled or failed prompt by setting the point to the
                        // origin. A genuine pick exactly at 0,0,0 is therefore handled the same
                        // way and ends the command.
                        if (pickPt.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(sError)) { PeltelinSigns.DisplayMessage(sError, false); }
                            return;
                        }
                        // SignId is null when the picked point lies outside the placement extents
                        // of every cached panel.
                        if (labelSelectJig.SignId.IsNull)
                        {
                            PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                            return;
                        }
                        signId = labelSelectJig.SignId;
                    }
                    else
                    {
                        signId = PeltelinSigns.contextId;
                    }

                    // This check also covers the contextId path, where nothing has yet confirmed
                    // that the entity carries panel data.
                    if (!PeltelinSigns.ContainsXrecord(signId, "Panel"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                        return;
                    }

                    // get sign's payitem and force first one to be the 'name'
                    TypedValue[] tv = PeltelinSigns.GetXrecordValues(signId, "Panel");
                    List<string> nameList = new List<string>();
                    // Index 3 is added first so it becomes the first label line;
                    // InitializeC3DLabelStyleProperties draws the first line of a panel label with
                    // the rounded shape.
                    nameList.Add(tv[3].Value.ToString());
                    string assembly = tv[0].Value.ToString();
                    string size = tv[5].Value.ToString();
                    // The raw value at index 6 is mapped through the app settings to display text.
                    // An empty result means no state line will be drawn.
                    string labelState = PeltelinSigns.appSettings.GetLabelStateText(tv[6].Value.ToString());
                    // Appends the value stored in a "PostCombined" Xrecord, if the panel has one,
                    // as an extra pay item line.
                    GetCombinedPayItemNames(signId, ref nameList);

                    // Unlike the first check, this one uses the actual state text: with name and
                    // size off, a blank state would leave the label empty.
                    if (!Dralelin.Properties.Settings.Default.userLabelPanelName &&
                        !Dralelin.Properties.Settings.Default.userLabelPanelSize &&
                        string.IsNullOrWhiteSpace(labelState))
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw: State is blank for panel.", false);
                        return;
                    }

                    // These are labels already linked to this panel. They are passed to
                    // DrawC3DLabel, which erases them only after the new label has been placed.
                    List<ObjectId> labelIds = PeltelinSigns.GetLabels(signId);
                    if (labelIds.Count != 0 && Dralelin.Properties.Settings.Default.userLabelWarning)
                    {
                        // The question is asked only when the warning setting is on; otherwise
                        // existing labels are replaced silently.
                        if (MessageBox.Show("Placing label will delete " + labelIds.Count.ToString() + " existing label(s).  Continue?", "Warning", MessageBoxButtons.OKCancel) != DialogResult.OK)
                        {
                            return;
                        }
                    }

                    // A false result covers a cancelled placement, an empty line list, a missing
                    // style or a logged error. The return then skips both the commit and the
                    // re-post.
                    if (!DrawC3DLabel(nameList, size, labelState, true, false, assembly, ObjectId.Null, signId, labelIds))
                    {
                        return;
                    }

                    // Only this path leaves the try block normally, so it is the only one that
                    // reaches the re-post after the finally block.
                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                // Exceptions are written to the log and not shown to the user; returning here also
                // stops the repeat loop.
                Common.LogUtility.Log("labelcmds - CreatePanelLabel: " + ex.Message);
                return;
            }
            finally
            {
                // Runs on every exit, including early returns and logged exceptions, so AUTOSNAP
                // and contextId never stay in their temporary state.
                Application.SetSystemVariable("AUTOSNAP", autoSnapValue);
                PeltelinSigns.contextId = ObjectId.Null;
            }
            //restart command
            ((Autodesk.AutoCAD.Interop.IAcadDocument)Active.AcadDocument).PostCommand("FDOTPANELLABEL\n");
        }

        /// <summary>
        /// Tests whether a point lies inside extents using X and Y only, with the edges counted as
        /// inside. With extents (0,0)-(10,5), the point (10,2,7) returns true and (10.1,2,0)
        /// returns false. Any exception is logged and treated as outside.
        /// </summary>
        private static bool ptInsideExtents(Point3d pickPt, Extents3d ext)
        {
            try
            {
                Point2d minPt = new Point2d(ext.MinPoint.X, ext.MinPoint.Y);
                Point2d maxPt = new Point2d(ext.MaxPoint.X, ext.MaxPoint.Y);
                Point2d pt = new Point2d(pickPt.X, pickPt.Y);
                if (pt.X >= minPt.X && pt.Y >= minPt.Y && pt.X <= maxPt.X && pt.Y <= maxPt.Y) { return true; }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - ptInsideExtents: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Despite the command name, this selects a panel (LabelSelectJig(true) and the "Panel"
        /// Xrecord check) and draws a one-line label counting the panel's connectors, such as "3
        /// EA".
        /// </summary>
        [CommandMethod("FDOTPOSTLABELCOUNT")]
        public static void CreatePostLabelCount()
        {
            int autoSnapValue = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            try
            {
                using (Transaction transaction = Active.Database.TransactionManager.StartTransaction())
                {
                    // The same panel label options decide whether anything is drawn, even though
                    // the count label uses none of their text.
                    if (!Dralelin.Properties.Settings.Default.userLabelPanelName &&
                        !Dralelin.Properties.Settings.Default.userLabelPanelSize &&
                        !Dralelin.Properties.Settings.Default.userLabelPanelState)
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw.", false);
                        transaction.Commit();
                        return;
                    }

                    Application.SetSystemVariable("AUTOSNAP", 0);
                    Utils.SetFocusToDwgView();

                    ObjectId signId = ObjectId.Null;
                    if (PeltelinSigns.contextId.IsNull)
                    {
                        Point3d pickPt = new Point3d();
                        LabelSelectJig labelSelectJig = new LabelSelectJig(true);
                        string sError = labelSelectJig.Run(ref pickPt);
                        labelSelectJig.Finished();
                        if (pickPt.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(sError)) { PeltelinSigns.DisplayMessage(sError, false); }
                            return;
                        }
                        if (labelSelectJig.SignId.IsNull)
                        {
                            PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                            return;
                        }
                        signId = labelSelectJig.SignId;
                    }
                    else
                    {
                        signId = PeltelinSigns.contextId;
                    }

                    if (!PeltelinSigns.ContainsXrecord(signId, "Panel"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                        return;
                    }

                    // The connector count is the only value that reaches the label text.
                    int numConnectors = Connector.GetPanelConnectorIds(signId).Count();

                    // get sign's payitem and force first one to be the 'name'
                    TypedValue[] tv = PeltelinSigns.GetXrecordValues(signId, "Panel");
                    List<string> nameList = new List<string>();
                    nameList.Add(tv[3].Value.ToString());
                    // Index 0 of the panel Xrecord is used as the group name that the new label
                    // may join.
                    string groupName = tv[0].Value.ToString();

                    // The returned bool is ignored, so the transaction is committed and the
                    // command re-posts even when the user cancels placement. The cancelled label
                    // is erased inside the call.
                    DrawC3DPostLabelCount(signId, numConnectors, groupName);

                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                // Logged and swallowed like the other commands, and the command is not re-posted.
                Common.LogUtility.Log("labelcmds - CreatePanelLabelCount: " + ex.Message);
                return;
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", autoSnapValue);
                PeltelinSigns.contextId = ObjectId.Null;
            }
            //restart command
            ((Autodesk.AutoCAD.Interop.IAcadDocument)Active.AcadDocument).PostCommand("FDOTPOSTLABELCOUNT\n");
        }

        /// <summary>
        /// Labels one post with its pay items, station and state, then re-posts itself. The station
        /// text is always prefixed, so the station line is never blank.
        /// </summary>
        [CommandMethod("FDOTPOSTLABEL")]
        public static void CreatePostLabel()
        {
            int autoSnapValue = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            try
            {
                using (Transaction transaction = Active.Database.TransactionManager.StartTransaction())
                {
                    // When all three post options are off, the command ends silently with no
                    // message and without re-posting.
                    if (!Dralelin.Properties.Settings.Default.userLabelPostPayItem &&
                        !Dralelin.Properties.Settings.Default.userLabelPostStation &&
                        !Dralelin.Properties.Settings.Default.userLabelPostState)
                    {
                        return;
                    }

                    Application.SetSystemVariable("AUTOSNAP", 0);
                    Utils.SetFocusToDwgView();

                    ObjectId signId = ObjectId.Null;
                    if (PeltelinSigns.contextId.IsNull)
                    {
                        Point3d pickPt = new Point3d();
                        // false makes the jig cache posts instead of panels and word its prompt
                        // for a post.
                        LabelSelectJig labelSelectJig = new LabelSelectJig(false);
                        string sError = labelSelectJig.Run(ref pickPt);
                        labelSelectJig.Finished();
                        if (pickPt.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(sError)) { PeltelinSigns.DisplayMessage(sError, false); }
                            return;
                        }
                        ObjectId postId = labelSelectJig.SignId;
                        if (postId.IsNull)
                        {
                            PeltelinSigns.DisplayMessage("Not a valid post.", false);
                            return;
                        }
                        signId = labelSelectJig.SignId;
                    }
                    else
                    {
                        signId = PeltelinSigns.contextId;
                    }

                    // Also validates the contextId path, where the entity was chosen outside this
                    // command.
                    if (!PeltelinSigns.ContainsXrecord(signId, "Post"))
                    {
                        PeltelinSigns.DisplayMessage("Not a valid post.", false);
                        return;
                    }

                    TypedValue[] tv = PeltelinSigns.GetXrecordValues(signId, "Post");
                    List<string> sNameOrPI = new List<string>();
                    // Index 1 is the first pay item line; for posts every pay item line is drawn
                    // as a rectangle.
                    sNameOrPI.Add(tv[1].Value.ToString());
                    int i = 0;
                    string item = "";
                    foreach(TypedValue value in tv)
                    {
                        // Indices 10, 12, 14 and so on are read as extra pay items. For an Xrecord
                        // of 14 values, indices 10 and 12 are added and 11 and 13 are skipped.
                        if(i > 9 && i % 2 == 0)
                        {
                            // The TypedValue text has the form "(1,text)", and stripping "(1," and
                            // ")" leaves the bare text. For example, "(1,ABC)" becomes "ABC".
                            item = value.ToString().Replace("(1,", "");
                            item = item.Replace(")", "");
                            sNameOrPI.Add(item);
                        }
                        i++;
                    }

                    // Adds pay items from the block's "PayItem=" XData entries, skipping any
                    // already in the list.
                    GetEntityManagerPayItems(signId, ref sNameOrPI);
                    string groupName = tv[0].Value.ToString();
                    // Index 4 holds the state code for posts, where panels use index 6.
                    string labelState = PeltelinSigns.appSettings.GetLabelStateText(tv[4].Value.ToString());
                    string sStation = PeltelinSigns.GetStation(signId);
                    if (!Dralelin.Properties.Settings.Default.userLabelPostPayItem &&
                        !Dralelin.Properties.Settings.Default.userLabelPostStation &&
                        string.IsNullOrWhiteSpace(labelState))
                    {
                        PeltelinSigns.DisplayMessage("Nothing to draw: State is blank for post.", false);
                        return;
                    }
                    // An empty station becomes "STA. N/A". The '.' in the prefix sits at index 3,
                    // which DrawC3DLabel's decimal trimming skips because it only acts on a dot
                    // after index 5.
                    if (sStation.Trim().Length > 0) { sStation = "STA. " + sStation; } else { sStation = "STA. N/A"; }

                    // As with panels, the old labels are erased only after the new one is placed.
                    List<ObjectId> labelIds = PeltelinSigns.GetLabels(signId);
                    if (labelIds.Count != 0 && Dralelin.Properties.Settings.Default.userLabelWarning)
                    {
                        if (MessageBox.Show("Placing label will delete " + labelIds.Count.ToString() + " existing label(s).  Continue?", "Warning", MessageBoxButtons.OKCancel) != DialogResult.OK)
                        {
                            return;
                        }
                    }

                    // The post reuses the panel drawing path, with the station in the size slot
                    // and isPanel false.
                    if (!DrawC3DLabel(sNameOrPI, sStation, labelState, false, false, groupName, ObjectId.Null, signId, labelIds))
                    {
                        return;
                    }

                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - CreatePostLabel: " + ex.Message);
                return;
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", autoSnapValue);
                PeltelinSigns.contextId = ObjectId.Null;
            }
            //restart command
            ((Autodesk.AutoCAD.Interop.IAcadDocument)Active.AcadDocument).PostCommand("FDOTPOSTLABEL\n");
        }
        
        /// <summary>
        /// Wraps a single label id in a collection so both overloads share one group lookup.
        /// </summary>
        private static void AddLabelToGroup(string groupName, ObjectId objId)
        {
            ObjectIdCollection objIds = new ObjectIdCollection();
            objIds.Add(objId);
            AddLabelToGroup(groupName, objIds);
        }

        /// <summary>
        /// Walks the drawing's group dictionary and appends the ids to the first group whose name
        /// matches exactly, then stops. If no group matches, nothing happens and no group is
        /// created.
        /// </summary>
        private static void AddLabelToGroup(string groupName, ObjectIdCollection objIds)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    DBDictionary groups = tr.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead) as DBDictionary;
                    foreach (DBDictionaryEntry g in groups)
                    {
                        // Each group is opened for read to compare names, and only the matching
                        // one is opened again for write before appending.
                        if ((tr.GetObject(g.Value, OpenMode.ForRead, false) as Group).Name == groupName)
                        {
                            (tr.GetObject(g.Value, OpenMode.ForWrite, false) as Group).Append(objIds);
                            break;
                        }
                    }
                    // Errors are logged and swallowed, so the label is still kept even if grouping
                    // fails.
                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - AddLabelToGroup: " + ex.Message);
            }
        }

        /// <summary>
        /// Shape codes stored on each label line. GetLabelName turns them into the letters R, O and
        /// N, and the style builder uses them to draw the shapes.
        /// </summary>
        private static int RECTANGLE = 2;
        private static int ROUNDED = 1;
        private static int NOSHAPE = 0;

        /// <summary>
        /// Fills the builder with label lines in a fixed order: pay items, then size or station,
        /// then state. Each section is added only when its data is present and its panel or post
        /// setting is on. A panel with names ["A","B"], size "36x36", blank state and all options
        /// on yields A rounded, B rectangle, 36x36 with no shape.
        /// </summary>
        private static void InitializeC3DLabelStyleProperties(ref C3DLabelStyleBuilder csb, List<string> sNameOrPI, string sSizeOrStation, string sLabelState, bool isPanel)
        {
            try
            {
                // A fresh list is assigned first, so the caller's LabelLines.Count check works
                // even if a later step throws and is logged.
                csb.LabelLines = new List<C3DLabelStyleBuilder.LabelLine>();
                csb.IsPanel = isPanel;

                bool userPayItem = false;
                // For panels, the name option controls every pay item line, including the combined
                // pay item added from "PostCombined".
                if (sNameOrPI.Count > 0 &&
                    ((isPanel && Dralelin.Properties.Settings.Default.userLabelPanelName) ||
                    (!isPanel && Dralelin.Properties.Settings.Default.userLabelPostPayItem)))
                {
                    userPayItem = true;
                }
                bool userSize = false;
                if (!String.IsNullOrWhiteSpace(sSizeOrStation) &&
                    ((isPanel && Dralelin.Properties.Settings.Default.userLabelPanelSize) ||
                    (!isPanel && Dralelin.Properties.Settings.Default.userLabelPostStation)))
                {
                    userSize = true;
                }
                bool userState = false;
                if (!String.IsNullOrWhiteSpace(sLabelState) &&
                    ((isPanel && Dralelin.Properties.Settings.Default.userLabelPanelState) ||
                    (!isPanel && Dralelin.Properties.Settings.Default.userLabelPostState)))
                {
                    userState = true;
                }

                if (userPayItem)
                {
                    bool first = true;
                    foreach (string name in sNameOrPI)
                    {
                        // always round the first pay item for panel
                        if ((isPanel && first))
                        {
                            csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(name, ROUNDED));
                            first = false;
                        }
                        else
                        {
                            csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(name, RECTANGLE));
                        }
                    }
                }
                if (userSize)
                {
                    csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(sSizeOrStation, NOSHAPE));
                }
                if (userState)
                {
                    csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(sLabelState, NOSHAPE));
                }

                csb.AddShapes = Dralelin.Properties.Settings.Default.userAddLabelShapes;
                // Drag is true only when the setting is exactly "Left"; any other value gives
                // false.
                csb.Drag = (Dralelin.Properties.Settings.Default.userLabelDrag == "Left" ? true : false);
                // Spacing comes from the panel or post setting and is part of the style name, so
                // changing it produces a different style.
                if (isPanel) { csb.Spacing = Dralelin.Properties.Settings.Default.userLabelPanelSpacing; }
                else { csb.Spacing = Dralelin.Properties.Settings.Default.userLabelPostSpacing; }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - InitializeC3DLabelStyleProperties: " + ex.Message);
            }
        }

        /// <summary>
        /// Draws the connector count label for a panel. It follows DrawC3DLabel but stores no link
        /// Xrecord, erases no older labels and skips decimal trimming. isPanel is true, so the
        /// style name and style layer follow the panel settings, while the label's own layer comes
        /// from the post count layer setting.
        /// </summary>
        private static bool DrawC3DPostLabelCount(ObjectId entityId, int numberOfConnectors, string groupName)
        {
            bool isPanel = true;
            try
            {
                C3DLabelStyleBuilder csb = new C3DLabelStyleBuilder();
                csb.LabelLines = new List<C3DLabelStyleBuilder.LabelLine>();
                csb.IsPanel = isPanel;
                // With 3 connectors the single line reads "3 EA", drawn without a shape.
                string sGenLabel = string.Format("{0} EA", numberOfConnectors);
                csb.LabelLines.Add(new C3DLabelStyleBuilder.LabelLine(sGenLabel, NOSHAPE));

                if (csb.LabelLines.Count == 0) { return false; }

                // get label preference name
                ObjectId labelStyleId = ObjectId.Null;
                List<string> layerList = LayerList();
                string labelName = GetLabelName(csb, isPanel, layerList);
                // The style name encodes the settings and the line shapes, so any count label with
                // the same settings reuses one style. The count itself reaches the label only
                // through OverrideText.
                if (!Active.NoteLabelStyles.Contains(labelName))
                {
                    // create one based on passed values
                    labelStyleId = csb.CreateSignsLabelStyle(labelName);
                }
                else
                {
                    // if settings exists, get label style object id
                    labelStyleId = GetLabelStyleId(labelName);
                }
                if (labelStyleId.IsNull) { return false; }

                // set style properties based off user option settings
                SetLabelStyleProperties(labelStyleId, isPanel, layerList);

                // create general note label
                ObjectId noteId = NoteLabel.Create(Point3d.Origin, labelStyleId, ObjectId.Null);

                // set layer property on general note label
                SetLabelLayer(noteId, isPanel, layerList, Dralelin.Properties.Settings.Default.userLabelPostCountLayer);

                // override general label text styles
                OverrideText(csb, noteId);

                Point3d basePt = new Point3d();
                LabelPlaceJig labelPlaceJig = new LabelPlaceJig(noteId);

                string sError = labelPlaceJig.Run(ref basePt);
                // The place jig reports a cancel by returning the origin. The label was already
                // created at the origin, so it is erased here so no stray label is left behind.
                if (basePt.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(sError)) { PeltelinSigns.DisplayMessage(sError, false); }
                    RemoveLabels(new List<ObjectId> { noteId });
                    return false;
                }

                /// add label to group
                if (!string.IsNullOrWhiteSpace(groupName) && Dralelin.Properties.Settings.Default.userGroupPanels)
                {
                    AddLabelToGroup(groupName, noteId);
                }

                // Regen redraws the view so the newly placed label shows correctly.
                Active.Editor.Regen();

                return true;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - DrawC3DLabelCount: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Creates, places and links one note label for a panel or post. It returns true only after
        /// the user places the label; every earlier failure returns false, and a cancelled
        /// placement erases the new label. labelIds are erased only after a successful placement.
        /// </summary>
        private static bool DrawC3DLabel(List<string> sNameOrPI, string sSizeOrStation, string sLabelState, bool isPanel, bool isXref, string groupName, ObjectId xrefId, ObjectId signId, List<ObjectId> labelIds)
        {
            try
            {
                // if user update post station and station value is not masked, prompt user for decimal places
                if (!isPanel && Dralelin.Properties.Settings.Default.userLabelPostStation && sSizeOrStation.Length > 5)
                {
                    string decimalPlaces = Dralelin.Properties.Settings.Default.userDecimalPlaces;
                    // With "Request", the user picks 0 or 2 on each label; any other setting value
                    // is used as stored.
                    if (decimalPlaces == "Request")
                    {
                        PromptResult decimalResult = null;
                        PromptKeywordOptions pkoGetZeroOrTwo = new PromptKeywordOptions("\nSelect number of decimal places for station:");
                        pkoGetZeroOrTwo.Keywords.Add("0");
                        pkoGetZeroOrTwo.Keywords.Add("2");
                        pkoGetZeroOrTwo.AllowArbitraryInput = false;
                        pkoGetZeroOrTwo.AllowNone = false;
                        decimalResult = Active.Editor.GetKeywords(pkoGetZeroOrTwo);

                        // Only an explicit cancel aborts; otherwise the chosen keyword becomes the
                        // decimal setting.
                        if (decimalResult.Status == PromptStatus.Cancel) { return false; }
                        decimalPlaces = decimalResult.StringResult;
                    }

                    // remove decimal from sSizeOrStation
                    int decimalAt = sSizeOrStation.LastIndexOf('.');
                    // LastIndexOf finds the last dot. Requiring an index above 5 skips the dot in
                    // the "STA. " prefix, which is at index 3.
                    if (decimalAt > 5)
                    {
                        if (decimalPlaces == "0")
                        {
                            // "STA. 12+34.5678" has its last dot at index 10, so zero decimals
                            // gives "STA. 12+34".
                            sSizeOrStation = sSizeOrStation.Remove(decimalAt);
                        }
                        else if (decimalPlaces == "2" && decimalAt < sSizeOrStation.Length - 3)
                        {
                            // With two decimals the same text has length 15, and 10 < 12, so
                            // Remove(13) keeps "STA. 12+34.56". A station that already has two or
                            // fewer decimals is left unchanged.
                            sSizeOrStation = sSizeOrStation.Remove(decimalAt + 3);
                        }
                    }
                }

                // C3D label style builder
                C3DLabelStyleBuilder csb = new C3DLabelStyleBuilder();

                // initialize properties of the label style
                InitializeC3DLabelStyleProperties(ref csb, sNameOrPI, sSizeOrStation, sLabelState, isPanel);

                // No enabled line has data, so nothing is created and the caller stops without
                // committing.
                if (csb.LabelLines.Count == 0) { return false; }
                
                // get label preference name
                ObjectId labelStyleId = ObjectId.Null;
                List<string> layerList = LayerList();
                string labelName = GetLabelName(csb, isPanel, layerList);
                // A style whose name already exists is reused; otherwise the builder creates one
                // from the current lines and settings. Because the text itself is not in the name,
                // labels with the same layout share a style.
                if (!Active.NoteLabelStyles.Contains(labelName)) 
                {
                    // create one based on passed values
                    labelStyleId = csb.CreateSignsLabelStyle(labelName);
                } 
                else 
                {
                    // if settings exists, get label style object id
                    labelStyleId = GetLabelStyleId(labelName);
                }
                // A null id means neither creating nor finding the style worked, so no label is
                // made.
                if (labelStyleId.IsNull) { return false; }

                // set style properties based off user option settings
                SetLabelStyleProperties(labelStyleId, isPanel, layerList);

                // create general note label
                ObjectId noteId = NoteLabel.Create(Point3d.Origin, labelStyleId, ObjectId.Null);

                // set layer property on general note label
                SetLabelLayer(noteId, isPanel, layerList, Dralelin.Properties.Settings.Default.userLabelPanelLayer);

                // override general label text styles
                OverrideText(csb, noteId);

                /// add xrecord data with sign/xref id
                AddLabelXrecord(noteId, signId, isXref, xrefId);

                Point3d basePt = new Point3d();
                LabelPlaceJig labelPlaceJig = new LabelPlaceJig(noteId);
                
                string sError = labelPlaceJig.Run(ref basePt);
                // On cancel, the new label is erased and labelIds are left untouched, so the
                // previous labels stay in the drawing.
                if (basePt.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(sError)) { PeltelinSigns.DisplayMessage(sError, false); }
                    RemoveLabels(new List<ObjectId> { noteId });
                    return false;
                }

                // Older labels are erased only after the new label is placed. If the user cancels
                // placement, the new label is erased instead and the old labels are kept.
                RemoveLabels(labelIds);

                /// add label to group
                if (!string.IsNullOrWhiteSpace(groupName) && !isXref && Dralelin.Properties.Settings.Default.userGroupPanels)
                {
                    AddLabelToGroup(groupName, noteId);
                }

                // Regen redraws the view so the erased and placed labels show correctly.
                Active.Editor.Regen();

                return true;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - DrawC3DLabel: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Builds the style name from the label's layout settings, joined with '¦': "zzFSL", Panel
        /// or Post, the shapes flag, the text style cut to 100 characters, the layer or "0", the
        /// spacing, the drag flag, and one letter per line. A panel with shapes on, text style
        /// Standard, a missing layer, spacing 2, no drag and lines rounded, rectangle and plain
        /// gives "zzFSL¦Panel¦T¦Standard¦0¦2¦F¦O¦R¦N". An exception returns an empty string.
        /// </summary>
        private static string GetLabelName(C3DLabelStyleBuilder csb, bool isPanel, List<string> layerList)
        {
            try
            {
                string name = "zzFSL";
                if (isPanel)
                {
                    name += "¦Panel";
                    if (csb.AddShapes) { name += "¦T"; } else { name += "¦F"; }
                    if (Dralelin.Properties.Settings.Default.userLabelTextStyle.Length <= 100) { name += "¦" + Dralelin.Properties.Settings.Default.userLabelTextStyle; }
                    else { name += "¦" + Dralelin.Properties.Settings.Default.userLabelTextStyle.Substring(0, 100); }
                    // A layer that is not in the drawing is written as "0", matching the fallback
                    // SetLabelStyleProperties applies, so the name and the style agree.
                    if (layerList.Contains(Dralelin.Properties.Settings.Default.userLabelPanelLayer)) { name += "¦" + Dralelin.Properties.Settings.Default.userLabelPanelLayer; }
                    else { name += "¦0"; }
                    name += "¦" + csb.Spacing.ToString();
                    if (csb.Drag) { name += "¦T"; } else { name += "¦F"; }
                    foreach (C3DLabelStyleBuilder.LabelLine ll in csb.LabelLines)
                    {
                        // Any shape code other than NOSHAPE and ROUNDED is written as R.
                        if (ll.ShapeType == NOSHAPE) { name += "¦N"; }
                        else if (ll.ShapeType == ROUNDED) { name += "¦O"; }
                        else { name += "¦R"; }
                    }
                }
                else
                {
                    name += "¦Post";
                    if (csb.AddShapes) { name += "¦T"; } else { name += "¦F"; }
                    if (Dralelin.Properties.Settings.Default.userLabelTextStyle.Length <= 100) { name += "¦" + Dralelin.Properties.Settings.Default.userLabelTextStyle; }
                    else { name += "¦" + Dralelin.Properties.Settings.Default.userLabelTextStyle.Substring(0, 100); }
                    if (layerList.Contains(Dralelin.Properties.Settings.Default.userLabelPostLayer)) { name += "¦" + Dralelin.Properties.Settings.Default.userLabelPostLayer; }
                    else { name += "¦0"; }
                    name += "¦" + csb.Spacing.ToString();
                    if (csb.Drag) { name += "¦T"; } else { name += "¦F"; }
                    foreach (C3DLabelStyleBuilder.LabelLine ll in csb.LabelLines)
                    {
                        if (ll.ShapeType == NOSHAPE) { name += "¦N"; }
                        else if (ll.ShapeType == ROUNDED) { name += "¦O"; }
                        else { name += "¦R"; }
                    }
                }
                return name;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - GetLabelName: " + ex.Message);
            }
            return string.Empty;
        }

        /// <summary>
        /// Adds pay items found in the block reference's XData to the list. Each value whose text
        /// contains "PayItem=" and is longer than eight characters loses its first eight
        /// characters, the length of that marker, so "PayItem=ABC" adds "ABC". Values already in
        /// the list are skipped.
        /// </summary>
        internal static void GetEntityManagerPayItems(ObjectId blockId, ref List<string> payitems)
        {
            try
            {
                using (Transaction transaction = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // The direct cast throws if the id is not a block reference; the exception is
                    // logged and the list is left as it was.
                    BlockReference blockReference = (BlockReference)transaction.GetObject(blockId, OpenMode.ForRead);

                    // An entity without XData is not an error; the list is simply returned
                    // unchanged.
                    if (blockReference.XData == null)
                    {
                        transaction.Commit();
                        return;
                    }

                    ResultBufferEnumerator rbEnum = blockReference.XData.GetEnumerator();
                    while (rbEnum.MoveNext())
                    {
                        TypedValue item = rbEnum.Current;
                        string data = item.Value.ToString();
                        if(data.Contains("PayItem=") && data.Length > 8)
                        {
                            data = data.Substring(8);
                            if (!payitems.Contains(data)) { payitems.Add(data); }                            
                        }                        
                    }
                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - GetEntityManagerPayItems: " + ex.Message);
            }
        }

        /// <summary>
        /// Scans the general note label styles for an exact, case-sensitive name match and returns
        /// the first hit. It returns ObjectId.Null when there is no match or an error is logged.
        /// </summary>
        internal static ObjectId GetLabelStyleId(string labelName)
        {
            try
            {
                using (var tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    foreach (ObjectId id in Active.CivilDoc.Styles.LabelStyles.GeneralNoteLabelStyles)
                    {
                        var oLabelStyle = tr.GetObject(id, OpenMode.ForRead) as LabelStyle;
                        if (oLabelStyle.Name == labelName)
                        {
                            ObjectId ret = oLabelStyle.Id;
                            tr.Commit();
                            return ret;
                        }
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - GetLabelStyleId: " + ex.Message);
            }
            return ObjectId.Null;
        }

        /// <summary>
        /// Writes the current settings onto a note label style: orientation follows the view,
        /// dragged labels show stacked text, the layer comes from the panel or post setting, and
        /// the text style is set too. A layer missing from the drawing falls back to "0". A missing
        /// text style leaves the style's existing text style unchanged.
        /// </summary>
        internal static void SetLabelStyleProperties(ObjectId styleId, bool isPanel, List<string> layerList)
        {
            try
            {
                using (var tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    var labelStyle = tr.GetObject(styleId, OpenMode.ForWrite) as LabelStyle;

                    // View orientation keeps the label text readable however the view is rotated.
                    labelStyle.Properties.Behavior.OrientationReference.Value = Autodesk.Civil.OrientationReferenceType.View;
                    labelStyle.Properties.DraggedStateComponents.DisplayType.Value = Autodesk.Civil.LabelContentDisplayType.StackedText;

                    if (isPanel)
                    {
                        if (layerList.Contains(Dralelin.Properties.Settings.Default.userLabelPanelLayer))
                        {
                            labelStyle.Properties.Label.Layer.Value = Dralelin.Properties.Settings.Default.userLabelPanelLayer;
                        }
                        else
                        {
                            labelStyle.Properties.Label.Layer.Value = "0";
                        }
                    }
                    else
                    {
                        if (layerList.Contains(Dralelin.Properties.Settings.Default.userLabelPostLayer))
                        {
                            labelStyle.Properties.Label.Layer.Value = Dralelin.Properties.Settings.Default.userLabelPostLayer;
                        }
                        else
                        {
                            labelStyle.Properties.Label.Layer.Value = "0";
                        }
                    }

                    // TextStylesList re-reads the text style table on every call. An empty list
                    // after a logged error means the text style is simply not set.
                    if (TextStylesList().Contains(Dralelin.Properties.Settings.Default.userLabelTextStyle))
                    {
                        labelStyle.Properties.Label.TextStyle.Value = Dralelin.Properties.Settings.Default.userLabelTextStyle;
                    }

                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - SetLabelStyleProperties: " + ex.Message);
            }
        }

        /// <summary>
        /// Puts the label entity itself on a layer. For panels, the given layerName is used if it
        /// exists in layerList, else "0". For posts the argument is ignored and the post layer
        /// setting is used with the same fallback.
        /// </summary>
        internal static void SetLabelLayer(ObjectId noteId, bool isPanel, List<string> layerList, string layerName)
        {
            try
            {
                using (var tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    var noteLabel = tr.GetObject(noteId, OpenMode.ForWrite) as NoteLabel;
                    if (isPanel)
                    {
                        if (layerList.Contains(layerName))
                        {
                            noteLabel.Layer = layerName;
                        }
                        else
                        {
                            noteLabel.Layer = "0";
                        }
                    }
                    else
                    {
                        if (layerList.Contains(Dralelin.Properties.Settings.Default.userLabelPostLayer))
                        {
                            noteLabel.Layer = Dralelin.Properties.Settings.Default.userLabelPostLayer;
                        }
                        else
                        {
                            noteLabel.Layer = "0";
                        }
                    }

                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - SetLabelLayer: " + ex.Message);
            }
        }

        /// <summary>
        /// Copies each LabelLine's text onto the label's text component of the matching position: a
        /// component named "L2" gets the second line's text. Components whose names match no line
        /// keep the text from the style.
        /// </summary>
        internal static void OverrideText(C3DLabelStyleBuilder csb, ObjectId noteId)
        {
            try
            {
                using (var tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    NoteLabel noteLabel = tr.GetObject(noteId, OpenMode.ForWrite) as NoteLabel;
                    foreach (var id in noteLabel.GetTextComponentIds())
                    {
                        var com = (LabelStyleTextComponent)tr.GetObject(id, OpenMode.ForWrite);
                        int i = 0;
                        foreach (C3DLabelStyleBuilder.LabelLine ll in csb.LabelLines)
                        {
                            // The loop stops at the first matching line, so each component
                            // receives at most one override.
                            if (com.Name == "L" + (i + 1).ToString())
                            {
                                noteLabel.SetTextComponentOverride(id, ll.LabelText);
                                break;
                            }
                            i++;
                        }
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - OverrideText: " + ex.Message);
            }
        }

        /// <summary>
        /// Links a label to its sign by storing handles in the label's extension dictionary. A
        /// normal sign gets a "Sign" Xrecord with one handle. An xref sign gets "SignXref" with the
        /// xref entity's handle first and the sign's handle second. Unlike ObjectIds, handles stay
        /// the same when the drawing is saved and reopened.
        /// </summary>
        internal static void AddLabelXrecord(ObjectId noteId, ObjectId signId, bool isXref, ObjectId xrefId)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    NoteLabel noteLabel = tr.GetObject(noteId, OpenMode.ForWrite) as NoteLabel;
                    noteLabel.CreateExtensionDictionary();
                    DBDictionary xDict = tr.GetObject(noteLabel.ExtensionDictionary, OpenMode.ForWrite) as DBDictionary;
                    Xrecord xRec = new Xrecord();
                    ResultBuffer rbVals = new ResultBuffer();

                    Entity signXrefEnt = null;
                    // The xref entity is opened only when an id is given; the xref branch below
                    // needs it.
                    if (!xrefId.IsNull)
                    {
                        signXrefEnt = tr.GetObject(xrefId, OpenMode.ForRead) as Entity;
                    }
                    Entity signEnt = tr.GetObject(signId, OpenMode.ForRead) as Entity;
                    if (!isXref)
                    {
                        rbVals.Add(new TypedValue((int)DxfCode.Handle, signEnt.Handle));
                        xRec.Data = rbVals;
                        xDict.SetAt("Sign", xRec);
                        // The new Xrecord must be registered with the transaction after it is
                        // added to the dictionary, so that the commit keeps it.
                        tr.AddNewlyCreatedDBObject(xRec, true);
                    }
                    else
                    {
                        rbVals.Add(new TypedValue((int)DxfCode.Handle, signXrefEnt.Handle));
                        rbVals.Add(new TypedValue((int)DxfCode.Handle, signEnt.Handle));
                        xRec.Data = rbVals;
                        xDict.SetAt("SignXref", xRec);
                        tr.AddNewlyCreatedDBObject(xRec, true);
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - AddLabelXrecord: " + ex.Message);
            }
        }

        /// <summary>
        /// Erases every label in the list within one open-close transaction. An empty list commits
        /// with no change. Any failure is logged and cuts the loop short.
        /// </summary>
        internal static void RemoveLabels(List<ObjectId> labelIds)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    foreach (var labelId in labelIds)
                    {
                        var labelEnt = tr.GetObject(labelId, OpenMode.ForWrite) as Entity;
                        labelEnt.Erase();
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - RemoveLabels: " + ex.Message);
            }
        }

        /// <summary>
        /// Appends the second value of the entity's "PostCombined" Xrecord to names. If the entity
        /// has no extension dictionary or no such Xrecord, names is left unchanged. No duplicate
        /// check is made.
        /// </summary>
        internal static void GetCombinedPayItemNames(ObjectId entityId, ref List<string> names)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    ObjectId extDictId = ((Entity)tr.GetObject(entityId, OpenMode.ForRead)).ExtensionDictionary;
                    if (!(extDictId.IsNull))
                    {
                        DBDictionary xDict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead);
                        if (xDict.Contains("PostCombined"))
                        {
                            var xRec = (Xrecord)tr.GetObject(xDict.GetAt("PostCombined"), OpenMode.ForRead);
                            TypedValue[] values = xRec.Data.AsArray();
                            names.Add(values[1].Value.ToString());
                        }
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("labelcmds - GetCombinedPayItemNames: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the names of the drawing's layers for the existence checks in the naming and
        /// layer methods. After a logged error it returns an empty list, and every layer check then
        /// falls back to "0".
        /// </summary>
        private static List<string> LayerList()
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<string> layerList = new List<string>();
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
        /// Returns the names of the drawing's text styles. SetLabelStyleProperties only assigns a
        /// text style found in this list.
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
        /// Point select a sign jig for label
        /// </summary>
        public class LabelSelectJig
        {
            /// <summary>
            /// Chooses which cache GetSigns fills and which info window UpdatePosition shows:
            /// panels when true, posts when false.
            /// </summary>
            private bool isPanel;
            private WindowPanel windowPanel;
            private WindowPost windowPost;
            /// <summary>
            /// Cursor position in screen pixels, used to move the info window next to the pointer.
            /// </summary>
            private System.Drawing.Point screenPoint = System.Drawing.Point.Empty;
            /// <summary>
            /// Holds the signs cached at construction and the one currently under the cursor. The
            /// public properties at the end of the class read from it.
            /// </summary>
            private SignsInfo signsInfo = new SignsInfo();

            /// <summary>
            /// Both windows are created whatever the mode, and Finished closes both. The cache is
            /// built here, once per jig, so signs added later are not seen by this instance.
            /// </summary>
            public LabelSelectJig(bool _isPanel)
            {
                try
                {
                    isPanel = _isPanel;
                    windowPanel = new WindowPanel();
                    windowPost = new WindowPost();

                    GetSigns(isPanel);
                }
                catch (System.Exception ex)
                {
                    Common.LogUtility.Log("labelcmds - LabelSelectJig: " + ex.Message);
                }
            }

            /// <summary>
            /// Shows a select prompt and, while it is open, follows the cursor with the info window
            /// through PointMonitor. On a successful pick, insertPoint is the picked point and
            /// SignCurrent is recomputed at that exact point, so SignId matches the click and not
            /// the last hover. On any other status insertPoint becomes the origin. Every path
            /// returns an empty string.
            /// </summary>
            public string Run(ref Point3d insertPoint)
            {
                try
                {
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015
                    // Removing first and then adding keeps exactly one subscription even if Run is
                    // called twice on the same jig.
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor += PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015

                    string msg = string.Empty;
                    if (isPanel) { msg = "\nSelect Panel:"; }
                    else { msg = "\nSelect Post:"; }
                    PromptEntityOptions peo = new PromptEntityOptions(msg);
                    PromptEntityResult per = Active.Editor.GetEntity(peo);
                    if (per.Status != PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }
                    else
                    {
                        // UpdatePosition here refreshes SignCurrent for the click point, which the
                        // caller reads through SignId.
                        insertPoint = per.PickedPoint;
                        UpdatePosition(per.PickedPoint);
                    }
                    return string.Empty;
                }
                catch (System.Exception ex)
                {
                    Common.LogUtility.Log("labelcmds - Run: " + ex.Message);
                }
                finally
                {
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015
                    // The handler is always detached in finally, so the window stops following the
                    // cursor after the prompt ends.
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015
                }
                return string.Empty;
            }
            /// <summary>
            /// Fires on every cursor move during the prompt; ComputedPoint is the cursor position
            /// in drawing coordinates.
            /// </summary>
            internal void PointMonitor(System.Object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Finds the sign under the point. With no hit, it hides the window for the current
            /// mode. With a hit, it fills that window with the sign's data and moves it to the
            /// cursor. The window is shown only when not already visible, and focus then goes back
            /// to the drawing so the prompt keeps receiving clicks.
            /// </summary>
            internal void UpdatePosition(Point3d point)
            {
                try
                {
                    // GetBlock also sets SignCurrent, to null on a miss, which the public
                    // properties then report as empty values.
                    if (!signsInfo.GetBlock(point.X, point.Y))
                    {
                        if (isPanel && windowPanel.Visibility != System.Windows.Visibility.Hidden)
                        {
                            windowPanel.Hide();
                        }
                        else if (!isPanel && windowPost.Visibility != System.Windows.Visibility.Hidden)
                        {
                            windowPost.Hide();
                        }
                        return;
                    }

                    screenPoint = System.Windows.Forms.Cursor.Position;
                    if (isPanel)
                    {
                        string payItem = string.Empty;
                        // Panels built by GetSigns carry only the combined pay item in PayItems,
                        // so this is empty for panels without a "PostCombined" Xrecord.
                        if (signsInfo.SignCurrent.PayItems.Count > 0)
                        {
                            payItem = signsInfo.SignCurrent.PayItems[0];
                        }
                        windowPanel.SetText(
                            signsInfo.SignCurrent.PanelName,
                            signsInfo.SignCurrent.Size,
                            payItem,
                            signsInfo.SignCurrent.Assembly,
                            signsInfo.SignCurrent.Alignment
                            );
                        windowPanel.Move(screenPoint.X, screenPoint.Y);
                        if (windowPanel.Visibility != System.Windows.Visibility.Visible)
                        {
                            Application.ShowModelessWindow(null, windowPanel, false);
                            // Showing a modeless window takes keyboard focus, so focus is returned
                            // to the drawing view straight away.
                            Utils.SetFocusToDwgView();
                        }
                    }
                    else
                    {
                        windowPost.SetText(
                            signsInfo.SignCurrent.PayItems,
                            signsInfo.SignCurrent.Station,
                            signsInfo.SignCurrent.Assembly,
                            signsInfo.SignCurrent.Alignment
                            );
                        windowPost.Move(screenPoint.X, screenPoint.Y);
                        if (windowPost.Visibility != System.Windows.Visibility.Visible)
                        {
                            Application.ShowModelessWindow(null, windowPost, false);
                            Utils.SetFocusToDwgView();
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    Common.LogUtility.Log("labelcmds - UpdatePosition: " + ex.Message);
                }
            }

            /// <summary>
            /// Caches every block reference that has the requested Xrecord and placement bounds,
            /// along with the text the info window shows and its extents. The center values are
            /// stored so GetBlock can rank overlapping hits. Panels without bounds cannot be picked
            /// through this jig.
            /// </summary>
            private void GetSigns(bool isPanel)
            {
                try
                {
                    List<ObjectId> ids = PeltelinSigns.GetIds("INSERT");
                    foreach (ObjectId signId in ids)
                    {
                        string alignment = PeltelinSigns.GetAlignmentNameFromSign(signId);
                        if (isPanel && PeltelinSigns.ContainsXrecord(signId, "Panel"))
                        {
                            if (PlacementGuide.HasBounds(signId))
                            {
                                // The midpoint of each axis is the center used for ranking;
                                // extents from (0,0) to (10,4) give the center (5,2).
                                Extents3d ext = PlacementGuide.GetExtents(signId);
                                // get sign's payitem and force first one to be the 'name'
                                List<string> nameList = new List<string>();
                                GetCombinedPayItemNames(signId, ref nameList);
                                TypedValue[] tv = PeltelinSigns.GetXrecordValues(signId, "Panel");
                                signsInfo.AddPanel(signId, alignment,
                                    tv[0].Value.ToString(),
                                    tv[3].Value.ToString(),
                                    tv[5].Value.ToString(),
                                    PeltelinSigns.appSettings.GetLabelStateText(tv[6].Value.ToString()),
                                    nameList,
                                    ext.MinPoint.X, (ext.MinPoint.X + ext.MaxPoint.X) / 2, ext.MaxPoint.X,
                                    ext.MinPoint.Y, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2, ext.MaxPoint.Y);
                            }
                        }
                        else if(!isPanel && PeltelinSigns.ContainsXrecord(signId, "Post"))
                        {
                            if (PlacementGuide.HasBounds(signId))
                            {
                                Extents3d ext = PlacementGuide.GetExtents(signId);
                                TypedValue[] tv = PeltelinSigns.GetXrecordValues(signId, "Post");
                                List<string> nameList = new List<string>();
                                // A post's pay items start with Xrecord index 1, then XData
                                // "PayItem=" entries, the same sources CreatePostLabel uses apart
                                // from its even-index loop.
                                nameList.Add(tv[1].Value.ToString());
                                GetEntityManagerPayItems(signId, ref nameList);
                                string station = PeltelinSigns.GetStation(signId);
                                signsInfo.AddPost(signId, alignment,
                                    tv[0].Value.ToString(),
                                    nameList,
                                    PeltelinSigns.appSettings.GetLabelStateText(tv[4].Value.ToString()),
                                    station,
                                    ext.MinPoint.X, (ext.MinPoint.X + ext.MaxPoint.X) / 2, ext.MaxPoint.X,
                                    ext.MinPoint.Y, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2, ext.MaxPoint.Y);
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    Common.LogUtility.Log("labelcmds - GetSigns: " + ex.Message);
                }
            }

            /// <summary>
            /// Closes both info windows; callers call it right after Run so no window stays on
            /// screen.
            /// </summary>
            public void Finished()
            {
                try
                {
                    if(windowPanel != null)
                    {
                        windowPanel.Close();
                    }
                    if (windowPost != null)
                    {
                        windowPost.Close();
                    }
                }
                catch (System.Exception ex)
                {
                    Common.LogUtility.Log("labelcmds - Finished: " + ex.Message);
                }
            }

            private class SignsInfo
            {
                /// <summary>
                /// Filled only through AddPanel and AddPost.
                /// </summary>
                List<SignInfo> Signs { get; set; }
                /// <summary>
                /// The sign chosen by the last GetBlock call, or null when that call found none.
                /// </summary>
                public SignInfo SignCurrent { get; set; }
                public SignsInfo()
                {
                    Signs = new List<SignInfo>();
                }

                /// <summary>
                /// One cached sign: its id, display text and pick rectangle. Fields not set by
                /// AddPanel or AddPost stay null.
                /// </summary>
                public class SignInfo
                {
                    public ObjectId SignId { get; set; }
                    public String Alignment { get; set; }
                    public String Assembly { get; set; }
                    public string PanelName { get; set; }
                    public List<string> PayItems { get; set; }
                    public String Size { get; set; }
                    public String State { get; set; }
                    public String Station { get; set; }
                    public double MinX { get; set; }
                    public double MidX { get; set; }
                    public double MaxX { get; set; }
                    public double MinY { get; set; }
                    public double MidY { get; set; }
                    public double MaxY { get; set; }
                }

                /// <summary>
                /// Stores one panel entry; Station is not set for panels and stays null.
                /// </summary>
                public void AddPanel(ObjectId panelId, string alignment, string assembly, string panelName, string size, string state, List<string> payItems,
                    double minX, double midX, double maxX, double minY, double midY, double maxY)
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
                        s.PayItems = payItems;
                        s.MinX = minX;
                        s.MidX = midX;
                        s.MaxX = maxX;
                        s.MinY = minY;
                        s.MidY = midY;
                        s.MaxY = maxY;                        
                        Signs.Add(s);
                    }
                    catch (System.Exception ex)
                    {
                        Common.LogUtility.Log("labelcmds - AddPanel: " + ex.Message);
                    }
                }

                /// <summary>
                /// Stores one post entry, with "N/A" as the station when it is null or empty;
                /// PanelName and Size stay null.
                /// </summary>
                public void AddPost(ObjectId postId, string alignment, string assembly, List<string> payItems, string state, string station,
                    double minX, double midX, double maxX, double minY, double midY, double maxY)
                {
                    try
                    {
                        SignInfo s = new SignInfo();
                        s.SignId = postId;
                        s.Alignment = alignment;
                        s.Assembly = assembly;
                        s.PayItems = payItems;
                        s.State = state;
                        if (!string.IsNullOrEmpty(station)) { s.Station = station; } else { s.Station = "N/A"; }                        
                        s.MinX = minX;
                        s.MidX = midX;
                        s.MaxX = maxX;
                        s.MinY = minY;
                        s.MidY = midY;
                        s.MaxY = maxY;
                        Signs.Add(s);
                    }
                    catch (System.Exception ex)
                    {
                        Common.LogUtility.Log("labelcmds - AddPost: " + ex.Message);
                    }
                }

                /// <summary>
                /// Keeps every sign whose extents contain the point, edges included. It then picks
                /// the one whose center is nearest by |dx|+|dy| and returns whether one was found.
                /// At (5,5), a sign with center (5,5) scores 0 and one with center (12,5) scores 7,
                /// so the first wins. OrderBy keeps ties in insertion order, so the earlier cached
                /// sign wins.
                /// </summary>
                public bool GetBlock(double x, double y)
                {
                    try
                    {
                        List<SignInfo> points = new List<SignInfo>();
                        SignCurrent = null;
                        foreach (SignInfo s in Signs)
                        {
                            if (s.MinX > x || s.MaxX < x) { continue; }
                            if (s.MinY > y || s.MaxY < y) { continue; }
                            points.Add(s);
                        }
                        if (points.Count == 0) { return false; }
                        points = points.OrderBy(a => Math.Abs(a.MidX - x) + Math.Abs(a.MidY - y)).ToList();
                        SignCurrent = points.First();
                        return true;
                    }
                    catch (System.Exception ex)
                    {
                        Common.LogUtility.Log("labelcmds - GetBlock: " + ex.Message);
                    }
                    return false;
                }
            }

            /// <summary>
            /// ObjectId.Null when the last hit test found nothing; CreatePanelLabel and
            /// CreatePostLabel read that as an invalid pick.
            /// </summary>
            public ObjectId SignId
            {
                get
                {
                    if (signsInfo.SignCurrent != null)
                    { return signsInfo.SignCurrent.SignId; }
                    return ObjectId.Null;
                }
            }

            public string State
            {
                get
                {
                    if (signsInfo.SignCurrent != null)
                    { return signsInfo.SignCurrent.State; }
                    return string.Empty;
                }
            }

            /// <summary>
            /// Returns the cached list itself, not a copy, when a sign is current.
            /// </summary>
            public List<string> PayItems
            {
                get
                {
                    if (signsInfo.SignCurrent != null)
                    { return signsInfo.SignCurrent.PayItems; }
                    return new List<string>();
                }
            }

            public string Size
            {
                get
                {
                    if (signsInfo.SignCurrent != null)
                    { return signsInfo.SignCurrent.Size; }
                    return string.Empty;
                }
            }

            public string PanelName
            {
                get
                {
                    if (signsInfo.SignCurrent != null)
                    { return signsInfo.SignCurrent.PanelName; }
                    return string.Empty;
                }
            }

            public string Station
            {
                get
                {
                    if (signsInfo.SignCurrent != null)
                    { return signsInfo.SignCurrent.Station; }
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// Select a position jig for label
        /// </summary>
        public class LabelPlaceJig
        {
            /// <summary>
            /// Lets the user drag an existing note label with the cursor and drop it at a picked
            /// point.
            /// </summary>
            Point3d BasePt = new Point3d(0.0, 0.0, 0.0);
            /// <summary>
            /// The label moved on every cursor update; it must already exist in the database.
            /// </summary>
            private ObjectId labelId;
            public LabelPlaceJig(ObjectId _labelId)
            {
                labelId = _labelId;
            }

            /// <summary>
            /// While the prompt is open, each cursor move shifts the label to the cursor, so the
            /// user sees it before clicking. On a successful pick, the label is moved to the picked
            /// point and insertPoint returns it. On any other status insertPoint becomes the
            /// origin, which callers treat as a cancel and answer by erasing the label.
            /// </summary>
            public string Run(ref Point3d insertPoint)
            {
                try
                {
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor += PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015

                    string msg = "\nPlace label: ";
                    PromptEntityOptions peo = new PromptEntityOptions(msg);
                    PromptEntityResult per = Active.Editor.GetEntity(peo);

                    if (per.Status != PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }
                    else
                    {
                        insertPoint = per.PickedPoint;
                        UpdatePosition(per.PickedPoint);
                    }
                    return string.Empty;
                }
                catch (System.Exception ex)
                {
                    Common.LogUtility.Log("labelcmds - Run: " + ex.Message);
                }
                finally
                {
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing; // workaround for bug in AutoCAD2015
                }
                return string.Empty;
            }
            /// <summary>
            /// Called on each cursor move during the prompt, so the label tracks the pointer.
            /// </summary>
            internal void PointMonitor(System.Object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }
            
            /// <summary>
            /// Moves the label by the vector from its current LabelLocation to the point. A label
            /// at (0,0,0) sent to (100,50,0) is displaced by (100,50,0). Each call commits its own
            /// open-close transaction, so the move shows at once while the prompt is still open.
            /// </summary>
            internal void UpdatePosition(Point3d point)
            {
                try
                {
                    using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        Autodesk.Civil.DatabaseServices.Label label = tr.GetObject(labelId, OpenMode.ForWrite) as Autodesk.Civil.DatabaseServices.Label;
                        Matrix3d labelMatrix = Matrix3d.Displacement(point - label.LabelLocation);
                        label.TransformBy(labelMatrix);
                        tr.Commit();
                    }
                }
                catch (System.Exception ex)
                {
                    Common.LogUtility.Log("labelcmds - UpdatePosition: " + ex.Message);
                }
            }
        }
    }
}
