/*
 * Shared helpers for the sign placement commands. They write the records that mark an inserted
 * block reference as a panel or post of a named assembly: xrecords in its extension dictionary,
 * plus xdata for the post's pay item. They also find and erase earlier blocks of an assembly,
 * resolve an alignment by name or by the handle stored on a sign, and compute points and
 * station/offset strings along an alignment. Most methods open their own open-close transaction on
 * the active database and commit it. They catch exceptions by logging them and returning a
 * fallback such as ObjectId.Null, an empty string, "N/A", the input point or zero, so callers see
 * a failure only through that value. Panel data depends on the current assembly's named panels
 * being in the same order as the ids of their inserted blocks.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.IO;
using System.Linq;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;
using Common;
using BelneVel.Properties;
using Autodesk.Aec.PropertyData.DatabaseServices;
using Autodesk.AutoCAD.Interop.Common;
using SignsAssy;
using System.ComponentModel;

namespace BelneVel
{
    public static partial class PlacementGuide
    {
        /// <summary>
        /// Builds a selectable group (the constructor's bool is true) from the given entity ids and
        /// stores it in the drawing's group dictionary under groupName; the same string is also
        /// passed to the Group constructor. If any step throws, the exception is logged and the
        /// transaction is disposed without Commit, so no partial group is left behind.
        /// </summary>
        internal static void GroupObjects(List<ObjectId> objIds, string groupName)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // Create the group
                    Autodesk.AutoCAD.DatabaseServices.Group g = new Autodesk.AutoCAD.DatabaseServices.Group(groupName, true);

                    DBDictionary grpDict = trans.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForWrite) as DBDictionary;

                    // The group is made database-resident here, both in the dictionary and in the
                    // transaction, before any entity is appended to it.
                    ObjectId gId = grpDict.SetAt(groupName, g);
                    trans.AddNewlyCreatedDBObject(g, true);

                    foreach (ObjectId objId in objIds)
                        g.Append(objId);
                    // Commit is reached only after every id has been appended; if Append fails for
                    // any id, the whole group is discarded with the transaction.
                    trans.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GroupObjects: " + e.Message);
            }
        }

        /// <summary>
        /// Free-placement overload: it passes ObjectId.Null and empty station and offset strings
        /// through to the full overload and on to AddPanelXrecord.
        /// </summary>
        internal static void AddPanelData(List<ObjectId> blockIds)
        {
            AddPanelData(blockIds, ObjectId.Null, string.Empty, string.Empty);
        }

        /// <summary>
        /// For each panel of the current assembly that has a block name, this stamps the assembly
        /// name on the panel and optionally writes a PostCombined xrecord onto the matching block
        /// reference. It then writes the Panel xrecord and, unless the class starts with "Spec",
        /// sets layer and state properties. If blockIds is shorter than the named panels, the index
        /// throws ArgumentOutOfRangeException. That exception is caught and logged, so panels after
        /// that point get no data.
        /// </summary>
        internal static void AddPanelData(List<ObjectId> blockIds, ObjectId alignId, string station, string offset)
        {
            try
            {
                // count goes up only after the blank-name skip, as creation skips blank panels, so
                // it matches blockIds unless a panel before it failed to insert.
                int count = -1;
                foreach (SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                {
                    if (string.IsNullOrWhiteSpace(panel.BlockName))
                        continue;
                    // Starting at -1 and incrementing here gives the first named panel index 0.
                    // With panels A, blank, B and blockIds [idA, idB], A takes idA, the blank one
                    // is skipped, and B takes idB.
                    count++;

                    //Set the sign assembly name to all signs
                    panel.AssemblyName = PeltelinSigns.CurAssembly.Name;
                    // In a combined assembly, every panel block also carries the post's data. The
                    // post's AssemblyName is set first because AddPostCombined writes it as its
                    // first value.
                    if (PeltelinSigns.CurAssembly.Combined)
                    {
                        //Set the sign assembly name to all post on panel post
                        PeltelinSigns.CurAssembly.Post.AssemblyName = PeltelinSigns.CurAssembly.Name;
                        AddPostCombined(blockIds[count]);
                    }

                    AddPanelXrecord(blockIds[count], panel, station, offset, alignId);

                    // StartsWith is an ordinal-insensitive, culture-sensitive, case-sensitive
                    // test: "Special" and "Spec" match, "spec" does not. A null PanelClass throws
                    // here, and that exception is caught by the method's handler. Non-"Spec"
                    // blocks get the panel state and the layer that the settings map to the panel
                    // class.
                    if (!panel.PanelClass.StartsWith("Spec"))
                        CADProperties.SetEntityProperties(blockIds[count], true, panel.State, PeltelinSigns.appSettings.GetPanelClassLayer(panel.PanelClass), Active.Database);
                }
                
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - AddPanelData: " + e.Message);
            }
        }

        /// <summary>
        /// Projects curPoint onto the normal of the alignment at the given station and returns the
        /// projected point. The signed offset comes back through the ref parameter. The normal is
        /// modelled as a line reaching one view diagonal to each side of the station point, so the
        /// station point is its midpoint and any cursor position in view projects inside it. A
        /// station outside 0..align.Length returns curPoint unchanged and leaves offset as the
        /// caller passed it.
        /// </summary>
        public static Point3d GetAlignmentStationPoint(Alignment align, double station, ref double offset, Point3d curPoint)
        {
            try
            {
                if (station > align.Length || station < 0)
                    return curPoint;

                // SCREENSIZE is the viewport size in pixels. The pixel corners (0,0) and
                // (width,height) are mapped to world points, and their distance is the view
                // diagonal in drawing units; ScreenExtents2 repeats this computation.
                Point2d screensize = (Point2d)Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("SCREENSIZE");
                System.Drawing.Point rightBottom = new System.Drawing.Point(0, 0);
                System.Drawing.Point leftTop = new System.Drawing.Point((int)screensize.X, (int)screensize.Y);

                Point3d p1 = Autodesk.AutoCAD.EditorInput.EditorExtension.PointToWorld(Active.Editor, rightBottom, 0);
                Point3d p2 = Autodesk.AutoCAD.EditorInput.EditorExtension.PointToWorld(Active.Editor, leftTop, 0);

                double distance = p1.DistanceTo(p2);

                // Alignment distances start at 0 while stations start at StartingStation. With a
                // starting station of 1000, station 1250 is 250 along the alignment.
                Point3d pt = align.GetPointAtDist(station - align.StartingStation);

                Vector3d firstDeriv = align.GetFirstDerivative(pt);
                // Only X and Y of the perpendicular are used, and every point built from it lies
                // at Z = 0.
                Vector3d perpVect = firstDeriv.GetPerpendicularVector();

                Point3d pbottom = new Point3d(pt.X - distance * perpVect.X, pt.Y - distance * perpVect.Y, 0);
                Point3d ptop = new Point3d(pt.X + distance * perpVect.X, pt.Y + distance * perpVect.Y, 0);

                Line l = new Line(ptop, pbottom);

                // Closest point to cursor.
                Point3d _p = l.GetClosestPointTo(curPoint, false);

                // Offset is measured from the midpoint, positive toward pbottom (the
                // minus-perpendicular side). For a 200-long line, a projection 30 from ptop gives
                // 30 - 100 = -70, and one 130 from ptop gives +30.
                offset = l.GetDistAtPoint(_p) - l.Length / 2;
                return _p;
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentStationPoint: " + e.Message);
            }
            // Reached only after an exception, which has already been logged; offset keeps
            // whatever value it had before the failing step.
            return curPoint;
        }

        /// <summary>
        /// Returns the point at the given station moved by offset along the minus-perpendicular
        /// direction. It uses the same tangent, perpendicular and sign as GetAlignmentStationPoint,
        /// so an offset obtained there leads back to the projected point.
        /// </summary>
        public static Point3d GetAlignmentStationOffsetPoint(Alignment align, double station, double offset)
        {
            try
            {
                Point3d pt = align.GetPointAtDist(station - align.StartingStation);
                Vector3d firstDeriv = align.GetFirstDerivative(pt);
                Vector3d perpVect = firstDeriv.GetPerpendicularVector();

                return new Point3d(pt.X - offset * perpVect.X, pt.Y - offset * perpVect.Y, 0);
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentStationOffsetPoint: " + e.Message);
            }
            // On failure the world origin is returned, which callers cannot tell apart from a real
            // point at (0,0,0).
            return new Point3d(0, 0, 0);
        }

        /// <summary>
        /// Projects curPoint onto the normal through the station point. The line runs from the
        /// station point one perpendicular length toward ptop, and extend=true lets the projection
        /// fall on either side of the alignment and beyond that short segment.
        /// </summary>
        public static Point3d GetAlignmentPoint(Alignment align, double station, Point3d curPoint)
        {
            try
            {
                Point3d pt = align.GetPointAtDist(station - align.StartingStation);

                Vector3d firstDeriv = align.GetFirstDerivative(pt);
                Vector3d perpVect = firstDeriv.GetPerpendicularVector();

                Point3d pbottom = new Point3d(pt.X - perpVect.X, pt.Y - perpVect.Y, 0);
                Point3d ptop = new Point3d(pt.X + perpVect.X, pt.Y + perpVect.Y, 0);

                Line l = new Line(pt, ptop);
                return l.GetClosestPointTo(curPoint, true);
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentPoint: " + e.Message);
            }
            return curPoint;
        }

        /// <summary>
        /// Returns the view diagonal in drawing units through Distance. It is set to 1 first so the
        /// out parameter is defined even when the computation throws, and in that case callers
        /// receive 1. The alignment jig divides this value by 150 and 125 to size its markers
        /// relative to the current zoom.
        /// </summary>
        public static void ScreenExtents2(out double Distance, Autodesk.AutoCAD.EditorInput.Editor ed1)
        {
            Distance = 1;
            try
            {
                Point2d screensize = (Point2d)Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("SCREENSIZE");
                System.Drawing.Point rightBottom = new System.Drawing.Point(0, 0);
                System.Drawing.Point leftTop = new System.Drawing.Point((int)screensize.X, (int)screensize.Y);
                Point3d p1 = Autodesk.AutoCAD.EditorInput.EditorExtension.PointToWorld(ed1, rightBottom, 0);
                Point3d rt = p1;
                rt = p1;

                Point3d p2 = Autodesk.AutoCAD.EditorInput.EditorExtension.PointToWorld(ed1, leftTop, 0);
                Point3d lt = p2;
                lt = p2;

                // Zoom-dependent: zooming out by half doubles the distance, so markers scaled from
                // it keep the same size on screen.
                Distance = rt.DistanceTo(lt);
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - ScreenExtents2: " + e.Message);
            }
        }

        /// <summary>
        /// Writes the ZalroRa, AeccUiQTOPayItemFormulaParameters and
        /// AeccUiQTOEntityPayItemData xdata to the post block. This replaces any xdata for those
        /// three apps.
        /// </summary>
        internal static void SetPostXData(ObjectId id, string alignmentname, SignPost post)
        {
            try
            {
                // Add standard xdata - from XML
                List<string> values = new List<string>();

                // These "key=value" strings make up the ZalroRa group and are stored in the order
                // they are added.
                values.Add("PayItem=" + post.PayName);
                values.Add("Description=" + post.PayItem);
                values.Add("Layer=" + GetBlockLayer(id));
                values.Add("Block=" + post.BlockName);

                // If PI or its attributes are missing, only a log line is written and the four
                // compute and scale entries are left out; the remaining entries are still written.
                if (post.PI == null || post.PI.attributes == null)
                {
                    LogUtility.Log("PlacementGuideCommon.SetPostXData() post.PI invalid");
                }
                else
                {
                    values.Add("ComputeMethod=" + post.PI.attributes.ComputeMethod);
                    values.Add("ComputeMethodType=" + post.PI.attributes.ComputeMethodType);
                    values.Add("QuantityFactor=" + post.PI.attributes.QuantityFactor);
                    values.Add("BlockScale=" + post.PI.attributes.BlockScale);    
                }
                
                
                // Only the file name of the configured post block library path is stored, without
                // its folder.
                values.Add("BlockLibrary=" + Path.GetFileName(Settings.Default.userPostBlockLib));
                values.Add("CategoryPath=");
                
                // aecc source 

                values.Add("AlignmentName=" + alignmentname);

                if (post.PI == null || post.PI.attributes == null)
                {
                    LogUtility.Log("PlacementGuideCommon.SetPostXData() post.PI invalid");
                }
                else
                {
                    // Adds one "adhoc=" entry per ad hoc attribute, with Name, Type, Locked and
                    // Value joined by commas in that order; two attributes give two entries.
                    for (int i = 0; i < post.PI.attributes.adhoc.Count(); i++)
                        values.Add("adhoc=" + post.PI.attributes.adhoc[i].Name + "," + post.PI.attributes.adhoc[i].Type + "," + post.PI.attributes.adhoc[i].Locked + "," + post.PI.attributes.adhoc[i].Value);
                }
                // The unit of measure is looked up by the post's pay name, not by its description.
                values.Add("UnitOfMeasure=" + PayItemDBUtility.GetUnitOfMeasureFromAECMerge(post.PayName));
                

                // Add Attribute data
                List<string> appNames = new List<string>();
                appNames.Add("ZalroRa");
                appNames.Add("AeccUiQTOEntityPayItemData");
                appNames.Add("AeccUiQTOPayItemFormulaParameters");
                // Xdata can only be attached under application names that exist in the RegApp
                // table, so all three names are registered before the buffer is built.
                DimensionCmds.AddRegAppTableRecord(appNames);

                // Each group in the buffer starts with an ExtendedDataRegAppName entry, and the
                // entries that follow it up to the next app name belong to that app.
                ResultBuffer rb = new ResultBuffer();

                // Main data
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "ZalroRa"));

                // The ZalroRa group starts with the integer 12, ahead of its
                // strings.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, 12));

                foreach (string value in values)
                    rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, value));

                // aecc data
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOPayItemFormulaParameters"));
                // These integers are passed as 16-bit integers, like the integer 12 in the first
                // group.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)1));
                // The formula-parameters group holds the 16-bit integer 1 followed by the pay
                // name.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, post.PayName));

                // The entity-pay-item group has the same shape, with the integer 2 ahead of the
                // pay name.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOEntityPayItemData"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)2));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, post.PayName));

                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // The as-cast yields null for an id that is not a block reference. The
                    // assignment below then throws, and the exception is logged with nothing
                    // written.
                    BlockReference br = trans.GetObject(id, OpenMode.ForWrite) as BlockReference;
                    br.XData = rb;

                    rb.Dispose();

                    trans.Commit();
                }

            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - SetPostXData: " + e.Message);
            }
        }

        /// <summary>
        /// Writes an "Alignment" xrecord on the block holding the alignment's handle as a
        /// Handle-coded value. GetAlignment and GetAlignNameFromSign later read the first value's
        /// text back and parse it as hexadecimal to recover the alignment.
        /// </summary>
        private static void AddAlignXrecord(ObjectId brId, ObjectId alignId)
        {
            try
            {
                ResultBuffer rb = new ResultBuffer();

                rb.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(alignId)));

                PeltelinSigns.AddXrecord(brId, "Alignment", rb);   
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - AddAlignXrecord: " + e.Message);
            }
        }

        /// <summary>
        /// Resolves which object id to use for a panel or post in a given state. A blank state
        /// returns Null. Otherwise the state is normalized and mapped through the panel or post
        /// layer table from the settings, and a non-empty overrideName wins over the mapping.
        /// "bylayer" and "byblock" return the database's ByLayer or ByBlock linetype id; any other
        /// name returns the layer's id if the layer exists, else Null.
        /// </summary>
        internal static ObjectId GetDestinationLayer(bool isPanel, string state, string overrideName, Database db)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    string layerName = "";
                    string stateLayerName = "";

                    // Blank or whitespace state exits before any lookup, so overrideName alone
                    // never selects a layer.
                    if (string.IsNullOrWhiteSpace(state))
                    {
                        trans.Commit();
                        return ObjectId.Null;
                    }

                    // Normalization example: "Proposed Sign" becomes "proposedsign" before it is
                    // looked up.
                    state = state.Replace(" ", string.Empty).ToLower();

                    if (isPanel)        
                        stateLayerName = PeltelinSigns.appSettings.GetPanelLayer(state);
                    else
                        stateLayerName = PeltelinSigns.appSettings.GetPostLayer(state);

                    // An empty mapping leaves layerName as "", which falls through every test
                    // below to the Null result.
                    if (!string.IsNullOrEmpty(stateLayerName))
                        layerName = stateLayerName;

                    // The override replaces the state-mapped name whenever it is non-empty, even
                    // if the mapping found a layer.
                    if (!string.IsNullOrEmpty(overrideName))
                        layerName = overrideName;

                    // Case and surrounding spaces are ignored here, so " ByLayer " also matches.
                    if (layerName.ToLower().Trim() == "bylayer")
                    { 
                        trans.Commit();
                        return SymbolUtilityServices.GetLinetypeByLayerId(db);
                    }

                    if (layerName.ToLower().Trim() == "byblock")
                    {
                        trans.Commit();
                        return SymbolUtilityServices.GetLinetypeByBlockId(db);
                    }

                    // The layer table is read from db, the database passed in, not necessarily the
                    // active one.
                    LayerTable lt = trans.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;

                    // LayerTable.Has matches names case-insensitively; a name that does not exist
                    // returns Null after the commit below.
                    if (!string.IsNullOrEmpty(layerName) && lt.Has(layerName))
                    {
                        trans.Commit();
                        return lt[layerName];
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetDestinationLayer: " + e.Message);
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Cancels whatever command is running. CMDNAMES lists the active command names and is
        /// empty when none is running, in which case nothing is posted. Otherwise Escape is posted
        /// to the document twice through its COM object.
        /// </summary>
        internal static void ClearCommand()
        {
            try
            {
                string command = (string)Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CMDNAMES");
                if (String.IsNullOrEmpty(command))
                    return;

                // Character 27 is the ASCII Escape control character.
                char pst = (char)27;

                Active.AcadDocument.PostCommand(pst.ToString());
                Active.AcadDocument.PostCommand(pst.ToString());
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - ClearCommand: " + e.Message);
            }
        }

        /// <summary>
        /// Recomputes which of the six text fields a panel's block uses. It clears the fields,
        /// opens the panel's library drawing from disk into a side database, and for each attribute
        /// definition tagged FIELD1 to FIELD6 in the block definition sets the matching Fields
        /// entry to "" and FieldsUsed entry to true. It returns quietly on a null panel, a blank
        /// block name, a blank library or a missing file. Only AutoCAD runtime exceptions are
        /// caught, so other exception types reach the caller.
        /// </summary>
        public static void SetFields(SignPanel panel)
        {
            Database sourceDwg = null;
            try
            {
                if (panel == null)
                    return;

                panel.ClearFields();

                string blockLibrary = panel.BlockLibrary;
                string blockname = panel.BlockName;
                string blockStandard = String.Empty;

                if (String.IsNullOrWhiteSpace(blockname))
                    return;

                string libraryFile = string.Empty;

                // Panel classes flagged as guide signs always read the single custom guide drawing
                // from the settings instead of the panel's own library.
                if (PeltelinSigns.appSettings.UseGuideSign(panel.PanelClass))
                {
                    libraryFile = Settings.Default.userCustomGuide;
                    blockLibrary = new System.IO.FileInfo(libraryFile).DirectoryName;
                }
                else
                {
                    if (String.IsNullOrWhiteSpace(blockLibrary))
                        return;

                    // The folder and library name are joined by plain concatenation, so the folder
                    // setting must end with a path separator for the file to be found.
                    libraryFile = Settings.Default.userPanelBlockFolder + blockLibrary;
                }

                if (!System.IO.File.Exists(libraryFile))
                    return;

                // The side database does not build a default drawing and is disposed by the using
                // block. The active document is locked while the library file is read.
                using (sourceDwg = new Database(false, false))
                {
                    using (DocumentLock acLckDoc = Active.Document.LockDocument())
                    {
                        sourceDwg.ReadDwgFile(libraryFile, FileOpenMode.OpenForReadAndReadShare, true, null);

                        Autodesk.AutoCAD.DatabaseServices.TransactionManager acTransManager = sourceDwg.TransactionManager;

                        using (Transaction acTrans = acTransManager.StartOpenCloseTransaction())
                        {
                            BlockTable acBlkTbl = acTrans.GetObject(sourceDwg.BlockTableId, OpenMode.ForRead) as BlockTable;
                            // A block name missing from the library throws a runtime exception
                            // here, which is logged and leaves the fields as ClearFields set them.
                            BlockTableRecord acBlkTblRec = acTrans.GetObject(acBlkTbl[blockname], OpenMode.ForRead) as BlockTableRecord;

                            if (acBlkTblRec.HasAttributeDefinitions)
                            {
                                foreach (ObjectId objId in acBlkTblRec)
                                {
                                    Autodesk.AutoCAD.DatabaseServices.Entity ent = acTrans.GetObject(objId, OpenMode.ForRead) as Autodesk.AutoCAD.DatabaseServices.Entity;

                                    AttributeDefinition attDef = ent as AttributeDefinition;

                                    if (attDef == null)
                                        continue;

                                    string value = String.Empty;

                                    // Tags are compared exactly and case-sensitively. A block with
                                    // FIELD1 and FIELD3 marks entries 0 and 2 as used and leaves
                                    // all others unchanged.
                                    switch (attDef.Tag)
                                    {
                                        case "FIELD1":
                                            panel.Fields[0] = "";
                                            panel.FieldsUsed[0] = true;
                                            break;
                                        case "FIELD2":
                                            panel.Fields[1] = "";
                                            panel.FieldsUsed[1] = true;
                                            break;
                                        case "FIELD3":
                                            panel.Fields[2] = "";
                                            panel.FieldsUsed[2] = true;
                                            break;
                                        case "FIELD4":
                                            panel.Fields[3] = "";
                                            panel.FieldsUsed[3] = true;
                                            break;
                                        case "FIELD5":
                                            panel.Fields[4] = "";
                                            panel.FieldsUsed[4] = true;
                                            break;
                                        case "FIELD6":
                                            panel.Fields[5] = "";
                                            panel.FieldsUsed[5] = true;
                                            break;
                                        default:
                                            break;
                                    }
                                }
                            }
                            acTrans.Commit();
                        }
                    }
                }
            }
            catch (Autodesk.AutoCAD.Runtime.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - SetFields: " + e.Message);
            }
        }

        /// <summary>
        /// Erases every model-space block reference that has a "Panel" xrecord whose assembly name
        /// equals assemblyName, using an exact, case-sensitive comparison. Using the DxfName of
        /// each id skips non-INSERT entities without opening them. Block references in paper space
        /// or inside other blocks are not searched. Labels are cleaned only after the erase
        /// commits.
        /// </summary>
        public static void RemoveAssemblyPanels(string assemblyName)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable acBlkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord acBlkTblRec = (BlockTableRecord)trans.GetObject(acBlkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);


                    //Do something with the entities
                    foreach (ObjectId objId in acBlkTblRec)
                    {
                        //Check dxf name to choose only block references 
                        if (objId.ObjectClass.DxfName != "INSERT")
                            continue;

                        //Filter the block in some way
                        if (!PeltelinSigns.ContainsXrecord(objId, "Panel"))
                            continue;

                        //Check if it involves our block
                        if (assemblyName != PeltelinSigns.GetPanelAssemblyNameXrecord(objId)) 
                            continue;

                        //Erase the block by just fetching it in write mode
                        Autodesk.AutoCAD.DatabaseServices.Entity entity = (Autodesk.AutoCAD.DatabaseServices.Entity)trans.GetObject(objId, OpenMode.ForWrite);
                        // Each match is opened for write only at the moment it is erased;
                        // non-matching blocks are never opened for write.
                        entity.Erase();
                    }
                    trans.Commit();
                }

                // Runs outside the transaction, so label cleanup sees the committed erasures.
                RefreshEvent.CleanLabels();
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - RemoveAssemblyPanels: " + e.Message);
            }
        }

        /// <summary>
        /// Erases the post blocks of an assembly, with the same rules as RemoveAssemblyPanels but
        /// matching the "Post" xrecord and the post assembly name.
        /// </summary>
        public static void RemoveAssemblyPosts(string assemblyName)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable acBlkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord acBlkTblRec = (BlockTableRecord)trans.GetObject(acBlkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    foreach (ObjectId objId in acBlkTblRec)
                    {
                        if (objId.ObjectClass.DxfName != "INSERT")
                            continue;
                        
                        //Filter the block in some way
                        if (!PeltelinSigns.ContainsXrecord(objId, "Post"))
                            continue;

                        // The post assembly name is read from the block's Post xrecord, which
                        // AddPostXrecord writes as its first value.
                        if (assemblyName != PeltelinSigns.GetPostAssemblyNameXrecord(objId))
                            continue;

                        //Erase the block by just fetching it in write mode
                        Autodesk.AutoCAD.DatabaseServices.Entity entity = (Autodesk.AutoCAD.DatabaseServices.Entity)trans.GetObject(objId, OpenMode.ForWrite);
                        entity.Erase();
                    }
                    trans.Commit();
                }
                // Cleans labels after the erase commits, as the panel version does.
                RefreshEvent.CleanLabels();
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - RemoveAssemblyPosts: " + e.Message);
            }
        }

        /// <summary>
        /// Finds an alignment in the active Civil document by exact, case-sensitive name. If
        /// several alignments share the name, the first in GetAlignmentIds order is returned. No
        /// match gives ObjectId.Null. Unlike most helpers here, exceptions are not caught and reach
        /// the caller.
        /// </summary>
        internal static ObjectId GetAlignmentIdFromAlignmentName(string alignmentName)
        {
            using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alignmentIdList = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.GetAlignmentIds();
                 
                foreach (ObjectId alignmentId in alignmentIdList)
                {
                    Alignment align = (Alignment)trans.GetObject(alignmentId, OpenMode.ForRead);
                    String name = align.Name;

                    // Name matching uses string.Equals, so "Main" and "main" are different
                    // alignments.
                    if (align.Name.Equals(alignmentName))
                    {
                        trans.Commit();
                        return align.Id;
                    }


                }
                trans.Commit();
            }
            // Reached when no alignment has the name, after the transaction has committed.
            return ObjectId.Null;
        }

        /// <summary>
        /// Scans model space for the first panel or post block of the given assembly whose
        /// "Alignment" xrecord resolves to a live object, and returns that object's id. Blocks
        /// without an extension dictionary, without the entry, or pointing at an erased object are
        /// skipped and the scan continues. A value that does not parse as hexadecimal throws, which
        /// ends the whole scan with a logged message and ObjectId.Null.
        /// </summary>
        internal static ObjectId GetAlignment(string assemblyName)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {

                    // Open the Block table record for read
                    BlockTable acBlkTbl;
                    acBlkTbl = trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead) as BlockTable;

                    BlockTableRecord acBlkTblRec;
                    acBlkTblRec = trans.GetObject(acBlkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead) as BlockTableRecord;

                    foreach (ObjectId objId in acBlkTblRec)
                    {
                        // Check the object in db is a block  
                        if (objId.ObjectClass.DxfName != "INSERT")
                            continue;

                        Autodesk.AutoCAD.DatabaseServices.Entity ent = (Autodesk.AutoCAD.DatabaseServices.Entity)trans.GetObject(objId, OpenMode.ForRead);

                        // A block with both a Panel and a Post xrecord is matched on its panel
                        // assembly name only.
                        if (PeltelinSigns.ContainsXrecord(objId, "Panel"))
                        {
                            if (assemblyName != PeltelinSigns.GetPanelAssemblyNameXrecord(objId))
                                continue;
                        }
                        else if (PeltelinSigns.ContainsXrecord(objId, "Post"))
                        {
                            if (assemblyName != PeltelinSigns.GetPostAssemblyNameXrecord(objId))
                                continue;
                        }
                        else
                        {
                            // Blocks that carry neither record are not signs of any assembly and
                            // are skipped.
                            continue;
                        }

                        // Open the block's extension dictionary and find alignment
                        ObjectId xdictId = ent.ExtensionDictionary;

                        // A sign without an extension dictionary cannot hold an Alignment entry,
                        // so the scan moves on.
                        if (xdictId.IsNull)
                            continue;

                        DBDictionary dbDictionary = (DBDictionary)trans.GetObject(xdictId, OpenMode.ForRead);

                        if (dbDictionary == null)
                            continue;

                        if (dbDictionary.Contains("Alignment"))
                        {
                            // The first TypedValue holds the alignment handle written by
                            // AddAlignXrecord.
                            Xrecord xrecord = trans.GetObject(dbDictionary.GetAt("Alignment"), OpenMode.ForRead) as Xrecord;
                            TypedValue[] args = xrecord.Data.AsArray();

                            // Convert the string to a handle
                            long handleValue = Convert.ToInt64(args[0].Value.ToString(), 16);
                            // The handle text is parsed in base 16, so "2F1" becomes 753 before it
                            // is looked up.
                            Handle handle = new Handle(handleValue);

                            // Get object ID from handle
                            ObjectId alignId = ObjectId.Null;
                            // TryGetObjectId leaves alignId Null when the handle does not exist in
                            // the block's database.
                            ent.Database.TryGetObjectId(handle, out alignId);

                            // Stale references to erased alignments are skipped rather than
                            // returned, so an older sign further on can still supply a live
                            // alignment.
                            if (alignId.IsNull || !alignId.IsValid || alignId.IsErased || alignId.IsEffectivelyErased)
                                continue;

                            // Returns the first usable alignment in model-space order; later signs
                            // of the assembly are not examined.
                            trans.Commit();
                            return alignId;
                        }

                    }
                    trans.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignment: " + e.Message);
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Returns the alignment's StartingStation. Failure also returns 0, which is
        /// indistinguishable from an alignment that starts at station 0.
        /// </summary>
        internal static double GetAlignmentStart(ObjectId id)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = trans.GetObject(id, OpenMode.ForRead) as Alignment;
                    // A non-alignment id makes align null, and the resulting exception is logged
                    // before 0 is returned.
                    double start = align.StartingStation;

                    trans.Commit();

                    return start;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignmentStart: " + e.Message);
            }

            return 0;
        }

        /// <summary>
        /// Computes the station and offset of point relative to the alignment. The station is
        /// formatted as a string that honours station equations, and the offset is formatted with
        /// two decimals, so 3.456 becomes "3.46" in the current culture. It returns false on any
        /// exception without logging; the jig then shows "NO STATION OFFSET".
        /// </summary>
        internal static bool GetStationOffset(ref string stationString, ref string offsetString, ObjectId alignId, Point3d point)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = trans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                    double station = 0, offset = 0;

                    // StationOffset writes the station and the signed perpendicular offset of the
                    // XY point into the two ref variables.
                    align.StationOffset(point.X, point.Y, ref station, ref offset);

                    stationString = align.GetStationStringWithEquations(station);
                    // "F2" rounds to two decimals using the current culture's decimal separator.
                    offsetString = offset.ToString("F2");

                    trans.Commit();

                    return true;
                }
            }
            catch { }
            // Reached only after an exception. A string assigned before the failure keeps its new
            // value; the other keeps the caller's value.
            return false;
        }

        /// <summary>
        /// Returns the layer name of a block reference, or an empty string if the id is not a
        /// readable block reference. SetPostXData stores this as the "Layer=" entry.
        /// </summary>
        internal static string GetBlockLayer(ObjectId id)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = trans.GetObject(id, OpenMode.ForRead) as BlockReference;
                    string layer = br.Layer;

                    trans.Commit();

                    return layer;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetBlockLayer: " + e.Message);
            }

            return string.Empty;
        }

        /// <summary>
        /// Returns an alignment's name, or an empty string on failure. The guided post command uses
        /// it to remember a picked alignment in the settings.
        /// </summary>
        internal static string GetAlignName(ObjectId id)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = trans.GetObject(id, OpenMode.ForRead) as Alignment;

                    string alignName = align.Name;

                    trans.Commit();

                    return alignName;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignName: " + e.Message);
            }
            return string.Empty;
        }

        /// <summary>
        /// Writes the current assembly's post data onto a panel block as a "PostCombined" xrecord,
        /// creating the extension dictionary and the record when they are missing. An existing
        /// record is reused and its data replaced, so repeated calls leave one record holding the
        /// latest values. The nine values follow the same order as the first nine in
        /// AddPostXrecord, so post data reads the same way from either record.
        /// </summary>
        internal static void AddPostCombined(ObjectId panelId)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = trans.GetObject(panelId, OpenMode.ForWrite) as BlockReference;

                    // The extension dictionary has to exist before it can be opened for write
                    // below, so it is created on first use.
                    if (br.ExtensionDictionary.IsNull)
                        br.CreateExtensionDictionary();

                    ObjectId extId = br.ExtensionDictionary;

                    // db = object to add the xrecord to
                    DBDictionary db = trans.GetObject(extId, OpenMode.ForWrite) as DBDictionary;

                    Xrecord xrec = null;

                    // A new record is given an empty buffer and registered in both the dictionary
                    // and the transaction before it is filled.
                    if (!db.Contains("PostCombined"))
                    {
                        // New xrecord not in there, so we create it
                        xrec = new Xrecord();
                        xrec.Data = new ResultBuffer();

                        // Add the new Xrecord to the dbdictionary
                        db.SetAt("PostCombined", xrec);
                        trans.AddNewlyCreatedDBObject(xrec, true);
                    }
                    // Fetching by key covers both cases, the record just created and one left by
                    // an earlier call.
                    xrec = (Xrecord)trans.GetObject(db.GetAt("PostCombined"), OpenMode.ForWrite);

                    ResultBuffer rb = new ResultBuffer();

                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.AssemblyName));
                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.PayName));
                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.Installation));
                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.Mounting));
                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.State));
                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.SignType));
                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.Option));
                    // CreatedTime is stored as ticks, 100-nanosecond units since 0001-01-01, in a
                    // 64-bit value, the same encoding the Panel and Post xrecords use.
                    rb.Add(new TypedValue((int)DxfCode.Int64, PeltelinSigns.CurAssembly.CreatedTime.Ticks));
                    rb.Add(new TypedValue((int)DxfCode.Text, PeltelinSigns.CurAssembly.Post.BlockName));

                    xrec.Data = rb;

                    trans.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - AddPostCombined: " + e.Message);
            }
        }

        /// <summary>
        /// Returns a block reference's rotation in radians, or 0 on failure. The alignment jig uses
        /// the first block's value as the starting rotation of the whole set.
        /// </summary>
        public static double GetBlockAngle(ObjectId id)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = trans.GetObject(id, OpenMode.ForRead) as BlockReference;
                    double rotation = br.Rotation;

                    trans.Commit();

                    return rotation;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetBlockAngle: " + e.Message);
            }
            return 0;
        }

        /// <summary>
        /// Returns the nearest point on the alignment without extending it, so cursors beyond
        /// either end snap to that end. Failure returns the origin, and the jig then draws its
        /// leader from there.
        /// </summary>
        private static Point3d AlignClosestPoint(ObjectId alignId, Point3d point)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = trans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                    // extend=false keeps the result on the alignment itself.
                    Point3d pt = align.GetClosestPointTo(point, false);

                    trans.Commit();

                    return pt;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - AlignClosestPoint: " + e.Message);
            }

            return new Point3d();
        }

        /// <summary>
        /// Formats a station as text that honours the alignment's station equations, or returns an
        /// empty string on failure.
        /// </summary>
        private static string AlignStationEquation(ObjectId alignId, double station)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Alignment align = trans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                    string s = align.GetStationStringWithEquations(station);

                    trans.Commit();

                    return s;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - AlignStationEquation: " + e.Message);
            }

            return string.Empty;
        }

        /// <summary>
        /// Follows the handle stored in a sign's "Alignment" xrecord and returns that alignment's
        /// name. "N/A" covers every failure: no extension dictionary, no entry, an unknown or
        /// erased handle, or any exception.
        /// </summary>
        internal static string GetAlignNameFromSign(ObjectId signId)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = trans.GetObject(signId, OpenMode.ForRead) as BlockReference;

                    // Open the block's extension dictionary and find alignment
                    ObjectId xdictId = br.ExtensionDictionary;
                    // Each early exit commits before returning, so the read-only transaction still
                    // ends normally.
                    if (xdictId.IsNull)
                    {
                        trans.Commit();
                        return "N/A";
                    }
                    DBDictionary dbDictionary = (DBDictionary)trans.GetObject(xdictId, OpenMode.ForRead);

                    if (!dbDictionary.Contains("Alignment"))
                    {
                        trans.Commit();
                        return "N/A";
                    }

                    Xrecord xrecord = trans.GetObject(dbDictionary.GetAt("Alignment"), OpenMode.ForRead) as Xrecord;
                    TypedValue[] args = xrecord.Data.AsArray();

                    // Convert the string to a handle
                    long handleValue = Convert.ToInt64(args[0].Value.ToString(), 16);
                    Handle handle = new Handle(handleValue);

                    // Get object ID from handle
                    ObjectId alignId = ObjectId.Null;
                    // The handle is resolved in the active database, which is assumed to be the
                    // one holding the sign.
                    Active.Database.TryGetObjectId(handle, out alignId);

                    // A handle that once pointed to an alignment since erased also gives "N/A".
                    if (alignId.IsNull || !alignId.IsValid || alignId.IsErased || alignId.IsEffectivelyErased)
                    {
                        trans.Commit();
                        return "N/A";
                    }

                    Alignment align = trans.GetObject(alignId, OpenMode.ForRead) as Alignment;

                    string alignName = align.Name;

                    trans.Commit();

                    return alignName;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetAlignNameFromSign: " + e.Message);
            }
            return "N/A";
        }


        /// <summary>
        /// Builds the "Panel" xrecord and stores it through PeltelinSigns.AddXrecord. The stored
        /// layout is seven text fields, the Front flag, Row and Column, creation ticks, pay name
        /// and item, area, and the active alignment name. The alignment name comes from the
        /// settings, not from alignId. The assembly name must be the first value, because
        /// RemoveAssemblyPanels and GetAlignment filter by it.
        /// </summary>
        private static void AddPanelXrecord(ObjectId id, SignPanel panel, string station, string offset, ObjectId alignId)
        {
            try
            {
                ResultBuffer rb = new ResultBuffer();

                string PayName = panel.PayName;
                string PayItem = panel.PayItem;

                SignPost post = PeltelinSigns.CurAssembly.Post;

                // Panel-only assemblies record the post's pay name and item instead of the panel's
                // own.
                if (PeltelinSigns.CurAssembly.IsPanelOnly)
                {
                    PayName = post.PayName;
                    PayItem = post.PayItem;
                }

                // The seven text values keep this order: assembly, application, class, name,
                // description, size, state.
                rb.Add(new TypedValue((int)DxfCode.Text, panel.AssemblyName));
                rb.Add(new TypedValue((int)DxfCode.Text, panel.Application));
                rb.Add(new TypedValue((int)DxfCode.Text, panel.PanelClass));
                rb.Add(new TypedValue((int)DxfCode.Text, panel.PanelName));
                rb.Add(new TypedValue((int)DxfCode.Text, panel.PanelDescription));
                rb.Add(new TypedValue((int)DxfCode.Text, panel.PanelSize));
                rb.Add(new TypedValue((int)DxfCode.Text, panel.State));

                // Front is stored as a bool value, and Row and Column as 32-bit integers.
                rb.Add(new TypedValue((int)DxfCode.Bool, panel.Front));
                rb.Add(new TypedValue((int)DxfCode.Int32, panel.Row));
                rb.Add(new TypedValue((int)DxfCode.Int32, panel.Column));
                
                // Every panel and post of one assembly shares the same CreatedTime ticks, which
                // ties them together across records.
                rb.Add(new TypedValue((int)DxfCode.Int64, PeltelinSigns.CurAssembly.CreatedTime.Ticks));

                rb.Add(new TypedValue((int)DxfCode.Text, PayName));
                rb.Add(new TypedValue((int)DxfCode.Text, PayItem));
                rb.Add(new TypedValue((int)DxfCode.Real, panel.Area)); //cm_75

                //AECC Source 

                rb.Add(new TypedValue((int)DxfCode.Text, Properties.Settings.Default.userActiveAlignmentName));

                // AddXrecord receives the buffer under the key "Panel", which is the key the
                // remove and lookup methods test for.
                PeltelinSigns.AddXrecord(id, "Panel", rb);
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - AddPanelXrecord: " + e.Message);
            }
        }

        /// <summary>
        /// Builds the "Post" xrecord. It holds nine fixed post values, then the active alignment
        /// name, then one number-and-description pair per pay item. A post with two pay items
        /// stores 10 + 2 × 2 = 14 values, and the pay-item count is (length - 10) / 2.
        /// </summary>
        private static void AddPostXrecord(ObjectId id, SignPost post, string station, string offset)
        {
            try
            {
                ResultBuffer rb = new ResultBuffer();

                // Same first nine values and order as AddPostCombined, with the assembly name
                // first.
                rb.Add(new TypedValue((int)DxfCode.Text, post.AssemblyName));
                rb.Add(new TypedValue((int)DxfCode.Text, post.PayName));
                rb.Add(new TypedValue((int)DxfCode.Text, post.Installation));
                rb.Add(new TypedValue((int)DxfCode.Text, post.Mounting));
                rb.Add(new TypedValue((int)DxfCode.Text, post.State));
                rb.Add(new TypedValue((int)DxfCode.Text, post.SignType));
                rb.Add(new TypedValue((int)DxfCode.Text, post.Option));
                rb.Add(new TypedValue((int)DxfCode.Int64, PeltelinSigns.CurAssembly.CreatedTime.Ticks));
                rb.Add(new TypedValue((int)DxfCode.Text, post.BlockName));

                rb.Add(new TypedValue((int)DxfCode.Text, Properties.Settings.Default.userActiveAlignmentName));

                // Pairs follow the order of post.PayItems; an empty list adds nothing after the
                // alignment name.
                foreach (PayItemEntry payEntry in post.PayItems)
                {
                    rb.Add(new TypedValue((int)DxfCode.Text, payEntry.PayItemNumber));
                    rb.Add(new TypedValue((int)DxfCode.Text, payEntry.PayItemDescription));
                }

                // Stored under the key "Post", which RemoveAssemblyPosts and GetAlignment look
                // for.
                PeltelinSigns.AddXrecord(id, "Post", rb);
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - AddPostXrecord: " + e.Message);
            }
        }

        /// <summary>
        /// Reports whether the block reference has bounds. Failure also yields false, so a false
        /// result cannot tell "no bounds" apart from "could not read".
        /// </summary>
        internal static bool HasBounds(ObjectId id)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = trans.GetObject(id, OpenMode.ForRead) as BlockReference;

                    bool value = br.Bounds.HasValue;

                    trans.Commit();

                    return value;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - HasBounds: " + e.Message);
            }
            return false;
        }

        /// <summary>
        /// Returns the block reference's geometric extents, or a default Extents3d when reading
        /// them throws. HasBounds can be checked first to see whether the block has any.
        /// </summary>
        internal static Extents3d GetExtents(ObjectId id)
        {
            try
            {
                // Start a transaction
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference br = trans.GetObject(id, OpenMode.ForRead) as BlockReference;

                    // GeometricExtents is computed from the block's current geometry, after any
                    // moves or rotations already committed.
                    Extents3d extents = br.GeometricExtents;

                    trans.Commit();

                    return extents;
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("PlacementGuideCommon - GetExtents: " + e.Message);
            }

            return new Extents3d();
        }
    }
}
