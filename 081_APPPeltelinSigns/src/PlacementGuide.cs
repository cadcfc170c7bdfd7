/*
 * Places road-sign panel and post blocks for the current sign assembly in a Civil 3D drawing, then
 * tags the placed blocks with data that other commands read back later. Each draw command follows
 * the same order. It inserts the blocks, lets the user drag them with a jig, either free or tied
 * to an alignment with a live station/offset readout, and treats a pick exactly at the origin as a
 * cancel. After a real pick it erases the assembly's earlier blocks, then writes xrecords or XData
 * onto the new ones and optionally groups and connects them. State is shared through
 * PeltelinSigns.CurAssembly and Settings.Default rather than passed between methods. The jigs hook
 * the editor's PointMonitor event while a GetPoint prompt is open, so every cursor move transforms
 * the real block references.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.ApplicationServices;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop;
using System.Drawing;
using System.Windows.Threading;
using Dralelin.Properties;
using Common;
using SignsCommon;
using System.Windows.Controls;
using System.IO;

using SignsVersion = Dralelin.Properties;

namespace APP.PeltelinSigns
{
    /// <summary>
    /// Static, so the helpers and commands read shared state from PeltelinSigns.CurAssembly and
    /// Settings.Default instead of instance fields. The three nested jig classes are the only types
    /// here that keep per-run state.
    /// </summary>
    public static class PlacementGuide
    {
        #region Sub Commands
        /// <summary>
        /// Creates a selectable named group keyed by groupName in the drawing's group dictionary
        /// and appends every id in objIds. The draw commands pass the assembly name, so one group
        /// is made per assembly placement. Any failure, such as an invalid id, is only logged and
        /// the caller gets no signal.
        /// </summary>
        internal static void GroupObjects(List<ObjectId> objIds, string groupName)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // The second constructor argument makes the group selectable, so picking one
                    // member selects the whole assembly.
                    Group group = new Group(groupName, true);
                    DBDictionary groupDic = (DBDictionary)trans.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForWrite);
                    groupDic.SetAt(groupName, group);
                    // The group has to be in the dictionary and registered with the transaction
                    // before Append is called, because members can only be added to a
                    // database-resident group.
                    trans.AddNewlyCreatedDBObject(group, true);
                    foreach (ObjectId objId in objIds)
                    {
                        group.Append(objId);
                    }
                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GroupObjects: " + ex.Message);
            }
        }

        /// <summary>
        /// Overload for free placement: there is no alignment, so a null alignment id and empty
        /// station and offset strings are passed on.
        /// </summary>
        internal static void AddPanelData(List<ObjectId> blockIds)
        {
            AddPanelData(blockIds, ObjectId.Null, string.Empty, string.Empty);
        }

        /// <summary>
        /// Pairs each non-blank panel of CurAssembly.Panels, in list order, with the next id in
        /// blockIds. For each pair it writes an optional PostCombined xrecord, then the Panel
        /// xrecord, then layer and properties. Example: panels [A, blank, B] with blockIds [id0,
        /// id1] give A to id0 and B to id1. If blockIds holds fewer ids than there are non-blank
        /// panels, the indexer throws, the exception is logged, and the remaining panels get no
        /// data.
        /// </summary>
        internal static void AddPanelData(List<ObjectId> blockIds, ObjectId alignId, string station, string offset)
        {
            try
            {
                // i counts only panels with a block name, so blockIds[i] lines up with the panel
                // unless a panel before it failed to insert.
                int i = -1;
                foreach (SignsCommon.SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                {
                    if (string.IsNullOrWhiteSpace(panel.BlockName))
                    {
                        continue; // Some panels are intentionally left blank
                    }
                    i++;
                    // The assembly name is stamped on the panel before its xrecord is written,
                    // because AddPanelXrecord stores panel.AssemblyName first.
                    // RemoveAssemblyPanels and GetAlignment later match blocks by that stored
                    // name.
                    panel.AssemblyName = PeltelinSigns.CurAssembly.Name;

                    if (PeltelinSigns.CurAssembly.Combined)
                    {
                        // AddPostCombined reads CurAssembly.Post.AssemblyName, so the name has to
                        // be set on the post before the call.
                        PeltelinSigns.CurAssembly.Post.AssemblyName = PeltelinSigns.CurAssembly.Name;
                        //add PostCombined
                        AddPostCombined(blockIds[i]);
                    }

                    // add Panel
                    AddPanelXrecord(blockIds[i], panel, station, offset, alignId);

                    // Panels whose class starts with "Spec" (case-sensitive) keep whatever layer
                    // and properties their block was inserted with. A null PanelClass throws here
                    // and ends the loop through the outer catch.
                    if (!panel.PanelClass.StartsWith("Spec"))
                    {
                        // The destination layer comes from the application settings' mapping of
                        // panel class to layer. The panel's State is passed along with it.
                        CADProperties.SetEntityProperties(blockIds[i], true, panel.State, PeltelinSigns.appSettings.GetPanelClassLayer(panel.PanelClass), Active.Database);
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - AddPanelData: " + ex.Message);
            }
        }
        #endregion Sub Commands

        #region Civil Commands
        /// <summary>
        /// Snaps curPoint onto a line perpendicular to the alignment at the given station and
        /// returns the snapped point. The signed distance from the alignment comes back through
        /// offset. The perpendicular runs from alignPoint + D·perp to alignPoint − D·perp, where D
        /// is the current view's diagonal in world units, so it reaches past the visible screen. If
        /// station is below 0 or above align.Length, curPoint is returned unchanged and offset is
        /// left as the caller passed it.
        /// </summary>
        public static Point3d GetAlignmentStationPoint(Alignment align, double station, ref double offset, Point3d curPoint)
        {
            try
            {
                if (station > align.Length
                    || station < 0)
                {
                    return curPoint;
                }

                // SCREENSIZE holds the current viewport size in pixels. Its two corners are
                // converted to world points to measure how much drawing the view shows.
                Point2d p0 = (Point2d)Application.GetSystemVariable("SCREENSIZE");
                System.Drawing.Point ltScreen = new System.Drawing.Point(0, 0);
                System.Drawing.Point rbScreen = new System.Drawing.Point((int)p0.X, (int)p0.Y);
                Point3d scrLeft = Active.Editor.PointToWorld(ltScreen, 0); Point3d ltWorld = scrLeft;
                ltWorld = scrLeft;
                Point3d scrRight = Active.Editor.PointToWorld(rbScreen, 0); Point3d rbWorld = scrRight;
                rbWorld = scrRight;
                double Distance = ltWorld.DistanceTo(rbWorld);

                // GetPointAtDist takes a distance from the alignment's start rather than a
                // station. Example: station 1500 on an alignment starting at 1000 gives a distance
                // of 500.
                Point3d alignPoint = align.GetPointAtDist(station - align.StartingStation);
                Vector3d alignVector = align.GetFirstDerivative(alignPoint);
                Vector3d alignPerpen = alignVector.GetPerpendicularVector();
                // Both endpoints are built with Z = 0, so the snapping is done in plan.
                Point3d stationPoint1 = new Point3d((alignPoint.X - (Distance * alignPerpen.X)), (alignPoint.Y - (Distance * alignPerpen.Y)), 0);
                Line stationPerp = new Line(new Point3d((alignPoint.X + (Distance * alignPerpen.X)), (alignPoint.Y + (Distance * alignPerpen.Y)), 0), stationPoint1);
                // Passing false means no extension, so the result is clamped to the segment of
                // length 2·D.
                Point3d stationDest = stationPerp.GetClosestPointTo(curPoint, false);
                // Offset is the distance from the segment's start (the +perp end) minus half the
                // length. Example: with D = 100 and curPoint 5 units toward −perp, the distance is
                // 105 and the length is 200, so the offset is 105 − 100 = 5. A point on the +perp
                // side gives a negative offset.
                offset = stationPerp.GetDistAtPoint(stationDest) - (stationPerp.Length / 2);
                return stationDest;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentStationPoint: " + ex.Message);
            }
            // Reached only after an exception. curPoint is returned and offset keeps whatever
            // value it held before the failing step.
            return curPoint;
        }

        /// <summary>
        /// Inverse of GetAlignmentStationPoint: finds the point at the station and moves it by
        /// offset along −perp, so a positive offset lands on the same side as a positive offset
        /// there. Example: offset 5 gives stationPoint − 5·perp. On failure it returns the world
        /// origin.
        /// </summary>
        public static Point3d GetAlignmentStationOffsetPoint(Alignment align, double station, double offset)
        {
            try
            {
                Point3d stationPoint = align.GetPointAtDist(station - align.StartingStation);
                Vector3d alignVector = align.GetFirstDerivative(stationPoint);
                Vector3d alignPerp = alignVector.GetPerpendicularVector();

                // Z is forced to 0, like the other alignment helpers in this class.
                Point3d pointOffset = new Point3d(stationPoint.X - (offset * alignPerp.X), stationPoint.Y - (offset * alignPerp.Y), 0);

                return pointOffset;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentStationOffsetPoint: " + ex.Message);
            }
            return new Point3d(0, 0, 0);
        }

        /// <summary>
        /// Projects curPoint onto the infinite line through the station point perpendicular to the
        /// alignment. The second line endpoint only fixes the direction, because the projection
        /// below extends the line. Unlike GetAlignmentStationPoint, no station range check is done
        /// here, so an out-of-range station reaches GetPointAtDist, and that failure returns
        /// curPoint.
        /// </summary>
        public static Point3d GetAlignmentPoint(Alignment align, double station, Point3d curPoint)
        {
            try
            {
                Point3d alignPoint = align.GetPointAtDist(station - align.StartingStation);
                Vector3d alignVector = align.GetFirstDerivative(alignPoint);
                Vector3d alignPerp = alignVector.GetPerpendicularVector();
                Point3d stationPoint2 = new Point3d((alignPoint.X + (alignPerp.X)), (alignPoint.Y + (alignPerp.Y)), 0);
                Line stationPerp = new Line(alignPoint, stationPoint2);
                // Passing true extends the line, so any offset distance is allowed.
                return stationPerp.GetClosestPointTo(curPoint, true);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentPoint: " + ex.Message);
            }
            return curPoint;
        }
        #endregion Civil Commands



        #region Misc Commands
        /// <summary>
        /// Writes the world length of the current view's diagonal to Distance. Distance starts at
        /// 1, so if the conversion throws, callers that divide by it still get a nonzero value.
        /// InsertOnAlignmentJig scales its marker by Distance/150 and its text by Distance/125.
        /// Example: a 300-unit diagonal gives a 2-unit circle and 2.4-unit text.
        /// </summary>
        public static void ScreenExtents2(out double Distance, Editor ed1)
        {
            Distance = 1;
            try
            {
                Point2d p0 = (Point2d)Application.GetSystemVariable("SCREENSIZE");
                System.Drawing.Point ltScreen = new System.Drawing.Point(0, 0);
                System.Drawing.Point rbScreen = new System.Drawing.Point((int)p0.X, (int)p0.Y);
                Point3d scrLeft = ed1.PointToWorld(ltScreen, 0); Point3d ltWorld = scrLeft;
                ltWorld = scrLeft;
                Point3d scrRight = ed1.PointToWorld(rbScreen, 0); Point3d rbWorld = scrRight;
                rbWorld = scrRight;
                // The same corner-to-corner measurement as in GetAlignmentStationPoint, but here
                // it uses the editor passed in rather than the active one.
                Distance = ltWorld.DistanceTo(rbWorld);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - ScreenExtents2: " + ex.Message);
            }
        }

        /// <summary>
        /// Builds the post's quantity data as "key=value" strings and writes them to the block
        /// reference's XData under three registered application names. The first application holds
        /// a 1070 integer followed by every string. The other two hold a 1070 integer and the
        /// PayName only. On any failure the block is left as it was and the error is logged.
        /// </summary>
        internal static void SetPostXData(ObjectId id, string alignmentname, SignPost post)
        {
            try
            {
                List<string> PostXrecord = new List<string>();

                // As written, the post's PayName is stored under the PayItem key and its PayItem
                // under the Description key.
                PostXrecord.Add("PayItem=" + post.PayName);
                PostXrecord.Add("Description=" + post.PayItem);
                // GetBlockLayer opens its own transaction and returns an empty string on failure,
                // so a bad id gives "Layer=" here rather than throwing.
                PostXrecord.Add("Layer=" + GetBlockLayer(id));
                PostXrecord.Add("Block=" + post.BlockName);

                // When PI or its attributes are missing, the four compute keys are left out and a
                // log line is written, but the rest of the XData is still built and saved.
                if (post.PI != null && post.PI.attributes != null)
                {
                    PostXrecord.Add("ComputeMethod=" + post.PI.attributes.ComputeMethod);
                    PostXrecord.Add("ComputeMethodType=" + post.PI.attributes.ComputeMethodType);
                    PostXrecord.Add("QuantityFactor=" + post.PI.attributes.QuantityFactor);
                    PostXrecord.Add("BlockScale=" + post.PI.attributes.BlockScale);
                }
                else
                {
                    LogUtility.Log("PlacementGuideCommon.SetPostXData() post.PI invalid");

                }

                // Only the file name of the post block library setting is stored; its folder is
                // dropped.
                PostXrecord.Add("BlockLibrary=" + Path.GetFileName(SignsVersion.Settings.Default.userPostBlockLib));
                PostXrecord.Add("CategoryPath=");
                PostXrecord.Add("AlignmentName=" + alignmentname);

                if (post.PI != null && post.PI.attributes != null)
                {
                    // Each adhoc entry becomes one string joined by commas, in the order Name,
                    // Type, Locked, Value. Commas inside the values are not escaped. A null adhoc
                    // collection throws, and through the outer catch no XData is written at all.
                    for (int i = 0; i < post.PI.attributes.adhoc.Count(); i++)
                    {
                        PostXrecord.Add("adhoc=" + post.PI.attributes.adhoc[i].Name +
                                         "," + post.PI.attributes.adhoc[i].Type +
                                         "," + post.PI.attributes.adhoc[i].Locked +
                                         "," + post.PI.attributes.adhoc[i].Value);
                    }
                }
                else
                {
                    LogUtility.Log("PlacementGuideCommon.SetPostXData() post.PI invalid");
                }


                // The unit of measure is looked up by the post's PayName.
                PostXrecord.Add("UnitOfMeasure=" + PayItemDBUtility.GetUnitOfMeasureFromAECMerge(post.PayName));
                
                // All three application names are registered before the XData is assigned. AutoCAD
                // rejects XData whose application name is not in the RegApp table.
                DimensionCmds.AddRegAppTableRecord(new List<string> { "ZalroRa", "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters" });
                ResultBuffer PostXDataResultBuffer = new ResultBuffer();

                // In the DXF standard, group code 1001 starts an application's section, 1000 is a
                // string and 1070 is a 16-bit integer. Every value that follows belongs to the
                // most recent 1001 entry.
                PostXDataResultBuffer.Add(new TypedValue(1001, "ZalroRa"));
                PostXDataResultBuffer.Add(new TypedValue(1070, 12));
                foreach (string record in PostXrecord)
                {
                    PostXDataResultBuffer.Add(new TypedValue(1000, record));
                }

                PostXDataResultBuffer.Add(new TypedValue(1001, "AeccUiQTOPayItemFormulaParameters"));
                PostXDataResultBuffer.Add(new TypedValue(1070, (short)1));
                PostXDataResultBuffer.Add(new TypedValue(1000, post.PayName));

                PostXDataResultBuffer.Add(new TypedValue(1001, "AeccUiQTOEntityPayItemData"));
                PostXDataResultBuffer.Add(new TypedValue(1070, (short)2));
                PostXDataResultBuffer.Add(new TypedValue(1000, post.PayName));

                // The cast throws if id is not a block reference, and the XData is then not
                // written.
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForWrite);
                    br.XData = PostXDataResultBuffer;
                    PostXDataResultBuffer.Dispose();
                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - SetPostXData: " + ex.Message);
            }
        }

        /// <summary>
        /// Links a block to an alignment by storing the alignment's handle in an "Alignment"
        /// xrecord on the block. A handle is used because it stays the same across drawing
        /// sessions, while an ObjectId does not. GetAlignment and GetAlignNameFromSign read TVs[0]
        /// back as a hexadecimal handle string.
        /// </summary>
        private static void AddAlignXrecord(ObjectId brId, ObjectId alignId)
        {
            try
            {
                ResultBuffer AlignRB = new ResultBuffer();
                AlignRB.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(alignId))); //Alignment

                PeltelinSigns.AddXrecord(brId, "Alignment", AlignRB);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - AddAlignXrecord: " + ex.Message);
            }
        }

        /// <summary>
        /// Given a state and the optional overrideName, gets the override sign layer
        /// </summary>
        /// <param name="state">state: ex Alabama</param>
        /// <param name="overrideName">overrideName: sign layer</param>
        /// <param name="db">database of selected entity</param>
        /// <returns></returns>
        internal static ObjectId GetDestinationLayer(bool isPanel, string state, string overrideName, Database db)
        {
            // Resolves the layer id for a panel or post. An empty or whitespace state returns
            // Null. Otherwise the normalized state picks a panel or post layer from the settings.
            // A non-empty overrideName replaces that choice. The names "bylayer" and "byblock" get
            // special ids, and any other name is looked up in db's layer table. Null is returned
            // when nothing matches or on failure.
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    string layer = "";
                    string panelLayer = "";

                    if (string.IsNullOrWhiteSpace(state))
                    {
                        trans.Commit();
                        return ObjectId.Null; // User didn't touch the guide panel. Don't get layer from it.
                    }
                    // Spaces are removed and the text is lowercased before the settings lookup.
                    // Example: "New York" becomes "newyork".
                    state = state.Replace(" ", string.Empty).ToLower();

                    if (isPanel)
                    {
                        panelLayer = PeltelinSigns.appSettings.GetPanelLayer(state);
                    }
                    else
                    {
                        panelLayer = PeltelinSigns.appSettings.GetPostLayer(state);
                    }

                    if (!string.IsNullOrEmpty(panelLayer))
                    {
                        layer = panelLayer;
                    }

                    // The override always wins over the state mapping, even when the mapping found
                    // a layer.
                    if (!string.IsNullOrEmpty(overrideName))
                    {
                        layer = overrideName;
                    }

                    // The comparison is trimmed and case-insensitive, so " ByLayer " matches. In
                    // that case the id comes from SymbolUtilityServices.GetLinetypeByLayerId for
                    // db.
                    if (layer.ToLower().Trim() == "bylayer")
                    {
                        trans.Commit();
                        return SymbolUtilityServices.GetLinetypeByLayerId(db);
                    }
                    else if (layer.ToLower().Trim() == "byblock")
                    {
                        trans.Commit();
                        return SymbolUtilityServices.GetLinetypeByBlockId(db);
                    }

                    LayerTable lt = trans.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;
                    // A layer name that is not in db's layer table falls through to the Null
                    // return at the end.
                    if (!string.IsNullOrEmpty(layer) && lt.Has(layer))
                    {
                       
                        trans.Commit();
                        return lt[layer];
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetDestinationLayer: " + ex.Message);
            }
            return ObjectId.Null;
        }

        /// <summary>
        /// Does nothing when CMDNAMES is empty, meaning no command is active. Otherwise it posts
        /// two Escape characters (character 27) to the active document. Two are sent so that a
        /// command nested inside another is cancelled too.
        /// </summary>
        internal static void ClearCommand()
        {
            try
            {
                if (string.IsNullOrEmpty((string)Application.GetSystemVariable("CMDNAMES")))
                {
                    return;
                }
                char Esc = (char)27;
                Active.AcadDocument.PostCommand(Esc.ToString());
                Active.AcadDocument.PostCommand(Esc.ToString());
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - ClearCommand: " + ex.Message);
            }
        }

        /// <summary>
        /// Given a panel, get any field elements and store them in panel.Fields for futher use
        /// </summary>
        /// <param name="panel">A sign panel</param>
        public static void SetFields(SignPanel panel)
        {
            // Resets the panel's field slots, then opens the panel's block library drawing
            // read-only as a side database. It finds the block definition by name and marks every
            // attribute definition tagged FIELD1 to FIELD6: that slot's text is set to empty and
            // FieldsUsed is set to true. Only AutoCAD runtime exceptions are caught here. A block
            // name missing from the library's block table is caught and logged, while other
            // exception types leave the method.
            Database acSourceDatabase = null;
            try
            {
                if (panel == null)
                    return;

                // The fields are cleared before any early return, so a panel whose library cannot
                // be read ends up with no fields marked.
                panel.ClearFields();

                string folder = panel.BlockLibrary;
                string blockName = panel.BlockName;
                string blockLibrary = string.Empty;

                if (string.IsNullOrWhiteSpace(blockName))
                    return; //first ticket applycommand from application combobox

                // Panel classes that use the guide sign read from the single custom guide drawing
                // set in the settings. Their BlockLibrary value is not consulted.
                if (PeltelinSigns.appSettings.UseGuideSign(panel.PanelClass))
                {
                    blockLibrary = Settings.Default.userCustomGuide;
                    folder = new System.IO.FileInfo(blockLibrary).DirectoryName;
                }
                else
                {
                    //Guide signs doesn't use the BlockLibrary field, so don't check for it. Instead do the blockFolder check after GuideSign check
                    if (string.IsNullOrWhiteSpace(folder))
                        return; //first ticket applycommand from application combobox

                    // The folder setting and the panel's BlockLibrary are joined by plain
                    // concatenation, so the separator between them has to be part of one of the
                    // two strings.
                    blockLibrary = Settings.Default.userPanelBlockFolder + folder;
                }

                // A missing library file ends the method quietly, with the fields already cleared.
                if (!File.Exists(blockLibrary))
                    return; //config file missing

                // An empty side database holds the library drawing, so it never becomes an open
                // document. The using block disposes it at the end.
                using (acSourceDatabase = new Database(false, false))
                {
                    using (Active.Document.LockDocument())
                    {
                        // The library is opened for reading with shared read access, so other
                        // sessions can still open it. The null argument means no password.
                        acSourceDatabase.ReadDwgFile(blockLibrary, FileOpenMode.OpenForReadAndReadShare, true, null);

                        using (Transaction SourceTr = acSourceDatabase.TransactionManager.StartOpenCloseTransaction())
                        {
                            BlockTable acSourceBlockTable = (BlockTable)SourceTr.GetObject(acSourceDatabase.BlockTableId, OpenMode.ForRead);
                            BlockTableRecord acSourceBlockTableRecord = (BlockTableRecord)SourceTr.GetObject(acSourceBlockTable[blockName], OpenMode.ForRead);

                            if (acSourceBlockTableRecord.HasAttributeDefinitions)
                            {
                                foreach (ObjectId AttDefId in acSourceBlockTableRecord)
                                {
                                    AttributeDefinition acAtt = SourceTr.GetObject(AttDefId, OpenMode.ForRead) as AttributeDefinition;
                                    if (acAtt == null)
                                        continue;
                                    // Tags match exactly and case-sensitively. A tag such as
                                    // "Field1" or "FIELD7" is ignored, and a repeated tag just
                                    // sets the same slot again.
                                    switch (acAtt.Tag)
                                    {
                                        case "FIELD1":
                                            {
                                                panel.Fields[0] = string.Empty;
                                                panel.FieldsUsed[0] = true;
                                                break;
                                            }
                                        case "FIELD2":
                                            {
                                                panel.Fields[1] = string.Empty;
                                                panel.FieldsUsed[1] = true;
                                                break;
                                            }
                                        case "FIELD3":
                                            {
                                                panel.Fields[2] = string.Empty;
                                                panel.FieldsUsed[2] = true;
                                                break;
                                            }
                                        case "FIELD4":
                                            {
                                                panel.Fields[3] = string.Empty;
                                                panel.FieldsUsed[3] = true;
                                                break;
                                            }
                                        case "FIELD5":
                                            {
                                                panel.Fields[4] = string.Empty;
                                                panel.FieldsUsed[4] = true;
                                                break;
                                            }
                                        case "FIELD6":
                                            {
                                                panel.Fields[5] = string.Empty;
                                                panel.FieldsUsed[5] = true;
                                                break;
                                            }
                                    }

                                }
                            }
                            SourceTr.Commit();
                        }
                    }
                }
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - SetFields: " + ex.Message);
            }
        }

        /// <summary>
        /// Erases every model-space block reference that has a Panel xrecord whose stored assembly
        /// name equals assemblyName, then cleans up labels. The draw commands call it after the jig
        /// pick and before the new blocks get their Panel xrecords. That order is what lets the
        /// earlier placement of the same assembly be removed while the untagged new blocks survive.
        /// </summary>
        public static void RemoveAssemblyPanels(string assemblyName)
        {
            try
            { 
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    // Model space is only read. Erasing entities while walking it needs each
                    // entity opened for write, not the block table record.
                    BlockTableRecord ms = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);
                    foreach (ObjectId id in ms)
                    {
                        // The DXF class name is checked from the ObjectId without opening the
                        // object, which cheaply skips everything that is not a block reference.
                        if (id.ObjectClass.DxfName != "INSERT")
                        {
                            continue;
                        }
                        if (!PeltelinSigns.ContainsXrecord(id, "Panel"))
                        {
                            continue;
                        }
                        // The name comparison is exact and case-sensitive.
                        if (assemblyName != PeltelinSigns.GetPanelAssemblyNameXrecord(id))
                        {
                            continue;
                        }
                        Autodesk.AutoCAD.DatabaseServices.Entity e = (Autodesk.AutoCAD.DatabaseServices.Entity)trans.GetObject(id, OpenMode.ForWrite);
                        e.Erase();
                    }

                    trans.Commit();
                }

                // Runs after the erase has been committed.
                RefreshEvent.CleanLabels();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - RemoveAssemblyPanels: " + ex.Message);
            }
        }

        /// <summary>
        /// Same as RemoveAssemblyPanels but for blocks with a Post xrecord, matched by the assembly
        /// name stored there. The post commands call it after the pick and before the new post is
        /// tagged, so only the earlier post of the assembly is erased.
        /// </summary>
        public static void RemoveAssemblyPosts(string assemblyName)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord ms = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);
                    foreach (ObjectId id in ms)
                    {
                        if (id.ObjectClass.DxfName != "INSERT")
                        {
                            continue;
                        }
                        if (!PeltelinSigns.ContainsXrecord(id, "Post"))
                        {
                            continue;
                        }
                        if (assemblyName != PeltelinSigns.GetPostAssemblyNameXrecord(id))
                        {
                            continue;
                        }
                        Autodesk.AutoCAD.DatabaseServices.Entity e = (Autodesk.AutoCAD.DatabaseServices.Entity)trans.GetObject(id, OpenMode.ForWrite);
                        e.Erase();
                    }

                    trans.Commit();
                }

                RefreshEvent.CleanLabels();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - RemoveAssemblyPosts: " + ex.Message);
            }
        }
        #endregion Misc Commands

        #region Get Commands
        /// <summary>
        /// Returns the id of the first alignment in the active Civil document whose name equals
        /// alignmentName exactly and case-sensitively, or Null if none does. There is no catch
        /// here, so exceptions reach the calling command's handler.
        /// </summary>
        internal static ObjectId GetAlignmentIdFromAlignmentName(string alignmentName)
        {
            using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alignIds = CivilApplication.ActiveDocument.GetAlignmentIds();
                foreach (ObjectId id in alignIds)
                {
                    Alignment align = (Alignment)trans.GetObject(id, OpenMode.ForRead);
                    if (!align.Name.Equals(alignmentName))
                    {
                        continue;
                    }
                    trans.Commit();
                    return align.Id;
                }
                trans.Commit();
            }
            return ObjectId.Null;
        }

        /// <summary>
        /// Finds the alignment already linked to an assembly. It scans model-space block references
        /// in order and keeps those whose Panel xrecord, or failing that Post xrecord, names this
        /// assembly. The first one whose Alignment xrecord resolves to a live alignment wins. The
        /// result is Null when nothing matches or on any failure.
        /// </summary>
        internal static ObjectId GetAlignment(string assemblyName)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord ms = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);
                    foreach (ObjectId id in ms)
                    {
                        if (id.ObjectClass.DxfName != "INSERT")
                        {
                            continue;
                        }
                        Autodesk.AutoCAD.DatabaseServices.Entity e = (Autodesk.AutoCAD.DatabaseServices.Entity)trans.GetObject(id, OpenMode.ForRead);
                        // A block with a Panel xrecord is judged only by the panel's assembly
                        // name; its Post xrecord is not looked at.
                        if (PeltelinSigns.ContainsXrecord(id, "Panel"))
                        {
                            if (assemblyName != PeltelinSigns.GetPanelAssemblyNameXrecord(id))
                            {
                                continue;
                            }
                        }
                        else if (PeltelinSigns.ContainsXrecord(id, "Post"))
                        {
                            if (assemblyName != PeltelinSigns.GetPostAssemblyNameXrecord(id))
                            {
                                continue;
                            }
                        }
                        else
                        {
                            continue;
                        }
                        ObjectId edId = e.ExtensionDictionary;
                        if (edId.IsNull)
                        {
                            continue;
                        }
                        DBDictionary ed = (DBDictionary)trans.GetObject(edId, OpenMode.ForRead);
                        if (ed == null)
                            continue;

                        if (ed.Contains("Alignment"))
                        {
                            TypedValue[] TVs = ((Xrecord)trans.GetObject(ed.GetAt("Alignment"), OpenMode.ForRead)).Data.AsArray();
                            // The stored handle is parsed as hexadecimal. Example: "1F" gives 31.
                            // A value that is not valid hexadecimal throws, which ends the whole
                            // scan through the outer catch and returns Null.
                            Handle handle = new Handle(Convert.ToInt64((TVs[0].Value).ToString(), 16));
                            ObjectId alignId = ObjectId.Null;
                            e.Database.TryGetObjectId(handle, out alignId);
                            // The id has to be valid and not erased, directly or through an erased
                            // owner, before it counts as a link.
                            if (!alignId.IsNull && alignId.IsValid && !alignId.IsErased && !alignId.IsEffectivelyErased)
                            {
                                trans.Commit(); //must commit here!
                                return alignId;
                            }
                        }
                    }
                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignment: " + ex.Message);
            }
            return ObjectId.Null;
        }

        /// <summary>
        /// Returns the alignment's starting station. On failure it returns 0, which looks the same
        /// as an alignment that really starts at station 0.
        /// </summary>
        internal static double GetAlignmentStart(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = (Alignment)trans.GetObject(id, OpenMode.ForRead);
                    double start = align.StartingStation;
                    trans.Commit();
                    return start;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentStart: " + ex.Message);
            }
            return 0.00;
        }
        #endregion Get Commands

        #region Post Function Commands

        /// <summary>
        /// Gets StationOffset out of ByRef objects station and offset
        /// </summary>
        /// <param name="stationString">Object to store station/offset in</param>
        /// <param name="offsetString">Object to store offset in</param>
        /// <param name="alignId">Alignment to use to calculate station/offset</param>
        /// <param name="point">A point to snap to the alignment to calculate station/offset</param>
        /// <returns></returns>
        internal static bool GetStationOffset(ref string stationString, ref string offsetString, ObjectId alignId, Point3d point)
        {
            // Converts a plan point to station and offset strings for the alignment. The station
            // string follows the alignment's station equations, and the offset has two decimals.
            // Example: an offset of 3.456 becomes "3.46". Any exception, such as a point that
            // cannot be projected onto the alignment, returns false without logging and leaves
            // both strings as they were.
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = (Alignment)trans.GetObject(alignId, OpenMode.ForRead);
                    double offset = 0.0;
                    double station = 0.0;
                    align.StationOffset(point.X, point.Y, ref station, ref offset);
                    stationString = align.GetStationStringWithEquations(station);
                    // "F2" formatting uses the current culture's decimal separator.
                    offsetString = offset.ToString("F2");
                    trans.Commit();
                    return true;
                }
            }
            catch
            {
            }
            return false;
        }
        #endregion Post Function Commands

        #region Block Get Commands
        /// <summary>
        /// Returns the block reference's layer name, or an empty string if id is not a readable
        /// block reference.
        /// </summary>
        internal static string GetBlockLayer(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForRead);
                    string layer = br.Layer;
                    trans.Commit();
                    return layer;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetBlockLayer: " + ex.Message);
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the alignment's name, or an empty string on failure.
        /// </summary>
        internal static string GetAlignName(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment a = (Alignment)trans.GetObject(id, OpenMode.ForRead);
                    string name = a.Name;
                    trans.Commit();
                    return name;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignName: " + ex.Message);
            }
            return string.Empty;
        }

        /// <summary>
        /// Copies the current assembly's post data into a "PostCombined" xrecord on a panel block.
        /// The extension dictionary and the xrecord are created on first use, and any earlier data
        /// in the xrecord is fully replaced. The nine values follow the same order as the first
        /// nine of AddPostXrecord: assembly, pay name, installation, mounting, state, sign type,
        /// option, timestamp, block name.
        /// </summary>
        internal static void AddPostCombined(ObjectId panelId)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = (BlockReference)trans.GetObject(panelId, OpenMode.ForWrite);
                    if (br.ExtensionDictionary.IsNull)
                    {
                        // Creating the extension dictionary requires the block to be open for
                        // write, which it is here.
                        br.CreateExtensionDictionary();
                    }
                    ObjectId edId = br.ExtensionDictionary;
                    DBDictionary ed = (DBDictionary)trans.GetObject(edId, OpenMode.ForWrite);
                    Xrecord xRec = null;
                    if (!ed.Contains("PostCombined"))
                    {
                        xRec = new Xrecord();
                        xRec.Data = new ResultBuffer();
                        ed.SetAt("PostCombined", xRec);
                        trans.AddNewlyCreatedDBObject(xRec, true);
                    }
                    // The xrecord is fetched again by key, so the same write path serves both a
                    // new xrecord and an existing one.
                    xRec = (Xrecord)trans.GetObject(ed.GetAt("PostCombined"), OpenMode.ForWrite);
                    ResultBuffer xRecRB = new ResultBuffer();
                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.AssemblyName)); //assembly
                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.PayName)); //pay item number
                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.Installation)); //ground, overhead...
                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.Mounting)); //multiple post, cantilever...
                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.State)); //State
                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.SignType)); //panel type
                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.Option)); //Old, Repl...

                    // The .NET Ticks count of the assembly's creation time. The same value is
                    // written into the Panel and Post xrecords of the same assembly.
                    xRecRB.Add(new TypedValue((int)DxfCode.Int64, PeltelinSigns.CurAssembly.CreatedTime.Ticks)); //timestamp

                    xRecRB.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.BlockName)); //block name
                    xRec.Data = xRecRB;

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - AddPostCombined: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the block's rotation in radians, or 0 on failure. InsertOnAlignmentJig uses it
        /// to capture the first block's starting rotation.
        /// </summary>
        public static double GetBlockAngle(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForRead);
                    double rot = br.Rotation;
                    trans.Commit();
                    return rot;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetBlockAngle: " + ex.Message);
            }
            return 0.0;
        }
        #endregion Block Get Commands

        #region Alignment Number Commands
        /// <summary>
        /// Returns the nearest point on the alignment itself, not extended. It returns the origin
        /// on failure. The alignment jig draws its leader line from this point.
        /// </summary>
        private static Point3d AlignClosestPoint(ObjectId alignId, Point3d point)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = (Alignment)trans.GetObject(alignId, OpenMode.ForRead);
                    Point3d p = align.GetClosestPointTo(point, false);
                    trans.Commit();
                    return p;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - AlignClosestPoint: " + ex.Message);
            }
            return new Point3d();
        }

        /// <summary>
        /// Formats a station with the alignment's station equations. It returns an empty string on
        /// failure.
        /// </summary>
        private static string AlignStationEquation(ObjectId alignId, double station)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = (Alignment)trans.GetObject(alignId, OpenMode.ForRead);
                    string st = align.GetStationStringWithEquations(station);
                    trans.Commit();
                    return st;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - AlignStationEquation: " + ex.Message);
            }
            return string.Empty;
        }
        #endregion Alignment Number Commands

        #region Add Block Xrecord Commands
        /// <summary>
        /// Follows a sign block's Alignment xrecord to the alignment's name. It returns "N/A" when
        /// the block has no extension dictionary, has no Alignment entry, points to a handle that
        /// no longer resolves to a live object, or when anything throws. The handle is resolved
        /// against the active database.
        /// </summary>
        internal static string GetAlignNameFromSign(ObjectId signId)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = (BlockReference)trans.GetObject(signId, OpenMode.ForRead);
                    ObjectId edId = br.ExtensionDictionary;
                    if (edId.IsNull)
                    {
                        trans.Commit();
                        return "N/A";
                    }
                    DBDictionary ed = (DBDictionary)trans.GetObject(edId, OpenMode.ForRead);
                    if (!ed.Contains("Alignment"))
                    {
                        trans.Commit();
                        return "N/A";
                    }
                    TypedValue[] TVs = ((Xrecord)trans.GetObject(ed.GetAt("Alignment"), OpenMode.ForRead)).Data.AsArray();
                    Handle handle = new Handle(Convert.ToInt64((TVs[0].Value).ToString(), 16));
                    ObjectId alignId = ObjectId.Null;
                    Active.Database.TryGetObjectId(handle, out alignId);
                    if (alignId.IsNull || !alignId.IsValid || alignId.IsErased || alignId.IsEffectivelyErased)
                    {
                        trans.Commit();
                        return "N/A";
                    }
                    Alignment a = (Alignment)trans.GetObject(alignId, OpenMode.ForRead);
                    string name = a.Name;
                    trans.Commit();
                    return name;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignNameFromSign: " + ex.Message);
            }
            return "N/A";
        }

        /// <summary>
        /// Builds the 15-value Panel xrecord in a fixed order and stores it on the block under the
        /// key "Panel". Readers pick values by position, so new values have to go at the end to
        /// keep the existing order intact. For panel-only assemblies, the pay name and description
        /// are taken from the assembly's post instead of the panel.
        /// </summary>
        private static void AddPanelXrecord(ObjectId id, SignPanel panel, string station, string offset, ObjectId alignId)
        {
            try
            {
                ResultBuffer PanelRB = new ResultBuffer();

                string payItem = panel.PayName;
                string payDesc = panel.PayItem;
             
                SignPost post = PeltelinSigns.CurAssembly.Post;

                if (PeltelinSigns.CurAssembly.IsPanelOnly)
                {
                    payItem = post.PayName;
                    payDesc = post.PayItem;
                }
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, panel.AssemblyName)); //assembly
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, panel.Application)); //application
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, panel.PanelClass)); //class
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, panel.PanelName)); //panel code
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, panel.PanelDescription)); //name
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, panel.PanelSize)); //panel size letter
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, panel.State)); //state
                    // Front is stored as a boolean and Row and Column as 32-bit integers. Every
                    // other value except the timestamp and area is text.
                    PanelRB.Add(new TypedValue((int)DxfCode.Bool, panel.Front)); //front or back
                    PanelRB.Add(new TypedValue((int)DxfCode.Int32, panel.Row)); //row
                    PanelRB.Add(new TypedValue((int)DxfCode.Int32, panel.Column)); //column
                    // The same creation ticks as in the Post and PostCombined records.
                    PanelRB.Add(new TypedValue((int)DxfCode.Int64, PeltelinSigns.CurAssembly.CreatedTime.Ticks)); //timestamp
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, payItem)); //Pay Name
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, payDesc)); //Pay Item
                    PanelRB.Add(new TypedValue((int)DxfCode.Real, panel.Area)); //Area
                    // The alignment name comes from the active-alignment setting. It is an empty
                    // string when no alignment name is set.
                    PanelRB.Add(new TypedValue((int)DxfCode.Text, SignsVersion.Settings.Default.userActiveAlignmentName)); //Alignment Name

                PeltelinSigns.AddXrecord(id, "Panel", PanelRB);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - AddPanelXrecord: " + ex.Message);
            }
        }

        /// <summary>
        /// Writes the Post xrecord. It holds ten fixed values, ending with the active alignment
        /// name, followed by one number-and-description pair for each pay item. Example: a post
        /// with 2 pay items gives 14 values, so the number of pairs is (count − 10) / 2. A null
        /// PayItems collection throws, and the xrecord is then not written.
        /// </summary>
        private static void AddPostXrecord(ObjectId id, SignPost post, string station, string offset)
        {
            try
            {
                ResultBuffer PostRB = new ResultBuffer();
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.AssemblyName)); //assembly
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.PayName)); //pay item number
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.Installation)); //ground, overhead...
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.Mounting)); //multiple post, cantilever...
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.State)); //State
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.SignType)); //panel type
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.Option)); //Old, Repl...
                    PostRB.Add(new TypedValue((int)DxfCode.Int64, PeltelinSigns.CurAssembly.CreatedTime.Ticks)); //timestamp
                    PostRB.Add(new TypedValue((int)DxfCode.Text, post.BlockName)); //block name
                    PostRB.Add(new TypedValue((int)DxfCode.Text, SignsVersion.Settings.Default.userActiveAlignmentName)); //Alignment Name

                    foreach (PayItemEntry PayItem in post.PayItems)
                    {
                        PostRB.Add(new TypedValue((int)DxfCode.Text, PayItem.PayItemNumber));
                        PostRB.Add(new TypedValue((int)DxfCode.Text, PayItem.PayItemDescription));
                    }

                PeltelinSigns.AddXrecord(id, "Post", PostRB);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - AddPostXrecord: " + ex.Message);
            }
        }
        #endregion Add Block Xrecord Commands

        #region Get Extents Commands
        /// <summary>
        /// Bounds is a nullable extents value that stays empty for an entity with no geometry. This
        /// check lets a caller avoid calling GetExtents on such a block.
        /// </summary>
        internal static bool HasBounds(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForRead);
                    bool hasBounds = br.Bounds != null;
                    trans.Commit();
                    return hasBounds;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - HasBounds: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// GeometricExtents throws for an entity without geometry. In that case this returns a
        /// default Extents3d.
        /// </summary>
        internal static Extents3d GetExtents(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForRead);
                    Extents3d extents = br.GeometricExtents;
                    trans.Commit();
                    return extents;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuideCommon - GetExtents: " + ex.Message);
            }
            return new Extents3d();
        }
        #endregion Get Extents Commands



        #region Draw Commands
        [CommandMethod("FDOTDRAWPANELENT")]
        public static void DrawPanelWithGuides()
        {
            // AUTOSNAP is read before the try block so that the finally block can always restore
            // it. The tooltip is also re-enabled there.
            int autosnapsave = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;
            try
            {
                // An assembly with no panels ends the command before anything is inserted.
                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                {
                    return;
                }
                using (Active.Document.LockDocument())
                {
                    List<ObjectId> blockIds = new List<ObjectId>();
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        // AutoSnap is turned off while the user drags the blocks.
                        Application.SetSystemVariable("AUTOSNAP", 0);
                        PeltelinSigns.UpdateSignAssemblyLayout();
                        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                        ObjectId alignId;
                        // The alignment is chosen in order of precedence: the named active
                        // alignment from settings, then the alignment already linked to this
                        // assembly's blocks, and only then a prompt.
                        if (!string.IsNullOrEmpty(Settings.Default.userActiveAlignmentName))
                        {
                            alignId = GetAlignmentIdFromAlignmentName(Settings.Default.userActiveAlignmentName);
                        }
                        else
                        {
                            alignId = PlacementGuide.GetAlignment(PeltelinSigns.CurAssembly.Name);
                        }

                        if (alignId.IsNull)
                        {
                            PromptEntityOptions peo = new PromptEntityOptions("Select alignment:");
                            peo.SetRejectMessage("Not an alignment.  Please try again.\n");
                            // The true argument limits the pick to Alignment objects exactly.
                            peo.AddAllowedClass(typeof(Alignment), true);
                            PromptEntityResult er = Active.Editor.GetEntity(peo);
                            // Cancelling the alignment prompt returns before the outer transaction
                            // is committed.
                            if (er == null || er.Status != PromptStatus.OK)
                            {
                                return;
                            }
                            alignId = er.ObjectId;
                        }

                        // Combined is recomputed on each run. AddPanelData reads it to decide
                        // whether each panel also gets a PostCombined xrecord.
                        if (PeltelinSigns.CurAssembly.IsPanelAndPostCombined)
                        {
                            PeltelinSigns.CurAssembly.Combined = true;
                        }
                        else
                        {
                            PeltelinSigns.CurAssembly.Combined = false;
                        }

                        foreach (SignsCommon.SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                        {
                            if (string.IsNullOrWhiteSpace(panel.BlockName))
                            {
                                continue; // Some panels are intentionally left blank
                            }
                            // Each non-blank panel is inserted and its id collected. The second
                            // argument is the negation of panel.Front. Panels that fail to insert
                            // are skipped, which shifts the index pairing that AddPanelData relies
                            // on.
                            ObjectId id = PeltelinSigns.AddSignPanelToDatabase(panel, !panel.Front, Active.Database);
                            if (id == ObjectId.Null)
                            {
                                continue;
                            }
                            blockIds.Add(id);

                        }
                        // If no panel produced a block, the command stops here.
                        if (blockIds.Count == 0)
                        {
                            return;
                        }
                        Point3d insertPoint = new Point3d();
                        // The true arguments mark the blocks as panels for the alignment-angle
                        // lookup and turn on the angle taken from settings.
                        PlacementGuide.InsertOnAlignmentJig insertOnAlignmentJig = new PlacementGuide.InsertOnAlignmentJig(blockIds, alignId, true, true);
                        string msg = insertOnAlignmentJig.Run(ref insertPoint);
                        // The origin is the jig's cancel sentinel, so a real pick at exactly 0,0,0
                        // is also treated as a cancel.
                        if (insertPoint.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(msg))
                            {
                                PeltelinSigns.DisplayMessage(msg, false);
                            }
                            return;
                        }
                        // This has to run before AddPanelData. The new blocks carry no Panel
                        // xrecord yet, so only the earlier placement of this assembly is erased.
                        PlacementGuide.RemoveAssemblyPanels(PeltelinSigns.CurAssembly.Name);

                        string stationString = string.Empty;
                        string offsetString = string.Empty;
                        // If the conversion fails, both strings stay empty and the panel data is
                        // written anyway.
                        PlacementGuide.GetStationOffset(ref stationString, ref offsetString, alignId, insertPoint);
                        PlacementGuide.AddPanelData(blockIds, alignId, stationString, offsetString);

                        if (Settings.Default.userConnectOnPlace)
                        {
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);
                        }
                        trans.Commit();
                        Active.Editor.Regen();
                    }

                    // Grouping runs after the outer transaction has committed, so the group refers
                    // to blocks that are already committed.
                    PlacementGuide.GroupObjects(blockIds, PeltelinSigns.CurAssembly.Name);
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuidePanelEnt - DrawPanelWithGuides: " + ex.Message);
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", autosnapsave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }

        /// <summary>
        /// Free placement of the assembly's panels. It has no alignment and no station data. In
        /// "Relative" rotation mode, a second pick sets the rotation. The old panels of the
        /// assembly are then erased, and the new ones are tagged, grouped and optionally connected,
        /// all inside one transaction.
        /// </summary>
        [CommandMethod("FDOTDRAWPANELFREE")]
        public static void DrawPanelFree()
        {
            int autosnapsave = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;
            try
            {
                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                {
                    return;
                }

                // Unlike the alignment variant, AutoSnap is switched off and the layout updated
                // before the document is locked.
                Application.SetSystemVariable("AUTOSNAP", 0);
                PeltelinSigns.UpdateSignAssemblyLayout();
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                using (Active.Document.LockDocument())
                {
                    List<ObjectId> blockIds = new List<ObjectId>();
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        if (PeltelinSigns.CurAssembly.IsPanelAndPostCombined)
                        {
                            PeltelinSigns.CurAssembly.Combined = true;
                        }
                        else
                        {
                            PeltelinSigns.CurAssembly.Combined = false;
                        }

                        foreach (SignsCommon.SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                        {
                            if (string.IsNullOrWhiteSpace(panel.BlockName))
                            {
                                continue; // Some panels are intentionally left blank
                            }
                            ObjectId id = PeltelinSigns.AddSignPanelToDatabase(panel, !panel.Front, Active.Database);
                            if (id.IsNull)
                            {
                                continue;
                            }
                            blockIds.Add(id);
                        }
                        if (blockIds.Count == 0)
                        {
                            return;
                        }
                        Point3d insertPoint = new Point3d();
                        PlacementGuide.InsertFreeJig insertJig = new PlacementGuide.InsertFreeJig(blockIds);
                        // In "Absolute" mode the jig applies the angle from settings while it
                        // moves the blocks. In "Relative" mode it only moves them.
                        string msg = insertJig.Run(ref insertPoint);
                        if (insertPoint.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(msg))
                            {
                                PeltelinSigns.DisplayMessage(msg, false);
                            }
                            return;
                        }
                        if (Settings.Default.userRotation == "Relative")
                        {
                            // The point is reset to the origin before the rotation jig runs, so
                            // that a leftover first pick cannot hide a cancel or a failure in it.
                            insertPoint = new Point3d();
                            PlacementGuide.RotateBlocksJig rotateJig = new PlacementGuide.RotateBlocksJig(blockIds);
                            msg = rotateJig.Run(ref insertPoint);
                            if (insertPoint.IsEqualTo(Point3d.Origin))
                            {
                                if (!string.IsNullOrWhiteSpace(msg))
                                {
                                    PeltelinSigns.DisplayMessage(msg, false);
                                }
                                return;
                            }
                        }

                        PlacementGuide.RemoveAssemblyPanels(PeltelinSigns.CurAssembly.Name);
                        // This overload leaves the Panel xrecords without an alignment id and with
                        // empty station and offset.
                        PlacementGuide.AddPanelData(blockIds);
                        PlacementGuide.GroupObjects(blockIds, PeltelinSigns.CurAssembly.Name);

                        if (Settings.Default.userConnectOnPlace)
                        {
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);
                        }
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                 }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuidePanelFree - DrawPanelFree: " + ex.Message);
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", autosnapsave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }

        /// <summary>
        /// Free placement of the assembly's post. Nothing happens unless the post has a PayName. It
        /// closes the post block library if that drawing is open, inserts the post, and jigs it,
        /// with an optional rotation pick. After that it erases the assembly's earlier post and
        /// writes the XData and the Post xrecord. No Alignment xrecord is written in this variant.
        /// </summary>
        [CommandMethod("FDOTDRAWPOSTFREE")]
        public static void DrawPostFree()
        {
            int autosnapsave = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;
            try
            {
                Application.SetSystemVariable("AUTOSNAP", 0);
                if (string.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.Post.PayName))
                {
                    return;
                }
                //close postBlock drawing
                foreach (Document doc in Active.DocumentManager)
                {
                    // Document.Name is compared with the library setting by exact string match, so
                    // the setting has to hold the same full path that the open document reports.
                    if (doc.Name == Settings.Default.userPostBlockLib)
                    {
                        // The library drawing is closed without saving, so any unsaved edits in it
                        // are lost.
                        doc.CloseAndDiscard();
                        break;
                    }
                }
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                using (Active.Document.LockDocument())
                {

                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        // The assembly name is set before insertion because both SetPostXData and
                        // AddPostXrecord read post.AssemblyName.
                        PeltelinSigns.CurAssembly.Post.AssemblyName = PeltelinSigns.CurAssembly.Name;
                        ObjectId id = PeltelinSigns.AddSignPostToDatabase(PeltelinSigns.CurAssembly.Post, Active.Database);
                        if (id.IsNull)
                        {
                            return;
                        }

                        Point3d insertPoint = new Point3d();
                        PlacementGuide.InsertFreeJig insertJig = new PlacementGuide.InsertFreeJig(id);
                        string msg = insertJig.Run(ref insertPoint);
                        if (insertPoint.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(msg))
                            {
                                PeltelinSigns.DisplayMessage(msg, false);
                            }
                            return;
                        }

                        if (Settings.Default.userRotation == "Relative")
                        {
                            insertPoint = new Point3d();
                            PlacementGuide.RotateBlocksJig rotateJig = new PlacementGuide.RotateBlocksJig(id);
                            msg = rotateJig.Run(ref insertPoint);
                            if (insertPoint.IsEqualTo(Point3d.Origin))
                            {
                                if (!string.IsNullOrWhiteSpace(msg))
                                {
                                    PeltelinSigns.DisplayMessage(msg, false);
                                }
                                return;
                            }
                        }
                        // Runs before the new post is tagged, so only the earlier post of this
                        // assembly is erased.
                        PlacementGuide.RemoveAssemblyPosts(PeltelinSigns.CurAssembly.Name);
                        PlacementGuide.SetPostXData(id, Settings.Default.userActiveAlignmentName, PeltelinSigns.CurAssembly.Post);
                        // Station and offset are passed empty because free placement has no
                        // alignment.
                        PlacementGuide.AddPostXrecord(id, PeltelinSigns.CurAssembly.Post, string.Empty, string.Empty);
                        PeltelinSigns.CurAssembly.DisplayName = PeltelinSigns.CurAssembly.Name;

                        if (Settings.Default.userConnectOnPlace)
                        {
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);
                        }
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuidePostFree - DrawPostFree: " + ex.Message);
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", autosnapsave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }

        /// <summary>
        /// Places the assembly's post on an alignment. It resolves the alignment in the same order
        /// as the panel command, closes the post library if open, and jigs the post with the
        /// station readout. After the pick it erases the old post and writes the XData, the Post
        /// xrecord and an Alignment xrecord linking the post to the chosen alignment.
        /// </summary>
        [CommandMethod("FDOTDRAWPOSTENT")]
        public static void DrawPostWithGuides()
        {
            int autosnapsave = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            SignsApp.peltelinSigns.toolTipExtra.Enabled = false;
            try
            {
                if (string.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.Post.PayName))
                {
                    return;
                }
                Application.SetSystemVariable("AUTOSNAP", 0);
                using (Active.Document.LockDocument())
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        PeltelinSigns.CurAssembly.Post.AssemblyName = PeltelinSigns.CurAssembly.Name;
                        ObjectId alignId;
                        if (!string.IsNullOrEmpty(Settings.Default.userActiveAlignmentName))
                        {
                            alignId = GetAlignmentIdFromAlignmentName(Settings.Default.userActiveAlignmentName);
                        }
                        else
                        {
                            alignId = PlacementGuide.GetAlignment(PeltelinSigns.CurAssembly.Name);
                        }

                        //close postBlock drawing
                        foreach (Document doc in Active.DocumentManager)
                        {
                            if (doc.Name == Settings.Default.userPostBlockLib)
                            {
                                doc.CloseAndDiscard();
                                break;
                            }
                        }
                        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                        if (alignId.IsNull)
                        {
                            PromptEntityOptions peo = new PromptEntityOptions("Select alignment:");
                            peo.SetRejectMessage("Not an alignment.  Please try again.\n");
                            peo.AddAllowedClass(typeof(Alignment), true);
                            PromptEntityResult er = Active.Editor.GetEntity(peo);
                            if (er == null || er.Status != PromptStatus.OK)
                            {
                                return;
                            }
                            alignId = er.ObjectId;
                            // When the alignment was picked by hand, its name is stored as the
                            // active alignment. The XData and xrecord below then record that name
                            // instead of an empty one.
                            Settings.Default.userActiveAlignmentName = PlacementGuide.GetAlignName(alignId);
                        }

                        List<ObjectId> blockIds = new List<ObjectId>();
                        ObjectId id = PeltelinSigns.AddSignPostToDatabase(PeltelinSigns.CurAssembly.Post, Active.Database);
                        blockIds.Add(id);
                        Point3d insertPoint = new Point3d();
                        // The false argument marks the block as a post for the alignment-angle
                        // lookup. Angle updates from settings stay on.
                        PlacementGuide.InsertOnAlignmentJig insertOnAlignmentJig = new PlacementGuide.InsertOnAlignmentJig(blockIds, alignId, false, true);
                        string msg = insertOnAlignmentJig.Run(ref insertPoint);
                        if (insertPoint.IsEqualTo(Point3d.Origin))
                        {
                            if (!string.IsNullOrWhiteSpace(msg))
                            {
                                PeltelinSigns.DisplayMessage(msg, false);
                            }
                            return;
                        }
                        PlacementGuide.RemoveAssemblyPosts(PeltelinSigns.CurAssembly.Name);

                        string stationString = string.Empty;
                        string offsetString = string.Empty;
                        // Computed at the final pick point. On failure the strings stay empty and
                        // appear empty in the display name.
                        PlacementGuide.GetStationOffset(ref stationString, ref offsetString, alignId, insertPoint);
                        PlacementGuide.GetBlockLayer(id);
                        string alignName = Settings.Default.userActiveAlignmentName;
                        SetPostXData(id, alignName, PeltelinSigns.CurAssembly.Post);
                        PlacementGuide.AddPostXrecord(id, PeltelinSigns.CurAssembly.Post, stationString, offsetString);
                        PlacementGuide.AddAlignXrecord(id, alignId);

                        // Example: assembly "S-12" on alignment "Ramp A" at station "1+50.00"
                        // gives "S-12 (Ramp A : 1+50.00)".
                        PeltelinSigns.CurAssembly.DisplayName = PeltelinSigns.CurAssembly.Name + " (" + alignName + " : " + stationString + ")";

                        if (Settings.Default.userConnectOnPlace)
                        {
                            Connector.AddConnector(PeltelinSigns.CurAssembly.Name);
                        }
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("PlacementGuidePostEnt - DrawPostWithGuides: " + ex.Message);
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", autosnapsave);
                SignsApp.peltelinSigns.toolTipExtra.Enabled = true;
            }
        }
        #endregion Draw Commands



        #region PKJIG_RotateBlocks
        /// <summary>
        /// Rotates a block or a group of blocks using a single point.  This jig uses the Transient graphics mode.
        /// </summary>		
        class RotateBlocksJig
        {
            /// <summary>
            /// The blocks being rotated. The list constructor keeps the caller's list itself.
            /// </summary>
            List<ObjectId> blockIds;
            /// <summary>
            /// Fixed pivot computed once at construction. Rotating about it leaves it in place, so
            /// it never needs recomputing.
            /// </summary>
            Point3d centerPoint;
            /// <summary>
            /// The total rotation already applied, in radians, starting at 0. Each update rotates
            /// only by the difference from this value.
            /// </summary>
            double angle;

            /// <summary>
            /// Rotate one block
            /// </summary>		
            public RotateBlocksJig(ObjectId _blockId)
            {
                blockIds = new List<ObjectId>();
                blockIds.Add(_blockId);
                // Uses the same center calculation as the move jigs, so the rotation pivots where
                // the blocks were just placed.
                centerPoint = PeltelinSigns.GetCenterPoint(blockIds);
            }

            /// <summary>
            /// Rotate multiple blocks at one time
            /// </summary>		
            public RotateBlocksJig(List<ObjectId> _blockIds)
            {
                blockIds = _blockIds;
                centerPoint = PeltelinSigns.GetCenterPoint(blockIds);
            }

            /// <summary>
            /// Runs the command and returns the picked rotation point.
            /// </summary>		
            public string Run(ref Point3d rotatePoint)
            {
                // The handler is removed before it is added. A delegate built from the same target
                // and method compares equal, so the jig is never subscribed twice. DoNothing is
                // added and removed around the swap.
                try
                {
                    // Remove the do-nothing point monitor and add the 
                    // BlockRotationJig's point monitor.
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);

                    // While this prompt is open, each cursor move calls PointMonitor, which
                    // rotates the real blocks live.
                    PromptPointResult ppr = Active.Editor.GetPoint("\nSpecify rotation angle:");

                    if (ppr.Status != PromptStatus.OK)
                    {
                        // The origin signals a cancel to the calling command.
                        rotatePoint = Point3d.Origin;
                        return string.Empty;
                    }
                    rotatePoint = ppr.Value;
                    // A last update with the picked point so the final angle matches the pick.
                    UpdateAngle(ppr.Value);

                    return string.Empty;
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuideCommon - Run: " + ex.Message);
                }
                finally
                {
                    // Remove BlockRotationJig's point monitor 
                    // and add the selection set's point monitor.
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    // The finally block unsubscribes the handler however the prompt ends.
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                }
                // Reached only after an exception. rotatePoint keeps the origin the callers set
                // before calling, so the command treats the failure as a cancel.
                return string.Empty;
            }

            /// <summary>
            /// Handles the point monitor events so that we know when the cursor is moved.
            /// </summary>		
            internal void PointMonitor(object sender, PointMonitorEventArgs e)
            {
                UpdateAngle(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Rotates blocks around blockIds center point toward point.
            /// </summary>		
            internal void UpdateAngle(Point3d point)
            {
                // Turns the direction from centerPoint to the cursor into a counter-clockwise
                // angle from +X in the range 0 to 2π. It then rotates every block by the change
                // since the last update. Example: angle holds 0.5 and the cursor gives 1.2, so the
                // blocks turn by 0.7 and angle becomes 1.2.
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        Vector3d vector = point - centerPoint;

                        Vector3d xAxis = new Vector3d(1, 0, 0);

                        double x = 0.0;

                        // GetAngleTo gives an unsigned angle from 0 to π, so points below the
                        // center are mapped to 2π minus it. Example: a point straight below the
                        // center gives π/2, which becomes 3π/2.
                        if(point.Y > centerPoint.Y)
                        {
                            x = vector.GetAngleTo(xAxis); 
                        }
                        else
                        {
                            x = (2 * Math.PI) - vector.GetAngleTo(xAxis);
                        }

                        Matrix3d displacement = Matrix3d.Rotation(x - angle, Vector3d.ZAxis, centerPoint);

                        foreach (ObjectId id in blockIds)
                        {
                            BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForWrite);
                            br.TransformBy(displacement);
                            // Draw redisplays each block so the rotation shows while the prompt is
                            // still open.
                            br.Draw();
                        }
                        // angle is stored only after every block has been transformed. If one
                        // block fails, the old angle is kept.
                        angle = x;
                        trans.Commit();
                    }
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuideCommon - UpdateAngle: " + ex.Message);
                }
            }//end UpdateAngle()
        }//end class RotateBlocksJig

        #endregion PKJIG_RotateBlocks


        #region PKJIG_InsertOnAlignment
        /// <summary>
        /// Moves and rotates a block or a group of blocks to a userSpecified point.  This jig uses the Transient graphics mode.
        /// </summary>		
        public class InsertOnAlignmentJig
        {
            // Object that holds the block that will travel with the cursor.
            List<ObjectId> blockIds;
            /// <summary>
            /// The last cursor point. It becomes the blocks' center when they are moved and anchors
            /// the marker, the leader line and the text.
            /// </summary>
            Point3d BasePt = new Point3d(0, 0, 0);
            double dAng; // Needed to store the previous angle so we can use it for display text rotation.
            double tAng; // Needed to store the view twist so we can use it for display text rotation.
            /// <summary>
            /// The view diagonal in world units from ScreenExtents2. It sizes the marker and text
            /// so they look the same at any zoom.
            /// </summary>
            double Distance;
            ObjectId alignId = ObjectId.Null;
            /// <summary>
            /// Passed to GetAlignAngle so panels and posts can be oriented differently relative to
            /// the alignment.
            /// </summary>
            bool isPanel = true;
            /// <summary>
            /// The rotation already applied by this jig, starting at 0. Each update rotates only by
            /// the change from it.
            /// </summary>
            double angleOld;
            /// <summary>
            /// The first block's rotation when the jig was built. It is subtracted so the target
            /// angle counts from 0 whatever rotation the blocks were inserted with.
            /// </summary>
            double startRotation;
            /// <summary>
            /// Color index 1 unless the label-jig layer setting names a layer that exists; then
            /// that layer's color index is used for the marker, line and text.
            /// </summary>
            int GetJigColorIndex()
            {
                int colorIndex = 1;
                if (String.IsNullOrEmpty(Settings.Default.userLabelJigLayer))
                {
                    return colorIndex;
                }
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    LayerTable lt = (LayerTable)trans.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                    if (lt.Has(Settings.Default.userLabelJigLayer))
                    {
                        colorIndex = (trans.GetObject(lt[Settings.Default.userLabelJigLayer], OpenMode.ForWrite) as LayerTableRecord).Color.ColorIndex;
                    }
                }
                return colorIndex;
            }

            /// <summary>
            /// Temporary entities that are never added to the database. They are shown through the
            /// transient manager and disposed in Run's finally block.
            /// </summary>
            Circle circle;
            DBText acText;
            Line line;
            bool updateAngle;
            TransientManager ctm;
            /// <summary>
            /// The user's crosshair size, saved so Run can restore it after shrinking it for the
            /// jig.
            /// </summary>
            int cursorSize;

            /// <summary>
            /// Sets up the jig's three transients and text orientation, shrinks the cursor, records
            /// the starting rotation, and applies a first update at the blocks' own center. Run has
            /// to follow, because only its finally block removes the transients and restores the
            /// cursor size. An empty block list makes blockIds[0] throw, and the rest of the setup
            /// is skipped.
            /// </summary>
            public InsertOnAlignmentJig(List<ObjectId> _blockIds, ObjectId _alignId, bool _isPanel, bool _updateAngle)
            {
                try
                {
                    int jigColorIndex = GetJigColorIndex();
                    //Set the initial values for the jig.  The block, alignment, updateAngle and the ctm
                    blockIds = _blockIds;
                    alignId = _alignId;
                    isPanel = _isPanel;
                    updateAngle = _updateAngle;
                    ctm = TransientManager.CurrentTransientManager;

                    Distance = 1;
                    PlacementGuide.ScreenExtents2(out Distance, Active.Editor);

                    // Circle for jig
                    circle = new Circle();
                    circle.ColorIndex = jigColorIndex;
                    circle.Center = Point3d.Origin;
                    // Example: a 300-unit view diagonal gives a 2-unit circle. Text height uses
                    // Distance/125, which gives 2.4.
                    circle.Diameter = Distance / 150;
                    ctm.AddTransient(circle, TransientDrawingMode.DirectShortTerm, 128, new IntegerCollection());
                    // Draw Perp line on Align
                    line = new Line(Point3d.Origin, Point3d.Origin);
                    line.ColorIndex = jigColorIndex;
                    ctm.AddTransient(line, TransientDrawingMode.DirectShortTerm, 128, new IntegerCollection());
                    // DBTextJig for station text on jig
                    acText = new DBText();
                    acText.SetDatabaseDefaults();
                    acText.Position = new Point3d(0, 0, 0);
                    acText.Height = Distance / 125;
                    acText.TextString = string.Empty;
                    acText.ColorIndex = jigColorIndex;
                    ctm.AddTransient(acText, TransientDrawingMode.DirectShortTerm, 128, new IntegerCollection());

                    // Grab the angle to keep the block at the same angle before moving it.  BLOCK must be around 0.00 when inserted.
                    Matrix3d UCSMatrix = Active.Editor.CurrentUserCoordinateSystem;
                    CoordinateSystem3d cs = UCSMatrix.CoordinateSystem3d;
                    // The UCS X axis angle in the world XY plane. The station text is rotated by
                    // it minus the view twist. Example: UCS at 30° with a 30° twist gives text at
                    // 0°.
                    dAng = cs.Xaxis.AngleOnPlane(new Plane(Point3d.Origin, Vector3d.ZAxis));
                    tAng = 0;

                    // View twist is only taken into account when the twist setting is on;
                    // otherwise tAng stays 0.
                    if (Settings.Default.userTwist)
                    {
                        ViewTableRecord vt = Active.Editor.GetCurrentView();
                        tAng = vt.ViewTwist;
                    }

                    AcadPreferences prefs = (AcadPreferences)Autodesk.AutoCAD.ApplicationServices.Application.Preferences;
                    cursorSize = prefs.Display.CursorSize;
                    // The crosshair size is a percentage of the screen, so 1 gives a tiny cursor
                    // while dragging.
                    prefs.Display.CursorSize = 1;
                    Point3d centerPoint = PeltelinSigns.GetCenterPoint(blockIds);
                    startRotation = PlacementGuide.GetBlockAngle(blockIds[0]);
                    // The blocks are "moved" to their own center, so they stay in place. This call
                    // only applies the initial rotation and positions the marker, line and text.
                    UpdatePosition(centerPoint);
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuideCommon - InsertOnAlignmentJig: " + ex.Message);
                }
            }
            /// <summary>
            /// Runs the comnand and returns the new insert point.
            /// </summary>		
            public string Run(ref Point3d insertPoint)
            {
                // Convenience overload for callers that need only the picked point.
                string stationString = string.Empty;
                string offsetString = string.Empty;
                return Run(ref insertPoint, ref stationString, ref offsetString);
            }

            /// <summary>
            /// Runs the comnand and returns the new insert point.
            /// </summary>		
            public string Run(ref Point3d insertPoint, ref string stationString, ref string offsetString)
            {
                // Hooks the cursor handler with the same remove-then-add pattern as
                // RotateBlocksJig, so each move calls UpdatePosition. On cancel it sets the origin
                // sentinel. The station and offset ref parameters are passed through unchanged.
                try
                {
                    // Remove the do-nothing point monitor and add the 
                    // BlockRotationJig's point monitor.
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);

                    PromptPointResult ppr = Active.Editor.GetPoint("\nSpecify point:");
                    if (ppr.Status != PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }
                    insertPoint = ppr.Value;
                    // The blocks are moved once more to the exact picked point.
                    UpdatePosition(ppr.Value);

                    return string.Empty;
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuideCommon - Run: " + ex.Message);
                }
                finally
                {
                    // Remove BlockRotationJig's point monitor 
                    // and add the selection set's point monitor.
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    //*********REMOVE FROM QUEUE**********
                    ctm.EraseTransient(circle, new IntegerCollection());
                    ctm.EraseTransient(line, new IntegerCollection());
                    ctm.EraseTransient(acText, new IntegerCollection());
                    circle.Dispose();
                    acText.Dispose();
                    line.Dispose();
                    AcadPreferences prefs = (AcadPreferences)Autodesk.AutoCAD.ApplicationServices.Application.Preferences;
                    // Restores the crosshair size saved in the constructor.
                    prefs.Display.CursorSize = cursorSize;
                }
                return string.Empty;

            }

            /// <summary>
            /// Handles the point monitor events so that we know when the cursor is moved.
            /// </summary>		
            internal void PointMonitor(object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Moves blocks from startPoint to endPoint
            /// </summary>		
            private void MoveBlocks(List<ObjectId> blockIds, Point3d startPoint, Point3d endPoint)
            {
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        Vector3d vector = endPoint - startPoint; //get movement vector
                        Matrix3d displacement = Matrix3d.Displacement(vector);
                        foreach (ObjectId id in blockIds)
                        {
                            BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForWrite);
                            br.TransformBy(displacement);
                        }
                        trans.Commit();
                    }
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuideCommon - MoveBlocks: " + ex.Message);
                }
            }//end MoveBlocks()

            /// <summary>
            /// Updates position of blocks by moving them from their current position to the point.
            /// It also calculates the station and offset of the point on the alignment.
            /// </summary>		
            internal void UpdatePosition(Point3d point)
            {

                // For each cursor point it computes station and offset and moves the blocks'
                // center onto the cursor. It then rotates them toward the target angle: the angle
                // from settings (if enabled), minus the starting rotation, plus the alignment
                // angle in "Relative" mode. It also redraws the marker, the leader to the
                // alignment, and the station text. Example: userAngle 90 and alignment angle 0.2
                // give about 1.771 radians; with angleOld at 1.6 the blocks turn by 0.171.
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        // CMDNAMES lists the active command names, used here to spot an active
                        // AECCSTATIONOFFSET command.
                        string cmdNames = (string)Application.GetSystemVariable("CMDNAMES");

                        BasePt = point; //Save the current position 3D insert point
                        string stationString = string.Empty;
                        string offsetString = string.Empty;
                        bool result = PlacementGuide.GetStationOffset(ref stationString, ref offsetString, alignId, point);

                        Point3d centerPoint = PeltelinSigns.GetCenterPoint(blockIds);

                        // While AECCSTATIONOFFSET is active, the blocks are not moved and only
                        // rotate about their current center.
                        if (!cmdNames.Contains("AECCSTATIONOFFSET"))
                        {
                            MoveBlocks(blockIds, centerPoint, BasePt);
                            centerPoint = BasePt;
                        }

                        double newAngle = 0.0;

                        if (updateAngle)
                        {
                            // Degrees from settings are converted to radians. Example: 90 becomes
                            // π/2.
                            newAngle = Settings.Default.userAngle * (Math.PI / 180.0);
                        }
                        newAngle -= startRotation; //make sure we start at 0

                        if (Settings.Default.userRotation == "Relative")
                        {
                            newAngle += PeltelinSigns.GetAlignAngle(alignId, isPanel, point);
                        }
                        // Only the change since the last update is applied, so the rotation does
                        // not build up across mouse moves.
                        PeltelinSigns.RotateBlocks(blockIds, centerPoint, (newAngle - angleOld));
                        angleOld = newAngle;

                        // The circle is sized with Distance from the previous update, because the
                        // view is re-measured only further down. A zoom change therefore shows up
                        // in the circle one move later.
                        circle.Diameter = Distance / 150;
                        circle.Center = BasePt;
                        //*********CIRCULAR TRANSIENT JIG**********		
                        ctm.UpdateTransient(circle, new IntegerCollection());
                        // On failure AlignClosestPoint returns the origin, so the leader line then
                        // runs to the origin.
                        Point3d ClosestPt = PlacementGuide.AlignClosestPoint(alignId, BasePt);
                        line.StartPoint = ClosestPt;
                        line.EndPoint = BasePt;
                        //*********LINE TRANSIENT JIG**********		
                        ctm.UpdateTransient(line, new IntegerCollection());
                        PlacementGuide.ScreenExtents2(out Distance, Active.Editor);
                        acText.Height = Distance / 125;
                        acText.Position = BasePt;
                        acText.Rotation = dAng - tAng;
                        // When station and offset cannot be computed, the text shows "NO STATION
                        // OFFSET" instead of the numbers.
                        if (result)
                        {
                            acText.TextString = " " + stationString + "," + offsetString;
                        }
                        else
                        {
                            acText.TextString = "NO STATION OFFSET";
                        }
                        //*********DBTEXT TRANSIENT JIG**********		
                        ctm.UpdateTransient(acText, new IntegerCollection());
                        trans.Commit();
                    }//end using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuideCommon - UpdatePosition: " + ex.Message);
                }
            }//end UpdatePosition()
        }//end class InsertOnAlignmentJig

        #endregion PKJIG_InsertOnAlignment


        #region PKJIG_InsertFree
        /// <summary>
        /// Moves and optionally rotates a block or a group of blocks to a userSpecified point.  This jig uses the Transient graphics mode.
        /// </summary>		
        public class InsertFreeJig
        {
            // Object that holds the block that will travel with the cursor.
            List<ObjectId> blockIds;
            /// <summary>
            /// The last cursor point, where the blocks' common center is placed.
            /// </summary>
            Point3d curPoint = new Point3d(0.0, 0.0, 0.0);
            /// <summary>
            /// The absolute rotation already applied, starting at 0. It only changes in "Absolute"
            /// mode.
            /// </summary>
            double angle;

            /// <summary>
            /// Jig one block
            /// </summary>		
            public InsertFreeJig(ObjectId _blockIds)
            {
                blockIds = new List<ObjectId>();
                blockIds.Add(_blockIds);
            }

            /// <summary>
            /// Jig 1 or more blocks
            /// </summary>		
            public InsertFreeJig(List<ObjectId> _blockIds)
            {
                blockIds = _blockIds;
            }

            /// <summary>
            /// Runs the comnand and returns the new insert point.
            /// </summary>		
            public string Run(ref Point3d insertPoint)
            {
                // Same monitor pattern as the other jigs, but there are no transients to clean up.
                // Only the real blocks move. Cancelling sets the origin sentinel.
                try
                {
                    // Remove the do-nothing point monitor and add the 
                    // BlockRotationJig's point monitor.
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);

                    PromptPointResult ppr = Active.Editor.GetPoint("\nSpecify point:");
                    if (ppr.Status != PromptStatus.OK)
                    {
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }
                    insertPoint = ppr.Value;
                    UpdatePosition(ppr.Value);

                    return string.Empty;
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuidePanelFree - Run: " + ex.Message);
                }
                finally
                {
                    // Remove BlockRotationJig's point monitor 
                    // and add the selection set's point monitor.
                    Active.Editor.PointMonitor += new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitor);
                    Active.Editor.PointMonitor -= new PointMonitorEventHandler(PeltelinSigns.DoNothing);
                }
                return string.Empty;

            }

            /// <summary>
            /// Handles the point monitor events so that we know when the cursor is moved.
            /// </summary>		
            internal void PointMonitor(object sender, PointMonitorEventArgs e)
            {
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Moves all blocks that we are jigging so that their common center lands on point,
            /// and with absolute rotation rotates them incrementally so that the completed
            /// rotation is in respect to the blocks' original orientation.
            /// </summary>		
            internal void UpdatePosition(Point3d point)
            {
                // Moves all blocks so their common center lands on the cursor. In "Absolute" mode
                // it also rotates them about that point by the angle from settings minus what was
                // already applied. Example: with userAngle 45, the first update turns the blocks
                // by about 0.785 radians and later updates turn them by 0. In "Relative" mode
                // nothing is rotated here.
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        curPoint = point;
                        //*********BLOCK TRANSIENT JIG**********
                        Matrix3d displacementMatrix = Matrix3d.Displacement(curPoint - PeltelinSigns.GetCenterPoint(blockIds));
                        double a = 0.0;
                        if (Settings.Default.userRotation == "Absolute")
                        {
                            a = Settings.Default.userAngle * (Math.PI / 180.0);
                        }
                        else
                        {
                            a = 0;
                        }
                        // The rotation is built about curPoint, the new center, after the
                        // translation. This keeps the center on the cursor while the blocks turn.
                        Matrix3d rotationMatrix =
                            Matrix3d.Rotation(
                                a - angle,
                                Vector3d.ZAxis,
                                curPoint
                                );

                        foreach (ObjectId blockId in blockIds)
                        {
                            BlockReference br = (BlockReference)trans.GetObject(blockId, OpenMode.ForWrite);

                            br.TransformBy(displacementMatrix);

                            if (Settings.Default.userRotation == "Absolute")
                            {
                                br.TransformBy(rotationMatrix);
                            }

                            br.Draw();
                        }
                        // angle is only updated in "Absolute" mode, the only mode that applies a
                        // rotation here.
                        if (Settings.Default.userRotation == "Absolute")
                        {
                            angle = a;
                        }
                        trans.Commit();
                    }
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("PlacementGuidePanelFree - UpdatePosition: " + ex.Message);
                }
            }
        }//end class InsertFreeJig

        #endregion PKJIG_InsertFree
    }//end public class PlacementGuide

}
