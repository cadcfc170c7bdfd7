/*
 * Provides the FDOTUPDATEALIGNMENT command, which re-links a sign panel assembly or a post to an
 * alignment. The command takes one selected sign object and finds its assembly. It uses the
 * alignment already linked to that assembly or asks the user for one, then runs a placement jig
 * along it. When the jig yields a point, the alignment's handle is stored in an Alignment xrecord
 * on each affected object. For posts, the station label and the management window's display name
 * are also refreshed. The hover tooltip handler and AUTOSNAP are switched off for the whole
 * command and restored in a finally block.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Internal.Windows;
using Autodesk.Windows;
using BelneVel.Forms;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Point = Autodesk.AutoCAD.Geometry.Point;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Exception = System.Exception;

namespace BelneVel
{
    public static class UpdateAlignment
    {

        /// <summary>
        /// Every early return still passes through the finally, so AUTOSNAP and the tooltip handler
        /// are restored however the command ends. The transaction is committed only when the jig
        /// succeeds.
        /// </summary>
        [CommandMethod("FDOTUPDATEALIGNMENT")]
        public static void UpdateAlignmentWithGuide()
        {
            //varaiables to hold system settings since we need to change them to create this
            int autoSnap = Int32.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());

            //must disable tooltip extra event
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;

            try
            {
                using (Transaction acTrans = Active.Database.TransactionManager.StartTransaction())
                {
                    //need to disable autosnap for this jig
                    Application.SetSystemVariable("AUTOSNAP", 0);

                    //run command to set focus to autocad so the x card in the toolpalette doesn't close the toolpalette
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                    //select the sign or post
                    PromptSelectionOptions selectOp = new PromptSelectionOptions();
                    selectOp.MessageForAdding = "\nSelect the sign or post:";
                    // SingleOnly ends the prompt after one pick, but a window or crossing pick can
                    // still catch several objects, hence the filtering loop and the sort.
                    selectOp.SingleOnly = true;

                    PromptSelectionResult sr = Active.Editor.GetSelection(selectOp);

                    if (sr.Status != PromptStatus.OK) return;

                    List<ObjectId> objIds = new List<ObjectId>();

                    foreach (SelectedObject selected in sr.Value)
                    {
                        // ignore any objects that is not a panel or post
                        if (!PeltelinSigns.ContainsXrecord(selected.ObjectId, "Panel") &&
                            !PeltelinSigns.ContainsXrecord(selected.ObjectId, "Post"))
                        {
                            continue;
                        }

                        objIds.Add(selected.ObjectId);

                    }

                    // None of the selected objects carried a Panel or Post xrecord, so the command
                    // ends without changes.
                    if (objIds.Count == 0) return;

                    //sort the ids
                    objIds = objIds.OrderBy(p => p.Handle.Value).ToList();


                    // Only the object with the lowest handle is used. Whether it is a panel or a
                    // post decides which assembly lookup and which jig runs.
                    bool isPanel = PeltelinSigns.ContainsXrecord(objIds[0], "Panel");
                    string assemblyName = string.Empty;
                    if (isPanel)
                        assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(objIds[0]);
                    else
                        assemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(objIds[0]);

                    // make sure a alignment is selected
                    ObjectId alignId = PlacementGuide.GetAlignment(assemblyName);

                    // No alignment is linked to the assembly yet, so the user must pick one. The
                    // allowed-class filter with exact matching rejects anything that is not an
                    // Alignment.
                    if (alignId.IsNull)
                    {
                        PromptEntityOptions prOp2 = new PromptEntityOptions("Select alignment:");
                        prOp2.SetRejectMessage("...not a valid object, try again.");
                        prOp2.AddAllowedClass(typeof(Alignment), true);
                        PromptEntityResult alignResult = Active.Editor.GetEntity(prOp2);
                        if (alignResult is null || alignResult.Status != PromptStatus.OK) return;
                        alignId = alignResult.ObjectId;
                    }

                    bool drawSign = false;
                    if (isPanel)
                        drawSign = DrawPanelWithGuide(objIds[0], alignId, acTrans);
                    else
                        drawSign = DrawPostWithGuide(objIds[0], alignId, acTrans);

                    // On a false result the command returns before Commit, so the transaction is
                    // discarded along with any change made through it.
                    if (!drawSign) return;

                    acTrans.Commit();
                    Active.Editor.Regen();
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("UpdateAlignment - UpdateAlignmentWithGuide: " + ex.Message);
            }
            finally
            {
                // reset the autosnap
                Application.SetSystemVariable("AUTOSNAP", autoSnap);
                //re-enable tooltip extra event
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }

        /// <summary>
        /// Every panel that shares the picked panel's assembly name goes through the jig together
        /// and is then linked to the alignment. Returns false when the assembly has no panels, when
        /// the jig gives no point, or on a logged exception.
        /// </summary>
        public static bool DrawPanelWithGuide(ObjectId signId, ObjectId alignId, Transaction tr)
        {
            try
            {
                string assemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(signId);
                List<ObjectId> ids = PeltelinSigns.GetAssemblyPanelIds(assemblyName);

                if (ids is null || ids.Count is 0) return false;

                Point3d insPt = PeltelinSigns.GetCenterPoint(ids);

                // jig here
                string station = string.Empty;
                string offset = string.Empty;
                Point3d jigPoint = new Point3d();

                PlacementGuide.InsertOnAlignmentJig jig = new PlacementGuide.InsertOnAlignmentJig(ids, alignId, true, Properties.Settings.Default.userUpdateAlignmentAngle);
                string message = jig.Run(ref jigPoint, ref station, ref offset);

                // jigPoint starts at the origin, so a point still equal to 0,0,0 means the jig
                // produced none. A point placed exactly at the origin is treated the same way.
                if (jigPoint.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(message))
                        PeltelinSigns.DisplayMessage(message, false);

                    return false;
                }

                // Each panel in the assembly gets the same alignment link.
                foreach (ObjectId id in ids)
                    UpdatePanelAlignment(id, alignId, station, offset);

                return true;
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("UpdateAlignment - DrawPanelWithGuide: " + ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Runs the jig on the single post, passing false where the panel version passes true. On
        /// success it also refreshes the post's station label and its assembly's display name.
        /// </summary>
        public static bool DrawPostWithGuide(ObjectId postId, ObjectId alignId, Transaction tr)
        {
            try
            {
                List<ObjectId> ids = new List<ObjectId>() ; 
                ids.Add(postId);

                // jig here
                string station = string.Empty;
                string offset = string.Empty;
                Point3d jigPoint = new Point3d();

                PlacementGuide.InsertOnAlignmentJig jig = new PlacementGuide.InsertOnAlignmentJig(ids, alignId, false, Properties.Settings.Default.userUpdateAlignmentAngle);
                string message = jig.Run(ref jigPoint, ref station, ref offset);

                if (jigPoint.IsEqualTo(Point3d.Origin))
                {
                    if (!string.IsNullOrWhiteSpace(message))
                        PeltelinSigns.DisplayMessage(message, false);

                    return false;
                }
                   
                UpdatePostAlignment(postId, alignId, station, offset);

                // An empty station still yields a readable label, for example STA. N/A.
                if (string.IsNullOrEmpty(station)) station = "N/A";

                RefreshEvent.UpdateLabels(postId, "STA. " + station);

                //update the management window display name
                string alignName = PeltelinSigns.GetAlignmentName(alignId);
                string assemblyName = PeltelinSigns.GetPostAssemblyNameXrecord(postId);
                // Only the first assembly with that name is renamed. For example, assembly A1 on
                // alignment CL with station N/A becomes A1 (CL : N/A).
                if (PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                {
                    SignAssembly assembly = PeltelinSigns.Assemblies.First(a => a.Name == assemblyName);
                    assembly.DisplayName = assemblyName + " (" + alignName + " : " + station + ")";
                }

                return true;
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("UpdateAlignment - DrawPostWithGuide: " + ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Links one panel to an alignment by storing the alignment's handle under the panel's
        /// Alignment xrecord key. A handle is stored because, unlike an ObjectId, it persists when
        /// the drawing is saved and reopened.
        /// </summary>
        internal static void UpdatePanelAlignment(ObjectId id, ObjectId alignId, string station, string offset)
        {
            try
            { 
                //set a xrecord
                ResultBuffer rb = new ResultBuffer();
                rb.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(alignId)));
                PeltelinSigns.AddXrecord(id, "Alignment", rb);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("UpdateAlignment - UpdatePanelAlignment: " + ex.Message);
            }
        }

        /// <summary>
        /// Stores the same record as UpdatePanelAlignment, but on a post. Errors are logged, not
        /// thrown, so DrawPostWithGuide goes on to the label update either way.
        /// </summary>
        internal static void UpdatePostAlignment(ObjectId id, ObjectId alignId, string station, string offset)
        {
            try
            {
                //set a xrecord
                ResultBuffer rb = new ResultBuffer();
                rb.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(alignId)));
                PeltelinSigns.AddXrecord(id, "Alignment", rb);
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("UpdateAlignment - UpdatePostAlignment: " + ex.Message);
            }
        } 
    }
}
