/*
 * Interactive placement helpers for the sign commands. Instead of an EntityJig, each helper
 * subscribes to Editor.PointMonitor while GetPoint prompts. On every cursor move it transforms the
 * already-inserted block references directly in the database, so they follow the cursor, and it
 * applies the picked point once more at the end. Each helper remembers the rotation it has already
 * applied, so every update rotates only by the difference between the new target and that value.
 * The handler is removed in a finally block on every exit. A cancelled prompt hands back the world
 * origin, which the commands treat as cancel.
 */
using System;
using System.Collections.Generic;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Interop;
using Autodesk.Civil.DatabaseServices;
using BelneVel.Properties;
using Common;
using Autodesk.AutoCAD.DatabaseServices.Filters;

namespace BelneVel
{
    public static partial class PlacementGuide
    {        
        /// <summary>
        /// Rotates a fixed set of blocks about their common center so that their angle follows the
        /// direction from the center to the cursor.
        /// </summary>
        private class RotateBlocksJig
        {
            /// <summary>
            /// Computed once in the constructor, so rotation always pivots about where the blocks
            /// were centered when the jig was built.
            /// </summary>
            private Point3d centerPoint;
            /// <summary>
            /// Total rotation applied so far, starting at 0; the first update therefore rotates by
            /// the full target angle.
            /// </summary>
            private double angle = 0;
            private List<ObjectId> blockIds;

            public RotateBlocksJig(ObjectId _blockId)
            {
                blockIds = new List<ObjectId>();
                blockIds.Add(_blockId);

                // A single block forms a one-item list, so both constructors share the same
                // rotation code.
                centerPoint = PeltelinSigns.GetCenterPoint(blockIds);
            }

            public RotateBlocksJig(List<ObjectId> _blockIds)
            {
                blockIds = _blockIds;

                centerPoint = PeltelinSigns.GetCenterPoint(blockIds);
            }

            /// <summary>
            /// Prompts for a point while live-rotating the blocks. On OK the picked point is
            /// returned through rotatePoint and the final angle is applied; on cancel rotatePoint
            /// is the origin and the blocks stay at their last previewed angle. The returned string
            /// is empty on every path.
            /// </summary>
            public string Run(ref Point3d rotatePoint)
            {
                try
                {
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    // The handler is removed before it is added, so a repeated Run on the same
                    // instance does not leave it subscribed twice; delegates to the same instance
                    // method compare equal.
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);

                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);

                    // GetPoint blocks until the user picks or cancels; meanwhile PointMonitor
                    // rotates the blocks on each cursor move.
                    PromptPointResult promptResult = Active.Editor.GetPoint("\nSpecify rotation angle:");

                    // Any status other than OK, including a keyword or cancel, is reported as the
                    // origin.
                    if (promptResult.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                    {
                        rotatePoint = Point3d.Origin;
                        return string.Empty;
                    }

                    rotatePoint = promptResult.Value;

                    // The picked point can differ from the last monitored cursor position, for
                    // example when typed, so the angle is set from it once more.
                    UpdateAngle(promptResult.Value);

                    return string.Empty;
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuideCommon - Run: " + e.Message);
                }
                finally
                {
                    // Remove the callback from the main application
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    // Runs on every exit, so the rotation preview never outlives the prompt.
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);

                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                }
                return string.Empty;
            }

            /// <summary>
            /// Cursor callback; it uses ComputedPoint, the cursor position after object snaps and
            /// other input adjustments.
            /// </summary>
            internal void PointMonitor(object sender, PointMonitorEventArgs e)
            {
                UpdateAngle(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Turns the cursor direction into an angle from 0 to 2π and rotates every block about
            /// the center by the change since the last call. GetAngleTo returns an unsigned angle
            /// from 0 to π, so points at or below the center's Y are mirrored. Directly above gives
            /// π/2, and directly below gives 2π - π/2 = 3π/2.
            /// </summary>
            internal void UpdateAngle(Point3d point)
            {
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        Vector3d vector = point - centerPoint;

                        Vector3d reference = new Vector3d(1.0, 0.0, 0.0);

                        double newAngle = 0.0;
                        // A point level with the center on its right falls in the else branch and
                        // gives 2π, the same heading as 0.
                        if (point.Y > centerPoint.Y)
                            newAngle = vector.GetAngleTo(reference);
                        else
                            newAngle = (Math.PI * 2) - vector.GetAngleTo(reference);

                        // Only the difference is applied: from 0.5 to 0.8 rad rotates by 0.3, so
                        // repeated updates never accumulate extra turns.
                        Matrix3d matRotation = Matrix3d.Rotation(newAngle - angle, Vector3d.ZAxis, centerPoint);

                        foreach (ObjectId objId in blockIds)
                        {
                            BlockReference br = trans.GetObject(objId, OpenMode.ForWrite) as BlockReference;
                            br.TransformBy(matRotation);

                            // Redraws each modified block at once so the preview updates while the
                            // prompt is still active.
                            br.Draw();
                        }

                        // Stored only after every block has been transformed; an exception before
                        // this point keeps the old angle.
                        angle = newAngle;
                        trans.Commit();
                    }
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuideCommon - UpdateAngle: " + e.Message);
                }
            }
        }

        /// <summary>
        /// Places blocks relative to an alignment. The blocks follow the cursor, optionally held at
        /// a fixed offset, and turn to a configured angle that can be relative to the alignment. A
        /// transient circle, leader line and station/offset label are drawn as guides. The
        /// constructor sets the cursor size to 1 and adds the transients, and Run's finally removes
        /// them and restores the size, so each constructed jig must be followed by a Run.
        /// </summary>
        public class InsertOnAlignmentJig
        {
            /// <summary>
            /// Uses the color index of the layer named in userLabelJigLayer when that setting is
            /// non-empty and the layer exists; otherwise it uses 1.
            /// </summary>
            private int GetJigColorIndex()
            {
                //default change
                int jigColorIndex = 1;
                if (string.IsNullOrEmpty(Settings.Default.userLabelJigLayer))
                    return jigColorIndex;

                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    LayerTable lt = (LayerTable)trans.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);

                    if (lt.Has(Settings.Default.userLabelJigLayer))
                    {
                        LayerTableRecord ltr = trans.GetObject(lt[Settings.Default.userLabelJigLayer], OpenMode.ForWrite) as LayerTableRecord;
                        jigColorIndex = ltr.Color.ColorIndex; 
                    }
                }

                return jigColorIndex;
            }


            /// <summary>
            /// Last placement point after optional fixed-offset snapping; the guides are drawn
            /// around it.
            /// </summary>
            private Point3d BasePt = new Point3d(0, 0, 0);
            private List<ObjectId> blockIds = null;
            private ObjectId alignId = ObjectId.Null;
            private bool isPanel = true;
            /// <summary>
            /// Angle of the UCS X axis in the world XY plane, used for the label's rotation.
            /// </summary>
            private double dAng = 0;
            /// <summary>
            /// View twist angle, taken from the current view only when userTwist is set and 0
            /// otherwise.
            /// </summary>
            private double tAng = 0;
            /// <summary>
            /// View diagonal in drawing units, refreshed on each update so the guides keep the same
            /// size on screen.
            /// </summary>
            private double Distance = 0;
            /// <summary>
            /// Rotation already applied to the blocks relative to startRotation; each update
            /// rotates by the difference from it.
            /// </summary>
            private double angleOld = 0;
            /// <summary>
            /// The first block's rotation at construction, subtracted so the configured angle acts
            /// as an absolute target.
            /// </summary>
            private double startRotation = 0;
            private Circle circle = null;
            private DBText acText = null;
            private Line line = null;

            private bool updateAngle = false;

            /// <summary>
            /// The current transient manager; the same instance must erase the transients that it
            /// added.
            /// </summary>
            private TransientManager ctm = null;
            /// <summary>
            /// The user's crosshair size, saved so Run can restore it.
            /// </summary>
            private int cursorSize = 0;

            /// <summary>
            /// Builds the three guides with color, position and size, registers them as
            /// DirectShortTerm transients (sub-drawing mode 128, empty viewport list), records the
            /// UCS and twist angles, shrinks the crosshair, and runs a first update at the blocks'
            /// current center. Any exception is logged and leaves the jig partly set up.
            /// </summary>
            public InsertOnAlignmentJig(List<ObjectId> _blockIds, ObjectId _alignId, bool _isPanel, bool _updateAngle)
            {
                try
                {
                    int jigColorIndex = GetJigColorIndex();

                    blockIds = _blockIds;
                    alignId = _alignId;
                    isPanel = _isPanel;
                    updateAngle = _updateAngle;
                   
                    ctm = TransientManager.CurrentTransientManager;

                    Distance = 1;
                    // Distance is set to 1 first, which is also the value ScreenExtents2 leaves
                    // when it fails.
                    PlacementGuide.ScreenExtents2(out Distance, Active.Editor);

                    circle = new Circle();
                    circle.ColorIndex = jigColorIndex;
                    circle.Center = Point3d.Origin;
                    // With a view diagonal of 300, the circle's diameter is 2 and the label's
                    // height is 2.4.
                    circle.Diameter = Distance / 150;

                    ctm.AddTransient(
                       circle,
                       TransientDrawingMode.DirectShortTerm,
                        128,
                       new IntegerCollection());

                    line = new Line(Point3d.Origin, Point3d.Origin);
                    line.ColorIndex = jigColorIndex;

                    ctm.AddTransient(
                        line,
                        TransientDrawingMode.DirectShortTerm,
                        128,
                        new IntegerCollection());

                    acText = new DBText();
                    acText.SetDatabaseDefaults();
                    acText.Position = new Point3d(0, 0, 0);
                    acText.Height = Distance / 125;
                    acText.TextString = string.Empty;
                    acText.ColorIndex = jigColorIndex;

                    ctm.AddTransient(
                        acText,
                        TransientDrawingMode.DirectShortTerm,
                        128,
                        new IntegerCollection());

                    // Store the UCS info
                    Matrix3d mat = Active.Editor.CurrentUserCoordinateSystem;
                    CoordinateSystem3d cs1 = mat.CoordinateSystem3d;
                    // AngleOnPlane measures the UCS X axis around the world Z axis, so a UCS
                    // rotated 30° gives about 0.5236 rad.
                    dAng = cs1.Xaxis.AngleOnPlane(
                       new Plane(
                           Point3d.Origin,
                           Vector3d.ZAxis
                       )
                    );

                    // Reset to 0 so the label ignores twist unless the setting asks for it.
                    tAng = 0;
                    if (Settings.Default.userTwist)
                    {
                        // Store the twist info
                        ViewTableRecord vtr = (ViewTableRecord)Active.Editor.GetCurrentView();
                        tAng = vtr.ViewTwist;
                    }

                    // Reduce cursor size to 1%
                    AcadPreferences apfs = (AcadPreferences)Autodesk.AutoCAD.ApplicationServices.Application.Preferences;
                    // The crosshair size comes from the COM preferences object and is a percentage
                    // of the screen.
                    cursorSize = apfs.Display.CursorSize;
                    apfs.Display.CursorSize = 1;

                    // The blocks' own center is used as the first position, so the preview starts
                    // where the blocks were inserted.
                    Point3d center = PeltelinSigns.GetCenterPoint(blockIds);
                    // The first block stands for the whole set; an empty list throws here and is
                    // caught by the constructor's handler.
                    startRotation = PlacementGuide.GetBlockAngle(blockIds[0]);

                    // Applies offset snapping, rotation and guides at once, before the cursor
                    // first moves.
                    UpdatePosition(center);
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuideCommon - InsertOnAlignmentJig: " + e.Message);
                }
            }

            /// <summary>
            /// Convenience overload that discards the station and offset strings.
            /// </summary>
            public string Run(ref Point3d insertPoint)
            {
                string station = string.Empty;
                string offset = string.Empty;

                return Run(ref insertPoint, ref station, ref offset);
            }

            /// <summary>
            /// Prompts for a point with live preview. On OK the picked point is returned and
            /// applied once more; on cancel the origin is returned and the blocks stay where the
            /// last preview put them. The finally block always erases and disposes the guides and
            /// restores the crosshair size.
            /// </summary>
            public string Run(ref Point3d insertPoint, ref string stationString, ref string offsetString)
            {                
                try
                {
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);

                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);

                    // During this prompt PointMonitor calls UpdatePosition on every cursor move.
                    PromptPointResult promptResult = Active.Editor.GetPoint("\nSpecify point:");

                    if (promptResult.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }

                    // The raw picked point is returned. With offset snapping on, the blocks sit at
                    // BasePt, which can differ from this point.
                    insertPoint = promptResult.Value;

                    // Re-applies the position so the final placement matches the pick, not just
                    // the last monitored cursor position.
                    UpdatePosition(promptResult.Value);

                    return string.Empty;
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuideCommon - Run: " + e.Message);
                }
                finally
                {
                    // Remove the callback from the main application
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);

                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);

                    // clean up
                    ctm.EraseTransient(circle, new IntegerCollection());
                    ctm.EraseTransient(line, new IntegerCollection());
                    ctm.EraseTransient(acText, new IntegerCollection());

                    circle.Dispose();
                    acText.Dispose();
                    line.Dispose();

                    // Restore cursor size
                    AcadPreferences apfs = (AcadPreferences)Autodesk.AutoCAD.ApplicationServices.Application.Preferences;
                    // Puts back the crosshair size saved in the constructor.
                    apfs.Display.CursorSize = cursorSize;
                }
                return string.Empty;
            }

            internal void PointMonitor(object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Moves every block by the same vector, keeping the set's internal layout.
            /// </summary>
            private void MoveBlocks(List<ObjectId> blockIds, Point3d startPoint, Point3d endPoint)
            {
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        // Displacement from the current center to the target; moving from (10,10)
                        // to (15,12) shifts each block by (5,2).
                        Matrix3d mat = Matrix3d.Displacement(endPoint - startPoint);

                        foreach (ObjectId objId in blockIds)
                        {
                            BlockReference br = trans.GetObject(objId, OpenMode.ForWrite) as BlockReference;
                            br.TransformBy(mat);
                        }
                        trans.Commit();
                    }
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuideCommon - MoveBlocks: " + e.Message);
                }
            }

            /// <summary>
            /// One preview step. It computes BasePt, optionally snapped to a fixed offset at the
            /// cursor's station, and moves the blocks' center there unless AECCSTATIONOFFSET is
            /// running. It then turns the blocks to the target rotation and redraws the circle, the
            /// leader from the alignment and the station/offset label. An exception, such as the
            /// cursor lying beyond the alignment in offset mode, is logged and skips this step, so
            /// the blocks stay at their previous position.
            /// </summary>
            internal void UpdatePosition(Point3d point)
            {
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        // CMDNAMES lists the active command names; this check decides below
                        // whether the blocks are moved.
                        string command = (string)Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CMDNAMES");

                        // Fixed-offset mode keeps the cursor's station but replaces its offset
                        // with the configured one.
                        if (Settings.Default.userSignOffsetChkBox)
                        {
                            
                            double userOffset = 0;
                            double origOffset = 0;
                            double x = 0;
                            double y = 0;

                            Alignment align = trans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                            // StationOffset writes the station into origOffset and the actual
                            // offset into userOffset, and the next line overwrites that offset.
                            align.StationOffset(point.X, point.Y, ref origOffset, ref userOffset);

                            // With the cursor at station 120 and offset 7.3 and a setting of 5,
                            // BasePt becomes the point at station 120 and offset 5.
                            userOffset = Settings.Default.userOffSet;

                            // PointLocation turns that station and offset back into XY
                            // coordinates.
                            align.PointLocation(origOffset, userOffset, ref x, ref y);
                            BasePt = new Point3d(x, y, 0);
                            
                        }
                        else
                        {
                            BasePt = point;
                        }
                        
                        

                        string station = string.Empty;
                        string offset = string.Empty;

                        // The label's station and offset are taken at BasePt, so in fixed-offset
                        // mode they show the configured offset.
                        bool success = GetStationOffset(ref station, ref offset, alignId, BasePt);

                        Point3d center = PeltelinSigns.GetCenterPoint(blockIds);

                        // While AECCSTATIONOFFSET is among the active commands, the blocks are
                        // only rotated about their current center.
                        if (!command.Contains("AECCSTATIONOFFSET"))
                        {
                            // center follows the blocks to BasePt so the rotation below pivots
                            // about their new position.
                            MoveBlocks(blockIds, center, BasePt);
                            center = BasePt;
                        }

                        // Target rotation, from which startRotation is subtracted: the configured
                        // angle when updateAngle is set, plus the alignment angle at the cursor in
                        // Relative mode. With 90°, a start of 0.2 rad and an alignment angle of
                        // 0.5 rad, the target is 1.5708 - 0.2 + 0.5 = 1.8708 rad.
                        double rotation = 0;
                        if (updateAngle)
                        {
                            rotation = Settings.Default.userAngle * 0.017453292519943295; // degrees to radians
                        }
                           
                        // Subtracting the starting rotation turns the configured angle into an
                        // absolute block rotation rather than an added amount.
                        rotation -= startRotation;

                        // The alignment angle is taken at the cursor point, not at BasePt.
                        if (Settings.Default.userRotation == "Relative")
                            rotation += PeltelinSigns.GetAlignAngle(alignId, isPanel, point);

                        // Only the change is applied: if the last update reached 1.7 and the
                        // target is 1.8708, the blocks turn by 0.1708.
                        PeltelinSigns.RotateBlocks(blockIds, center, rotation - angleOld);
                        angleOld = rotation;

                        // The circle is sized with the Distance from the previous update, since
                        // Distance is refreshed further down.
                        circle.Diameter = Distance / 150;
                        circle.Center = BasePt;

                        ctm.UpdateTransient(circle, new IntegerCollection());

                        // The leader runs from the nearest alignment point to BasePt and shows
                        // where the blocks sit relative to the alignment.
                        Point3d closestPt = AlignClosestPoint(alignId, BasePt);

                        line.StartPoint = closestPt;
                        line.EndPoint = BasePt;

                        ctm.UpdateTransient(line, new IntegerCollection());

                        // Refreshing Distance here keeps the label and circle scaled to the
                        // current zoom on the next update.
                        PlacementGuide.ScreenExtents2(out Distance, Active.Editor);

                        acText.Height = Distance / 125;
                        acText.Position = BasePt;
                        // The label follows the UCS X direction, corrected by the view twist when
                        // userTwist is set.
                        acText.Rotation = dAng - tAng;

                        // The label shows " station,offset" with a leading space; a failed lookup
                        // shows a fixed message instead.
                        if (success)
                            acText.TextString = " " + station + "," + offset;
                        else
                            acText.TextString = "NO STATION OFFSET";

                        ctm.UpdateTransient(acText, new IntegerCollection());

                        trans.Commit();
                    }
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuideCommon - UpdatePosition: " + e.Message);
                }
            }
        }

        /// <summary>
        /// Moves blocks freely so their center follows the cursor. When userRotation is "Absolute",
        /// it also turns them about the cursor to the configured angle. In other modes no rotation
        /// happens here, and the free commands run RotateBlocksJig afterwards for "Relative".
        /// </summary>
        public class InsertFreeJig
        {
            private Point3d curPoint = new Point3d(0, 0, 0);
            /// <summary>
            /// Absolute rotation already applied; it changes only in "Absolute" mode.
            /// </summary>
            double angle = 0;

            private List<ObjectId> blockIds = null;

            public InsertFreeJig(ObjectId _blockIds)
            {
                blockIds = new List<ObjectId>();
                blockIds.Add(_blockIds);
            }

            public InsertFreeJig(List<ObjectId> _blockIds)
            {
                blockIds = _blockIds;
            }

            /// <summary>
            /// Prompts for a point with live preview. On OK the picked point is returned and
            /// applied again; on cancel the origin is returned. The returned string is empty on
            /// every path.
            /// </summary>
            public string Run(ref Point3d insertPoint)
            {
                try
                {
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);

                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);

                    PromptPointResult promptResult = Active.Editor.GetPoint("\nSpecify point:");

                    if (promptResult.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }

                    insertPoint = promptResult.Value;

                    UpdatePosition(promptResult.Value);

                    return string.Empty;
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuidePanelFree - Run: " + e.Message);
                }
                finally
                {
                    // Remove the callback from the main application
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);

                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                }
                return string.Empty;
            }

            internal void PointMonitor(object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// One preview step: moves every block by the same vector from their current center to
            /// the cursor, then applies any pending absolute rotation about the cursor.
            /// </summary>
            internal void UpdatePosition(Point3d point)
            {
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        curPoint = point;

                        // The center is computed once before any block moves, so every block gets
                        // the same displacement.
                        Vector3d vector = curPoint - PeltelinSigns.GetCenterPoint(blockIds);
                        Matrix3d moveMatrix = Matrix3d.Displacement(vector);

                        double rotation = 0;
                        // The configured angle in degrees becomes radians, so 45° gives 0.7854.
                        if (Settings.Default.userRotation == "Absolute")
                            rotation = Settings.Default.userAngle * 0.017453292519943295; // degrees to radians
                        else
                            rotation = 0;

                        // Only the difference is rotated: the first update turns by 0.7854, and
                        // later updates turn by 0 because angle already equals the target.
                        Matrix3d matRotation = Matrix3d.Rotation(rotation - angle, Vector3d.ZAxis, curPoint);

                        foreach (ObjectId objId in blockIds)
                        {
                            BlockReference br = trans.GetObject(objId, OpenMode.ForWrite) as BlockReference;
                            // Each block is moved before it is rotated, so the rotation pivots
                            // about the new center at curPoint.
                            br.TransformBy(moveMatrix);

                            // In any mode other than "Absolute" the blocks are translated only.
                            if (Settings.Default.userRotation == "Absolute")
                                br.TransformBy(matRotation);

                            br.Draw();
                        }

                        // Recorded only in "Absolute" mode, matching when the rotation is applied.
                        if (Settings.Default.userRotation == "Absolute")
                            angle = rotation;

                        trans.Commit();
                    }
                }
                catch (System.Exception e)
                {
                    LogUtility.Log("PlacementGuidePanelFree - UpdatePosition: " + e.Message);
                }
            }
        }
    }
}
