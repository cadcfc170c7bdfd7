/*
 * Implements the FDOTUPDATEALIGNMENT command, which moves a sign assembly's panels or a single
 * post along a Civil 3D alignment and records that alignment on each moved object. The command
 * selects an object carrying a Panel or Post xrecord and finds its assembly's alignment, prompting
 * for one if none is found. It then hands off to DrawPanelWithGuide or DrawPostWithGuide, which
 * run InsertOnAlignmentJig and store the alignment handle in an "Alignment" xrecord. The
 * transaction is committed only when the chosen method reports success. AUTOSNAP and the extra
 * tooltip are restored in finally on every path.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using AcAp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using CivDb = Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

using Common;
using SignsCommon;
using logger = Common.LogUtility;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices.Core;

namespace APP.PeltelinSigns
{
    public static class UpdateAlignment
    {
        [CommandMethod("FDOTUPDATEALIGNMENT")]
        public static void UpdateAlignmentWithGuide()
        {

            // The current AUTOSNAP value is captured before anything changes so that finally can
            // restore it even after an exception or an early return.
            int old_autosnap = int.Parse(AcAp.GetSystemVariable("AUTOSNAP").ToString());
            // The extra tooltip is turned off while the command runs and turned back on in
            // finally.
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;

            try
            {
                // An early return disposes this transaction without Commit, which aborts it, so
                // nothing done inside it is kept.
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // Object snap tracking is turned off so that it does not pull the jig's cursor
                    // during placement.
                    AcAp.SetSystemVariable("AUTOSNAP", 0);

                    // Moving focus to the drawing lets the selection prompt receive input straight
                    // away.
                    Utils.SetFocusToDwgView();
                    PromptSelectionOptions singleOptions = new PromptSelectionOptions()
                    {
                        MessageForAdding = "\nSelect the sign or post:",
                        SingleOnly = true
                    };

                    // SingleOnly ends the prompt after one pick, but a window pick can still
                    // return several objects, so the loop below filters them all.
                    PromptSelectionResult psr = Active.Editor.GetSelection(singleOptions);
                    if (psr.Status != PromptStatus.OK)
                        return;

                    List<ObjectId> ids = new List<ObjectId>();

                    // Objects without a Panel or Post xrecord are dropped. If none remain, the
                    // command ends without changes.
                    foreach (SelectedObject so in psr.Value)
                    {
                        if (PeltelinSigns.ContainsXrecord(so.ObjectId, "Panel") || PeltelinSigns.ContainsXrecord(so.ObjectId, "Post"))
                        {
                            ids.Add(so.ObjectId);
                        }
                    }

                    // Nothing selected
                    if (ids.Count == 0)
                        return;

                    // sort by handle number, in the event something was selected in the bottom level of a assembly
                    ids = ids.OrderBy(p => p.Handle.Value).ToList();

                    // select the entity with a handle that is smaller
                    bool isPanel = PeltelinSigns.ContainsXrecord(ids[0], "Panel");
                    // The assembly name is read from whichever xrecord type the lowest-handle
                    // object carries.
                    string assemblyName = string.Empty;
                    if (isPanel)
                    {
                        assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(ids[0]);
                    }
                    else
                    {
                        assemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(ids[0]);
                    }

                    ObjectId alignId = ObjectId.Null;
                    // The assembly's stored alignment is used first, and the user is asked to pick
                    // one only when the lookup returns a null id.
                    alignId = PlacementGuide.GetAlignment(assemblyName);
                    if (alignId.IsNull)
                    {
                        PromptEntityOptions peo = new PromptEntityOptions("Select alignment:");
                        // AutoCAD requires a reject message before AddAllowedClass is called. The
                        // true argument accepts only the exact Alignment class, not derived
                        // classes.
                        peo.SetRejectMessage("...not a valid object, try again.");
                        peo.AddAllowedClass(typeof(CivDb.Alignment), true);
                        PromptEntityResult per = Active.Editor.GetEntity(peo);
                        if (per == null || per.Status != PromptStatus.OK)
                        {
                            return;
                        }
                        else
                        {
                            alignId = per.ObjectId;
                        }
                    }

                    bool success = false;

                    if (isPanel)
                    {
                        success = DrawPanelWithGuide(ids[0], alignId, tr);
                    }
                    else
                    {
                        success = DrawPostWithGuide(ids[0], alignId, tr);
                    }

                    // A cancelled or failed placement returns without Commit, which discards the
                    // transaction.
                    if (!success)
                        return;

                    tr.Commit();
                    // The regen redraws the moved panels or post and their updated labels.
                    Active.Editor.Regen();
                }
                return;
            }
            catch (System.Exception ex)
            {
                // The exception is logged and swallowed, and finally still restores the user's
                // state.
                logger.Log("UpdateAlignment - UpdateAlignmentWithGuide: " + ex.Message);
                return;
            }
            finally
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("AUTOSNAP", old_autosnap);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }

        /// <summary>
        /// Moves every panel in the selected panel's assembly together and then stores the
        /// alignment handle on each of them. Returns false when the assembly has no panels, the jig
        /// is cancelled, or an exception is logged.
        /// </summary>
        public static bool DrawPanelWithGuide(ObjectId signId, ObjectId alignId, Transaction tr)
        {
            try
            {
                List<ObjectId> panelIds = PeltelinSigns.GetAssemblyPanelIds(PeltelinSigns.GetPanelAssemblyNameXrecord(signId));
                if (panelIds == null || panelIds.Count == 0)
                    return false;

                // place

                Point3d origpt = PeltelinSigns.GetCenterPoint(panelIds);
                string station = "";
                string offset = "";
                Point3d pt = default(Point3d);

                // true marks the objects as panels, and the last argument comes from the user's
                // userUpdateAlignmentAngle setting.
                PlacementGuide.InsertOnAlignmentJig insertOnAlignment = new PlacementGuide.InsertOnAlignmentJig(panelIds, alignId, true, Dralelin.Properties.Settings.Default.userUpdateAlignmentAngle);
                string warning = insertOnAlignment.Run(ref pt, ref station, ref offset);

                // A point still at the origin is treated as no placement, so a placement exactly
                // at 0,0,0 cannot be told apart from a cancel. Any warning from the jig is shown
                // before returning.
                if (pt.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(warning))
                        PeltelinSigns.DisplayMessage(warning, false);

                    return false;
                }

                // Each panel receives the same alignment handle.
                foreach (ObjectId oid in panelIds)
                {
                    UpdatePanelAlignment(oid, alignId, station, offset);
                }

                return true;
            }
            catch (System.Exception ex)
            {
                logger.Log("UpdateAlignment - DrawPanelWithGuide: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Moves only the selected post, not the rest of its assembly. It then relabels the post
        /// with its station and renames the matching assembly entry.
        /// </summary>
        public static bool DrawPostWithGuide(ObjectId postId, ObjectId alignId, Transaction tr)
        {
            try
            {
                List<ObjectId> postIds = new List<ObjectId>();
                postIds.Add(postId);

                string station = "";
                string offset = "";
                Point3d pt = default(Point3d);

                // false tells the jig it is placing a post rather than panels.
                PlacementGuide.InsertOnAlignmentJig insertOnAlignment = new PlacementGuide.InsertOnAlignmentJig(postIds, alignId, false, Dralelin.Properties.Settings.Default.userUpdateAlignmentAngle);
                string warning = insertOnAlignment.Run(ref pt, ref station, ref offset);

                if (pt.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(warning))
                        PeltelinSigns.DisplayMessage(warning, false);

                    return false;
                }

                UpdatePostAlignment(postId, alignId, station, offset);

                // An empty station is shown as N/A in both the label and the display name, giving
                // "STA. N/A".
                if (string.IsNullOrEmpty(station))
                    station = "N/A";

                RefreshEvent.UpdateLabels(postId, "STA. " + station);

                string alignName = PeltelinSigns.GetAlignmentName(alignId);

                string assemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(postId);

                // Only the first assembly with this name is renamed. For example, assembly "A1" on
                // alignment "CL" at station "10+00" becomes "A1 (CL : 10+00)".
                if (PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                {
                    // may or may not be in our selected collection
                    PeltelinSigns.Assemblies.First(a => a.Name == assemblyName).DisplayName = assemblyName + " (" + alignName + " : " + station + ")";
                }

                return true;
            }
            catch (System.Exception ex)
            {
                logger.Log("UpdateAlignment - DrawPostWithGuide: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Stores the alignment's handle under the Alignment xrecord key of the panel. Errors are
        /// logged and swallowed, so DrawPanelWithGuide still reports success.
        /// </summary>
        internal static void UpdatePanelAlignment(ObjectId id, ObjectId alignId, string station, string offset)
        {
            try
            {
                ResultBuffer panelAlignment = new ResultBuffer();
                panelAlignment.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(alignId)));

                PeltelinSigns.AddXrecord(id, "Alignment", panelAlignment);
            }
            catch (System.Exception ex)
            {
                logger.Log("UpdateAlignment - UpdatePanelAlignment: " + ex.Message);
            }
        }

        /// <summary>
        /// Stores the post's alignment handle in the same way as for panels. Errors are logged here
        /// and not passed on, so DrawPostWithGuide still returns true.
        /// </summary>
        internal static void UpdatePostAlignment(ObjectId id, ObjectId alignId, string station, string offset)
        {
            try
            {
                ResultBuffer postAlignment = new ResultBuffer();
                postAlignment.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(alignId)));

                PeltelinSigns.AddXrecord(id, "Alignment", postAlignment);
            }
            catch (System.Exception ex)
            {
                logger.Log("UpdateAlignment - UpdatePostAlignment: " + ex.Message);
            }
        }
    }
}
