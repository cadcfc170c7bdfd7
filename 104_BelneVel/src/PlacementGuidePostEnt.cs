/*
 * Commands that insert the current assembly's post, either guided along an alignment or free. Both
 * need a post pay name. They close an open document whose name equals the post block library
 * setting, discarding its changes, then insert one post block and position it with a jig. Once the
 * pick is confirmed they erase the assembly's earlier posts, write the post xdata and Post
 * xrecord, set the assembly's display name, optionally add a connector and commit. The guided
 * command also stores the alignment handle on the post and remembers a picked alignment as the
 * active one.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;
using Autodesk.AutoCAD.Interop;
using BelneVel.Properties;
using Autodesk.Aec.PropertyData.DatabaseServices;
using Autodesk.AutoCAD.Interop.Common;
using SignsAssy;
using Common;

namespace BelneVel
{
    public static partial class PlacementGuide
    {
       
        /// <summary>
        /// Guided post placement. The alignment is resolved from the active name in the settings,
        /// then from this assembly's signs, then by prompting. The post is positioned with
        /// InsertOnAlignmentJig in post mode, and station, offset and alignment details are
        /// recorded on it.
        /// </summary>
        [CommandMethod("FDOTDRAWPOSTENT")]
        public static void DrawPostWithGuides()
        {
            // AUTOSNAP is saved before the pay-name check, so the finally block always restores
            // the user's value.
            int autoSave = int.Parse(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;
            try
            {
                // A blank post pay name ends the command before anything is changed.
                if (String.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.Post.PayName))
                    return;

                // reduce flicker
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", 0);
                using (Active.Document.LockDocument())
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        // The assembly name is set before insertion so every record written later
                        // carries it.
                        PeltelinSigns.CurAssembly.Post.AssemblyName = PeltelinSigns.CurAssembly.Name;

                        ObjectId alignId;

                        // A saved name that matches no alignment yields Null and leads to the
                        // prompt below.
                        if (!String.IsNullOrEmpty(Settings.Default.userActiveAlignmentName))
                            alignId = GetAlignmentIdFromAlignmentName(Settings.Default.userActiveAlignmentName);
                        else
                            alignId = GetAlignment(PeltelinSigns.CurAssembly.Name);


                        //Close any Post block library editing sessions - fix temp having 2 copy of sign block library
                        DocumentCollection dm = Active.DocumentManager;

                        // The document name is compared exactly with the configured library path;
                        // only the first match is closed.
                        foreach (Document doc in dm)
                            if (doc.Name == Settings.Default.userPostBlockLib)
                            {
                                // CloseAndDiscard closes that document without saving, so unsaved
                                // edits to the post library are lost.
                                doc.CloseAndDiscard();
                                break;
                            }

                        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                        // The user is prompted only when neither the saved name nor the assembly's
                        // signs gave an alignment.
                        if (alignId.IsNull)
                        {
                            //close all post block before prompting for alignment
                            //This caused conflict with having a post block with clsoe status and selection of alignment as well trying to insert another instance of the post block on edit purpose.

                            PromptEntityOptions opt = new PromptEntityOptions("Select alignment:");
                            opt.SetRejectMessage("Not an alignment.  Please try again.\n");
                            opt.AddAllowedClass(typeof(Autodesk.Civil.DatabaseServices.Alignment), true);

                            PromptEntityResult ent = Active.Editor.GetEntity(opt);
                            if (ent == null || ent.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                            {
                                return;
                            }

                            alignId = ent.ObjectId;
                            // The picked alignment becomes the active one, so later commands go
                            // straight to it. SetPostXData and AddPostXrecord also record its name
                            // from this setting.
                            Settings.Default.userActiveAlignmentName = GetAlignName(alignId);
                        }

                        List<ObjectId> blockIds = new List<ObjectId>();
                        // The post block is inserted inside this transaction and is undone if the
                        // command returns before Commit.
                        ObjectId blockId = PeltelinSigns.AddSignPostToDatabase(PeltelinSigns.CurAssembly.Post, Active.Database);

                        blockIds.Add(blockId);

                        Point3d startPoint = new Point3d();
                        // isPanel is false, so the jig asks PeltelinSigns.GetAlignAngle for the
                        // post orientation.
                        InsertOnAlignmentJig alignJig = new InsertOnAlignmentJig(blockIds, alignId, false, true);
                        string err = alignJig.Run(ref startPoint);
                        //Do not insert if startPoint is Origin(0,0,0)
                        if (startPoint.IsEqualTo(Point3d.Origin))
                        {
                            // A cancel, or a pick exactly at the world origin, ends the command
                            // and undoes the insertion.
                            if (!string.IsNullOrWhiteSpace(err))
                                PeltelinSigns.DisplayMessage(err, false);
                            return;
                        }

                        // removes any existing alignment signs
                        RemoveAssemblyPosts(PeltelinSigns.CurAssembly.Name);

                        // add new information tags
                        string station = string.Empty;
                        string offset = string.Empty;
                        // Station and offset come from the raw picked point, which can differ from
                        // the post's snapped position in fixed-offset mode.
                        GetStationOffset(ref station, ref offset, alignId, startPoint);

                        string layerName = GetBlockLayer(blockId);
                        string alignmentName = Settings.Default.userActiveAlignmentName;

                        // The xdata, the Post xrecord and the Alignment xrecord are all written
                        // after RemoveAssemblyPosts, so the new post is not erased with the old
                        // ones.
                        SetPostXData(blockId, alignmentName, PeltelinSigns.CurAssembly.Post);
                        AddPostXrecord(blockId, PeltelinSigns.CurAssembly.Post, station, offset);
                        // Storing the alignment handle lets GetAlignment find this alignment again
                        // through the assembly's post.
                        AddAlignXrecord(blockId, alignId);

                        // With assembly "A1", alignment "Main" and station "1+20.00", the display
                        // name becomes "A1 (Main : 1+20.00)".
                        PeltelinSigns.CurAssembly.DisplayName = PeltelinSigns.CurAssembly.Name + " (" + alignmentName + " : " + station + ")";

                        // Connector from to post
                        if (Settings.Default.userConnectOnPlace)
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);

                        // Commit makes the post and its records permanent; Regen redraws the
                        // drawing.
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuidePostEnt - DrawPostWithGuides: " + e.Message);
            }
            finally
            {
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", autoSave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }
        
        /// <summary>
        /// Free post placement with no alignment. The post follows the cursor, and in "Relative"
        /// mode a second pick sets its angle. No Alignment xrecord is written, so GetAlignment
        /// cannot find an alignment through this post.
        /// </summary>
        [CommandMethod("FDOTDRAWPOSTFREE")]
        public static void DrawPostFree()
        {
            // Saved first so the finally block restores it even if the pay-name check ends the
            // command.
            int autoSave = int.Parse(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;

            try
            {
                // reduce flicker
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", 0);

                // AUTOSNAP is already 0 here, and the finally block restores it on this early
                // return.
                if (String.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.Post.PayName))
                    return;

                //1) Close any Post block library editing sessions - fix temp having 2 copy of sign block library
                DocumentCollection dm = Active.DocumentManager;

                // Same rule as the guided command: an open document named exactly like the library
                // setting is closed without saving.
                foreach (Document d in dm)
                    if (d.Name == Settings.Default.userPostBlockLib)
                    {
                        d.CloseAndDiscard();
                        break;
                    }

                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                using (Active.Document.LockDocument())
                {
                    
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                       
                        PeltelinSigns.CurAssembly.Post.AssemblyName = PeltelinSigns.CurAssembly.Name;

                        //3) Add post to the database (writing inside the transaction)
                        ObjectId blockId = PeltelinSigns.AddSignPostToDatabase(PeltelinSigns.CurAssembly.Post, Active.Database);

                        // A failed insertion ends the command; nothing else has been written yet.
                        if (blockId.IsNull)
                            return;

                        Point3d startPoint = new Point3d();
                        // The single-id constructor wraps the post in a one-item list.
                        InsertFreeJig insJig = new InsertFreeJig(blockId);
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
                            // caught by the same test.
                            startPoint = new Point3d();
                            PlacementGuide.RotateBlocksJig rotJig = new PlacementGuide.RotateBlocksJig (blockId);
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
                        RemoveAssemblyPosts(PeltelinSigns.CurAssembly.Name);

                        // The xdata AlignmentName is whatever active alignment name the settings
                        // hold, even though this placement uses no alignment.
                        SetPostXData(blockId, Settings.Default.userActiveAlignmentName, PeltelinSigns.CurAssembly.Post);
                        // Station and offset are passed as empty strings because a free post has
                        // no alignment position.
                        AddPostXrecord(blockId, PeltelinSigns.CurAssembly.Post, string.Empty, string.Empty);

                        // Without an alignment the display name is just the assembly name.
                        PeltelinSigns.CurAssembly.DisplayName = PeltelinSigns.CurAssembly.Name;

                        // Connector from to post
                        if (Settings.Default.userConnectOnPlace)
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);
                        
                        // Commit keeps the post, its xdata and its xrecord; disposing without it
                        // would undo the insertion.
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuidePostFree - DrawPostFree: " + e.Message);
            }
            finally
            {
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("AUTOSNAP", autoSave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }
    }

}
