/*
 * Commands that insert the current assembly's sign panels, either guided along an alignment or
 * free. Both save AUTOSNAP and disable the extra tooltip, restoring them in finally on every exit.
 * Inside one transaction they insert a block for each panel that has a block name and let the user
 * position the blocks with a jig. They then erase the assembly's earlier panel blocks, write panel
 * data, optionally add a connector and commit. RemoveAssemblyPanels runs before AddPanelData, so
 * the new blocks do not yet carry a Panel xrecord and survive the erase. Returning before Commit
 * disposes the transaction uncommitted, which undoes the database changes made through it.
 */
using System;
using System.Collections.Generic;

using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Interop;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Colors;

using Common;
using BelneVel.Properties;
using SignsAssy;

namespace BelneVel
{
    public static partial class PlacementGuide
    {

        /// <summary>
        /// Guided panel placement. The alignment comes from the active alignment name in the
        /// settings, or else from the alignment recorded on this assembly's existing signs, or else
        /// from the user picking one. The panels are placed with InsertOnAlignmentJig in panel mode
        /// with angle updates.
        /// </summary>
        [CommandMethod("FDOTDRAWPANELENT")]
        public static void DrawPanelWithGuides()
        {
            // AUTOSNAP is saved as an integer so the finally block can restore the user's value on
            // every path.
            int autoSave = int.Parse(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;
            try
            {
                // An assembly without panels ends the command at once; the finally block still
                // re-enables the tooltip.
                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                    return;

                using (Active.Document.LockDocument())
                {

                    // Holds the ids of the blocks actually inserted, in panel order, skipping
                    // blank and failed panels.
                    List<ObjectId> blockIds = new List<ObjectId>();

                    // A full transaction, not an open-close one, so the insertions, the jig's
                    // moves and the data writes are committed or undone together.
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        // reduce flicker
                        Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", 0);

                        //Goes through each panel and calculate the new panel size if given a budget
                        PeltelinSigns.UpdateSignAssemblyLayout();

                        // The drawing view receives focus before the jig's GetPoint prompt.
                        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                        ObjectId alignmentId;
                        // A saved name that matches no alignment also yields Null, which falls
                        // through to the prompt below.
                        if (!String.IsNullOrEmpty(Settings.Default.userActiveAlignmentName))
                            alignmentId = GetAlignmentIdFromAlignmentName(Settings.Default.userActiveAlignmentName);
                        else
                            alignmentId = GetAlignment(PeltelinSigns.CurAssembly.Name);

                        //If no alignment was found, prompt the user to select one
                        if (alignmentId.IsNull)
                        {
                            PromptEntityOptions opt = new PromptEntityOptions("Select alignment:");
                            opt.SetRejectMessage("Not an alignment.  Please try again.\n");
                            opt.AddAllowedClass(typeof(Alignment), true);

                            // Only Civil alignments are accepted by the selection; anything but OK
                            // ends the command and undoes the inserted blocks.
                            PromptEntityResult ent = Active.Editor.GetEntity(opt);
                            if (ent == null || ent.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                                return;

                            alignmentId = ent.ObjectId;
                        }

                        // Combined tells AddPanelData to write the post's data onto each panel
                        // block as well.
                        if (PeltelinSigns.CurAssembly.IsPanelAndPostCombined)
                            PeltelinSigns.CurAssembly.Combined = true;
                        else
                            PeltelinSigns.CurAssembly.Combined = false;

                        //Adds Signs to db
                        foreach (SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                        {
                            // Panels without a block name get no block, matching AddPanelData's
                            // skip rule.
                            if (String.IsNullOrWhiteSpace(panel.BlockName))
                                continue;

                            ObjectId blockId = PeltelinSigns.AddSignPanelToDatabase(panel, !panel.Front, Active.Database);

                            if (blockId == ObjectId.Null)
                            {
                                continue;
                            }
                            blockIds.Add(blockId);
                        }

                        // If no block was inserted, there is nothing to place and the command
                        // ends.
                        if (blockIds.Count == 0)
                            return;

                        //Does alignment jig
                        Point3d startPoint = new Point3d();
                        // The jig moves and rotates the blocks in the database while the user
                        // moves the cursor.
                        InsertOnAlignmentJig alignJig = new InsertOnAlignmentJig(blockIds, alignmentId, true, true);
                        string err = alignJig.Run(ref startPoint);

                        //Do not insert if startPoint is Origin(0,0,0)
                        if (startPoint.IsEqualTo(Point3d.Origin))
                        {
                            // A pick exactly at the world origin is treated the same as a cancel,
                            // and the inserted blocks are undone with the transaction.
                            if(!string.IsNullOrWhiteSpace(err))
                                PeltelinSigns.DisplayMessage(err, false);
                            return;
                        }

                        //Removes any existing signs
                        RemoveAssemblyPanels(PeltelinSigns.CurAssembly.Name);

                        string station = string.Empty;
                        string offset = string.Empty;
                        // The station and offset text are filled in from the picked point on the
                        // alignment.
                        GetStationOffset(ref station, ref offset, alignmentId, startPoint);
                        // AddPanelData matches blockIds to the Panels with a block name by
                        // position, so it depends on each of them having been inserted.
                        AddPanelData(blockIds, alignmentId, station, offset);

                        // Connector from to Post or Panel
                        if (Settings.Default.userConnectOnPlace)
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);

                        // Commit makes the placement permanent; Regen then redraws the blocks at
                        // their committed positions.
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                    // Grouping runs after the outer transaction has committed, using GroupObjects'
                    // own transaction and the assembly name as the group key.
                    GroupObjects(blockIds, PeltelinSigns.CurAssembly.Name);
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuidePanelEnt - DrawPanelWithGuides: " + e.Message);
            }
            finally
            {
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", autoSave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }

        /// <summary>
        /// Free panel placement with no alignment. The blocks follow the cursor, and in "Relative"
        /// rotation mode a second pick sets their angle. The panel data is written without
        /// alignment, station or offset.
        /// </summary>
        [CommandMethod("FDOTDRAWPANELFREE")]
        public static void DrawPanelFree()
        {
            // Saved before anything changes so the finally block restores the user's AUTOSNAP even
            // after an early return.
            int autoSave = int.Parse(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;
            try
            {
                // No panels means nothing to insert; AUTOSNAP has not been changed yet at this
                // point.
                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                    return;

                // reduce flicker
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", 0);

                // calculate new panel size given a budget
                PeltelinSigns.UpdateSignAssemblyLayout();

                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                using (Active.Document.LockDocument())
                {
                    List<ObjectId> blockIds = new List<ObjectId>();

                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        if (PeltelinSigns.CurAssembly.IsPanelAndPostCombined)
                            PeltelinSigns.CurAssembly.Combined = true;
                        else
                            PeltelinSigns.CurAssembly.Combined = false;

                        // Same insertion loop as the guided command; skipped panels keep blockIds
                        // aligned with AddPanelData's pairing.
                        foreach (SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                        {
                            if (String.IsNullOrWhiteSpace(panel.BlockName))
                                continue;

                            ObjectId blockId = PeltelinSigns.AddSignPanelToDatabase(panel, !panel.Front, Active.Database);

                            if (blockId.IsNull)
                            {
                                continue;
                            }
                            blockIds.Add(blockId);
                        }

                        // Without any inserted block the command ends, and the transaction is
                        // disposed uncommitted.
                        if (blockIds.Count == 0)
                            return;

                        Point3d startPoint = new Point3d();
                        // InsertFreeJig applies absolute rotation itself; relative rotation is
                        // handled by the second jig below.
                        InsertFreeJig insJig = new InsertFreeJig(blockIds);
                        string err = insJig.Run(ref startPoint);

                        //Do not insert if startPoint is Origin(0,0,0)
                        if (startPoint.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(err))
                                PeltelinSigns.DisplayMessage(err, false);
                            return;
                        }

                        // Rotate Sign
                        if (Settings.Default.userRotation == "Relative")
                        {
                            // startPoint is reset to the origin, so a cancelled rotation pick is
                            // detected by the same origin test.
                            startPoint = new Point3d();
                            // Rotates about the blocks' center after the move, toward the second
                            // picked point.
                            PlacementGuide.RotateBlocksJig rotJig = new PlacementGuide.RotateBlocksJig(blockIds);
                            err = rotJig.Run(ref startPoint);

                            //Do not insert if startPoint is Origin(0,0,0)
                            if (startPoint.IsEqualTo(Point3d.Origin))
                            {
                                if (!string.IsNullOrWhiteSpace(err))
                                    PeltelinSigns.DisplayMessage(err, false);
                                return;
                            }
                        }

                        // remove any existing signs
                        RemoveAssemblyPanels(PeltelinSigns.CurAssembly.Name);

                        // Uses the overload with ObjectId.Null and empty station and offset.
                        AddPanelData(blockIds);

                        // Regroup
                        GroupObjects(blockIds, PeltelinSigns.CurAssembly.Name);

                        // Connector from to Post or Panel
                        if (Settings.Default.userConnectOnPlace)
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);

                        // Here the group is created inside the transaction, before Commit, unlike
                        // the guided command.
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuidePanelFree - DrawPanelFree: " + e.Message);
            }
            finally
            {
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", autoSave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }


    }
}
