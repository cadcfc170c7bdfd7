/*
 * Builds a quantity takeoff for the active drawing. It first gathers the ids of visible entities
 * that carry pay item xdata: from model space, from one level inside block references, and
 * optionally from external references. For each entity it loads the entity manager, geometry,
 * alignment and pay item data. It then applies per-entity formula parameter overrides and
 * evaluates each pay item's formula into a computed quantity. The palette overloads call the
 * string-based ComputeQuantityTakeoff and then trim or tag the filled list. Problems are reported
 * through the shared EventViewerMessageList, the log file, the ErrorsFound flag, or a message box.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using Autodesk.AutoCAD.DatabaseServices;
using PELTELIN.CADD.Common;
using Utilities = GalviVio.Utilities;
using NCalc;

namespace QuantityTakeoffManagerCore;

public class QuantityTakeoffManager
{
    /// <summary>
    /// Shared by all callers. The string-based ComputeQuantityTakeoff empties it at the start of
    /// every run, and ComputePayItemQuantities adds an error entry for each pay item that has no
    /// compute method.
    /// </summary>
    public static List<EventViewerData> EventViewerMessageList = [];
    /// <summary>
    /// Set to true when an id-gathering stage fails or the pay item XML file cannot be loaded.
    /// Nothing in this class sets it back to false, so a caller that reads it after a run must
    /// reset it before the next one.
    /// </summary>
    public static bool ErrorsFound = false;
    /// <summary>
    /// Built by plain string concatenation onto the local application data folder, so the log
    /// always sits in the same subfolder there for the current user.
    /// </summary>
    public static string LogFilePath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\PELTELIN\TakeoffManager\TakeoffManagerLogFile.txt";
    /// <summary>
    /// Plain concatenation, so LocalDirectoryReg has to end with a path separator for this to name
    /// a file inside that directory.
    /// </summary>
    public static string DefaultAecMergeFilePath = PELTELINAutoCADEnvironment.LocalDirectoryReg + @"Data\Pay Item Data\AECMERGE.xml";

    /// <summary>
    /// Appends one QuantityTakeoffObjectData per qualifying element to
    /// quantityTakeoffData.QuantityTakeoffObjectsList; the list is not cleared first. A
    /// selectedAlignmentName of "All" keeps elements of every alignment. Any other value keeps only
    /// elements whose entity manager alignment name equals it exactly (case-sensitive).
    /// aecMergeFilePath is handed to the pay item XML loader once per element.
    /// </summary>
    public static void ComputeQuantityTakeoff(string selectedAlignmentName, bool includeXRefs, QuantityTakeoffData quantityTakeoffData, string aecMergeFilePath)
    {
        EventViewerMessageList.Clear();

        // Both catch blocks below show a message box and return without rethrowing. Any elements
        // added before the failure stay in the list, so callers can receive a partial takeoff.
        try
        {
            Autodesk.AutoCAD.ApplicationServices.DocumentCollection acDocMgr = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager;
            Autodesk.AutoCAD.ApplicationServices.Document acDoc = acDocMgr.MdiActiveDocument;
            Database acCurDb = acDoc.Database;
            // The document is locked for the whole pass. GetObjectIdsWithPayItemData is called
            // while acTrans is open, so its transaction on the current drawing is nested inside
            // this one.
            using (acDoc.LockDocument())
            {
                // Every object opened here is opened for write, also on a locked layer, but this
                // transaction is always aborted at the end, so nothing done through it is saved.
                using (Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
                {
                    // Get list of elements with Pay Item Data
                    ObjectIdCollection objectIdCollectionWithPayItemData = GetObjectIdsWithPayItemData(includeXRefs);
                    // Each id yields at most one entry in the takeoff list. It is skipped if it is
                    // not an PELTELIN Entity Manager element, fails the alignment filter, or has no
                    // pay items.
                    foreach (ObjectId objectId in objectIdCollectionWithPayItemData)
                    {
                        // This object will either be an entity with entity manager xdata and pay item data, 
                        // or it will be an entity with pay item data. That's it. 
                        QuantityTakeoffObjectData quantityTakeoffObjectData = new ();
                        // The last two arguments mean erased objects are not opened and objects on
                        // locked layers are.
                        DBObject dbObject = acTrans.GetObject(objectId, OpenMode.ForWrite, false, true);
                        quantityTakeoffObjectData.ObjectId = objectId;
                        quantityTakeoffObjectData.ObjectType = dbObject.GetType();
                        quantityTakeoffObjectData.ObjectTypeName = dbObject.GetType().Name;
                        // The handle is stored as its string form, so the entry can be identified
                        // later without reopening the object.
                        quantityTakeoffObjectData.ObjectHandle = dbObject.Handle.ToString();

                        // Load Entity Manager XData
                        QuantityTakeoffObjectDataLoader.LoadEntityManagerXData(dbObject, quantityTakeoffObjectData.EntityManagerXData);

                        // Load Entity Manager Data
                        EntityManagerDataLoader.LoadEntityManagerData(quantityTakeoffObjectData);

                        // If this object does not belong to PELTELIN Entity Manager, continue with the next object
                        if (quantityTakeoffObjectData.EntityManagerData.ApplicationName != "ZalroRa")
                        {
                            // Only objects whose loaded entity manager application name equals the
                            // literal above get past here. Geometry, alignment and pay item data
                            // are never loaded for the rest. The check has to follow both entity
                            // manager loads because it reads their result.
                            continue;
                        }

                        // Load the geometry data for this object
                        QuantityTakeoffObjectDataLoader.LoadGeometryData(dbObject, quantityTakeoffObjectData);

                        // Load Alignment Data
                        // Pull the alignment name from the entity and get the alignment from the 
                        // Civil 3D alignment collection.
                        string alignmentName = quantityTakeoffObjectData.EntityManagerData.AlignmentName;
                        // In "All" mode an element with no alignment name is still kept: it is
                        // labelled "Not Found" and gets no station or offset values. An element
                        // with a name gets them from its own alignment.
                        if (selectedAlignmentName == "All")
                        {
                            if (String.IsNullOrWhiteSpace(alignmentName))
                            {
                                quantityTakeoffObjectData.EntityManagerData.AlignmentName = "Not Found";
                            }
                            else
                            {
                                // The alignment is looked up by the element's own name, so
                                // elements on different alignments get stations from different
                                // alignments within one run.
                                Autodesk.Civil.DatabaseServices.Alignment alignment = Utilities.GetAlignmentByName(alignmentName);
                                QuantityTakeoffObjectDataLoader.LoadMinMaxStationAndOffset(alignment, quantityTakeoffObjectData);
                            }
                        }
                        else
                        {
                            // With a specific alignment selected, elements on any other alignment,
                            // including ones with no alignment name, are dropped before pay item
                            // data is read.
                            if (alignmentName == selectedAlignmentName)
                            {
                                Autodesk.Civil.DatabaseServices.Alignment alignment = Utilities.GetAlignmentByName(selectedAlignmentName);
                                QuantityTakeoffObjectDataLoader.LoadMinMaxStationAndOffset(alignment, quantityTakeoffObjectData);
                            }
                            else
                            {
                                // Skipping here also skips the pay item XML load for this element,
                                // so the XML error check below is reached only for elements that
                                // pass the alignment filter.
                                continue;
                            }
                        }

                        // Load Pay Item Data from the Autocad XData of the entity
                        QuantityTakeoffObjectDataLoader.LoadEntityPayItemXData(dbObject, quantityTakeoffObjectData.PayItemXData);

                        // Load Parameter Overrides from the Autocad XData of the entity
                        QuantityTakeoffObjectDataLoader.LoadPayItemFormulaParametersXData(dbObject, quantityTakeoffObjectData.FormulaParameterXData);

                        // Load Pay Item Data from Pay item Xml Data file
                        bool payItemXmlLoadErrorFound = PayItemXmlDataLoader.LoadPayItemData(quantityTakeoffObjectData, aecMergeFilePath);

                        // Abort if Pay Item Xml File cannot be loaded
                        if (payItemXmlLoadErrorFound)
                        {
                            // The pay items are filled and computed only after every load above,
                            // because ApplyFormulaParameterOverrides writes the values that
                            // ComputePayItemQuantities then substitutes into the formulas.
                            PELTELIN.CADD.Common.Utilities.WriteToLogFile(LogFilePath, "Unable to Load Pay Item XML File, Aborting Quantity Calculation", null);
                            ErrorsFound = true;
                            // This break ends the whole loop, not just this element. Elements
                            // already added stay in the list, and the remaining ids are not
                            // processed.
                            break;
                        }

                        // Compute quantities for all pay items
                        if (quantityTakeoffObjectData.PayItemDataList.Count > 0)
                        {
                            // Apply parameter overrides before computing pay item quantities
                            ApplyFormulaParameterOverrides(quantityTakeoffObjectData);

                            // Compute quantities
                            ComputePayItemQuantities(quantityTakeoffObjectData);

                            // Add to quantity takeoff data list
                            quantityTakeoffData.QuantityTakeoffObjectsList.Add(quantityTakeoffObjectData);
                        }

                    }

                    // NO changes to the drawing should be saved!
                    acTrans.Abort();
                }
            }
            // Runs after the lock and the transaction have been released.
            acDoc.TransactionManager.FlushGraphics();
        }
        catch (Autodesk.AutoCAD.Runtime.Exception ex)
        {
            System.Windows.Forms.MessageBox.Show($"Unexpected AutoCAD Exception!\n\nException Message: {ex.Message}", "ComputeQuantityTakeoff", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
        }
        catch (Exception ex)
        {
            // Exceptions raised by ComputePayItemQuantities arrive here. Their message is the
            // multi-line text from GetComputeMethodErrorMessage, so the box lists the pay item,
            // the element and any blank properties.
            System.Windows.Forms.MessageBox.Show($"Unable to Compute Pay Item Quantities!\n\nMessage: {ex.Message}", "ComputePayItemQuantities", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
        }
    }

    /// <summary>
    /// The takeoff of 062's Quantity Reports palette: the elements on the palette's baseline alignment (every element
    /// when none is chosen), in attached drawings too when asked, kept where their station range meets the palette's
    /// stations and their offsets reach into its left/right offsets; only the selected pay items when some are
    /// selected. The report type names the report the rows are for.
    /// </summary>
    public static void ComputeQuantityTakeoff(QuantityReportsPaletteData paletteData, QuantityTakeoffData quantityTakeoffData, string reportType,
        List<string> selectedPayItemIds, string aecMergeFilePath)
    {
        // A baseline with a null or empty name counts as no alignment. The takeoff then runs in
        // "All" mode and the station and offset extents below are not applied.
        AlignmentData baseline = paletteData.BaselineAlignmentData;
        bool onAlignment = baseline != null && !string.IsNullOrEmpty(baseline.Name);
        ComputeQuantityTakeoff(onAlignment ? baseline.Name : "All", paletteData.IncludeXrefFiles, quantityTakeoffData, aecMergeFilePath);
        quantityTakeoffData.BaselineAlignment = baseline;

        // Iterates over a copy made by ToList, so removing elements from the real list inside the
        // loop does not disturb the enumeration.
        foreach (QuantityTakeoffObjectData element in quantityTakeoffData.QuantityTakeoffObjectsList.ToList())
        {
            if (selectedPayItemIds != null && selectedPayItemIds.Count > 0)
            {
                // The pay item filter runs before the emptiness check below. An element left with
                // none of the selected pay items is therefore removed even when it lies inside the
                // extents.
                element.PayItemDataList.RemoveAll(p => !selectedPayItemIds.Contains(p.PayItemId));
            }
            // Kept when its station range overlaps the palette range and its offset range overlaps
            // the band from -OffsetLeft to +OffsetRight, left offsets being negative. Example:
            // palette stations 100 to 500, OffsetLeft 20, OffsetRight 30. An element at stations
            // 450 to 600 with offsets -25 to -10 is kept: 450 <= 500, 600 >= 100, -10 >= -20 and
            // -25 <= 30. One with offsets 35 to 40 is removed, because 35 > 30.
            bool inExtents = !onAlignment ||
                (element.StartStation <= paletteData.EndingStation && element.EndStation >= paletteData.StartingStation &&
                 element.MaxOffset >= -paletteData.OffsetLeft && element.MinOffset <= paletteData.OffsetRight);
            if (!inExtents || element.PayItemDataList.Count == 0)
            {
                quantityTakeoffData.QuantityTakeoffObjectsList.Remove(element);
            }
        }
    }

    /// <summary>
    /// The takeoff of 062's Summary Tables palette: the elements on the palette's baseline alignment (every element
    /// when none is chosen), in attached drawings too when asked. The report type and data fields name what the
    /// rows are for; every pay item is taken off.
    /// </summary>
    public static void ComputeQuantityTakeoff(SummaryTablesPaletteData paletteData, QuantityTakeoffData quantityTakeoffData, string reportType,
        List<string> dynamicDataFields, string aecMergeFilePath)
    {
        // Same alignment choice as the Quantity Reports overload, but nothing is removed
        // afterwards, so every element and pay item found by the takeoff is kept.
        AlignmentData baseline = paletteData.BaselineAlignmentData;
        bool onAlignment = baseline != null && !string.IsNullOrEmpty(baseline.Name);
        ComputeQuantityTakeoff(onAlignment ? baseline.Name : "All", paletteData.IncludeXrefFiles, quantityTakeoffData, aecMergeFilePath);
        quantityTakeoffData.BaselineAlignment = baseline;
    }

    /// <summary>
    /// Returns ids from the current drawing's model space and, when includeXrefs is true, from each
    /// external reference's model space. Each id is either a visible entity with
    /// "AeccUiQTOEntityPayItemData" xdata, or a visible entity with that xdata taken from one level
    /// of a block reference explosion. Ids from different databases end up in the same collection.
    /// If there is no active document, the result is empty.
    /// </summary>
    public static ObjectIdCollection GetObjectIdsWithPayItemData(bool includeXrefs)
    {
        ObjectIdCollection objectIdCollection = [];
        List<Entity> entityList = [];
        Autodesk.AutoCAD.ApplicationServices.Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

        if (acDoc is not null)
        {
            // Start a transaction
            using Transaction acTrans = acDoc.Database.TransactionManager.StartTransaction();
            // Open the Block table for read
            BlockTable acBlkTbl;
            // The block table is walked below, with one record per block definition, including
            // model space and external reference blocks.
            acBlkTbl = (BlockTable)acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead);

            // Open the Block table record Model space for write
            ObjectId activeId = SymbolUtilityServices.GetBlockModelSpaceId(acDoc.Database);
            BlockTableRecord acBlkTblRec = (BlockTableRecord)acTrans.GetObject(activeId, OpenMode.ForWrite);

            // Get all entities with Pay Item Xdata in each xref and add to Selection Set
            foreach (ObjectId acObjId in acBlkTbl)
            {
                BlockTableRecord acBlkTblRecForEachXref =
                    (BlockTableRecord)acTrans.GetObject(acObjId, OpenMode.ForWrite);

                // Model space of the current drawing is always processed; external reference
                // blocks are processed only when includeXrefs is true. Other block definitions,
                // such as ordinary blocks and paper space, are skipped. Their contents are reached
                // only through inserts in model space.
                if (acBlkTblRecForEachXref.Id == acBlkTblRec.Id || acBlkTblRecForEachXref.IsFromExternalReference & includeXrefs)
                {
                    Database? xRefDatabase;
                    if (acBlkTblRecForEachXref.IsFromExternalReference)
                    {
                        // Reads the external reference's own database, which is the one opened in
                        // the nested transaction below.
                        xRefDatabase = acBlkTblRecForEachXref.GetXrefDatabase(true);
                    }
                    else
                    {
                        // For model space the "xref" database is simply the current drawing, so
                        // the second transaction below nests inside acTrans on the same database.
                        xRefDatabase = acDoc.Database;
                    }

                    if (xRefDatabase is not null)
                    {
                        using Transaction? acTransExplode = xRefDatabase.TransactionManager.StartTransaction();
                        // Open the Block table record Model space for write
                        BlockTableRecord acBlkTblRecModelSpace =
                            (BlockTableRecord)acTransExplode.GetObject(
                                SymbolUtilityServices.GetBlockModelSpaceId(xRefDatabase), OpenMode.ForWrite);

                        // Select drawing entities with Pay Item Xdata

                        IEnumerable<ObjectId> entriesEnumerable = acBlkTblRecModelSpace.Cast<ObjectId>();
                        // Failures in this stage and in the block stage are caught separately. A
                        // failure in one leaves the other to run, and the ids gathered so far are
                        // still returned, so the result can be partial; the failure is logged.
                        try
                        {
                            // Lazy filter: each model space object is opened for read only when
                            // the foreach below enumerates it, and only the presence of the
                            // application's xdata is tested, not its content.
                            IEnumerable<ObjectId> entitiesWithPayItemXdata =
                                entriesEnumerable.Where((id) =>
                                {
                                    ObjectId objectId = id;
                                    return objectId.GetObject(OpenMode.ForRead)
                                            .GetXDataForApplication("AeccUiQTOEntityPayItemData") is not null;
                                });

                            foreach (ObjectId entityWithPayItemXdata in entitiesWithPayItemXdata)
                            {
                                Entity entityWithPayItemXData =
                                    (Entity)acTransExplode.GetObject(entityWithPayItemXdata, OpenMode.ForRead);


                                // Add entity to the list only if it is visible
                                if (entityWithPayItemXData.Visible)
                                {
                                    // Invisible entities are left out even when they carry pay
                                    // item data. The id and entity lists are filled together, so
                                    // they stay the same length.
                                    entityList.Add(entityWithPayItemXData);
                                    objectIdCollection.Add(entityWithPayItemXdata);
                                }
                            }
                        }
                        catch (Autodesk.AutoCAD.Runtime.Exception ex)
                        {
                            // A failure in this stage stops collecting direct model space entities
                            // for this database only. Ids already added are kept, and the block
                            // stage below still runs.
                            string exceptionStringMessage = ex.Message;
                            PELTELIN.CADD.Common.Utilities.WriteToLogFile(LogFilePath, exceptionStringMessage, null);
                            ErrorsFound = true;
                        }
                        catch (Exception ex1)
                        {
                            string exceptionStringMessage1 = ex1.Message;
                            PELTELIN.CADD.Common.Utilities.WriteToLogFile(LogFilePath, exceptionStringMessage1, null);
                            ErrorsFound = true;
                        }

                        // Get entities with Pay Item data nested in blocks

                        // Select blocks
                        try
                        {
                            // Selects block references by their DXF class name, which is INSERT
                            // for block references.
                            IEnumerable<ObjectId> allAcadBlocksinModelspace =
                                entriesEnumerable.Where((id) =>
                                {
                                    ObjectId objectId = id;
                                    return objectId.ObjectClass.DxfName.StartsWith("INSERT");
                                });

                            foreach (ObjectId blockId in allAcadBlocksinModelspace)
                            {
                                // Explode each block
                                DBObjectCollection explodedBlockEntities = new DBObjectCollection();
                                Entity acEntity = (Entity)acTransExplode.GetObject(blockId, OpenMode.ForRead);
                                // Explode goes one level deep, so pay item entities inside nested
                                // blocks are only found if they sit directly in the inserted
                                // block. The exploded objects are new in-memory entities, not the
                                // block definition's own entities.
                                acEntity.Explode(explodedBlockEntities);

                                // Pluck out the entities with payitem data
                                foreach (Entity explodedEntity in explodedBlockEntities)
                                {
                                    if (explodedEntity.GetXDataForApplication("AeccUiQTOEntityPayItemData") is not null && explodedEntity.Visible)
                                    {
                                        // Only the exploded entities that qualify are appended to
                                        // this database's model space and registered with the
                                        // transaction. That gives them a real ObjectId for the
                                        // collection, which the caller then opens by id.
                                        acBlkTblRecModelSpace.AppendEntity(explodedEntity);
                                        acTransExplode.AddNewlyCreatedDBObject(explodedEntity, true);
                                        entityList.Add(explodedEntity);
                                        objectIdCollection.Add(explodedEntity.ObjectId);
                                    }
                                }
                            }
                        }
                        catch (Autodesk.AutoCAD.Runtime.Exception ex)
                        {
                            // As with the first stage, a failure stops the block stage for this
                            // database only. Ids gathered so far are still returned.
                            string exceptionStringMessage2 = ex.Message;
                            PELTELIN.CADD.Common.Utilities.WriteToLogFile(LogFilePath, exceptionStringMessage2, null);
                            ErrorsFound = true;
                        }
                        catch (Exception ex1)
                        {
                            string exceptionStringMessage3 = ex1.Message;
                            PELTELIN.CADD.Common.Utilities.WriteToLogFile(LogFilePath, exceptionStringMessage3, null);
                            ErrorsFound = true;
                        }

                        // Commits whatever this nested transaction did, including the exploded
                        // entities appended above.
                        acTransExplode.Commit();
                    }

                }
            }
            // Save the changes and dispose of the transaction
            acTrans.Commit();
        }

        // Can be partial if a stage failed; ErrorsFound and the log file record that.
        return objectIdCollection;
    }

    /// <summary>
    /// Apply formula parameter overrides.
    /// </summary>
    /// <param name="quantityTakeoffObjectData"></param>
    internal static void ApplyFormulaParameterOverrides(QuantityTakeoffObjectData quantityTakeoffObjectData)
    {
        // Reads the entity's override xdata as a flat sequence: a 1000 string with the pay item
        // id, a 1070 count, then pairs of a 1000 parameter name and a 1040 real value. Example for
        // pay item "PI-1": the sequence "PI-1", 2, "QF", 1.5, "RATE", 3 sets QuantityFactor to
        // "1.5" and Rate to "3", then stops when the count reaches 0.
        foreach (PayItemData payItemData in quantityTakeoffObjectData.PayItemDataList)
        {
            string payItemNumber = payItemData.PayItemId;
            string formulaParam = "";
            int count = 0;
            bool payItemFound = false;
            foreach (TypedValue formulaParameterXDataValue in quantityTakeoffObjectData.FormulaParameterXData.FormulaParametersList)
            {
                // TypeCode is compared through its string form, so each branch tests the numeric
                // group code.
                if (formulaParameterXDataValue.TypeCode.ToString() == "1000")
                {
                    if (formulaParameterXDataValue.Value.ToString() == payItemNumber)
                    {
                        payItemFound = true;
                    }

                    // The id string itself never becomes a parameter name. While count is still 0
                    // (before the 1070 is read), a matching id only sets payItemFound. After that,
                    // each later 1000 string becomes the current parameter name in upper case.
                    if (payItemFound && count > 0)
                    {
                        formulaParam = formulaParameterXDataValue.Value.ToString()!.ToUpper();
                    }
                }
                else if (formulaParameterXDataValue.TypeCode.ToString() == "1070")
                {
                    if (payItemFound)
                    {
                        // The count says how many name/value pairs follow. A value that does not
                        // parse as an integer throws, and nothing here catches it.
                        count = Convert.ToInt32(formulaParameterXDataValue.Value.ToString());
                    }
                }
                else if (formulaParameterXDataValue.TypeCode.ToString() == "1040")
                {
                    if (payItemFound)
                    {
                        // The value is stored as an invariant-culture string, so it keeps a
                        // decimal point when it is later pasted into the formula text.
                        string formulaParamValue = Convert.ToString(formulaParameterXDataValue.Value, CultureInfo.InvariantCulture)!;

                        // A parameter named like the pay item's unit of measure overrides the
                        // fixed quantity value. The comparison is exact, so the unit must be
                        // stored upper-case to match the upper-cased name.
                        if (formulaParam == payItemData.ComputeMethodData.UnitOfMeasure)
                        {
                            payItemData.ComputeMethodData.QuantityValue = formulaParamValue;
                        }
                        else if (formulaParam == "QF")
                        {
                            payItemData.ComputeMethodData.QuantityFactor = formulaParamValue;
                        }
                        else if (formulaParam == "ADDQTY")
                        {
                            payItemData.ComputeMethodData.AddQty = formulaParamValue;
                        }
                        else if (formulaParam == "CYCLES")
                        {
                            payItemData.ComputeMethodData.Cycles = formulaParamValue;
                        }
                        else if (formulaParam == "DURATION")
                        {
                            payItemData.ComputeMethodData.Duration = formulaParamValue;
                        }
                        else if (formulaParam == "FREQUENCY")
                        {
                            payItemData.ComputeMethodData.Frequency = formulaParamValue;
                        }
                        else if (formulaParam == "EXTRALENGTH")
                        {
                            payItemData.ComputeMethodData.ExtraLength = formulaParamValue;
                        }
                        else if (formulaParam == "LAYERS")
                        {
                            payItemData.ComputeMethodData.Layers = formulaParamValue;
                        }
                        else if (formulaParam == "POUNDS")
                        {
                            payItemData.ComputeMethodData.Pounds = formulaParamValue;
                        }
                        else if (formulaParam == "RATE")
                        {
                            payItemData.ComputeMethodData.Rate = formulaParamValue;
                        }
                        else if (formulaParam == "SKIP")
                        {
                            payItemData.ComputeMethodData.Skip = formulaParamValue;
                        }
                        else if (formulaParam == "SLOPE")
                        {
                            payItemData.ComputeMethodData.Slope = formulaParamValue;
                        }
                        else if (formulaParam == "STRIPE")
                        {
                            payItemData.ComputeMethodData.Stripe = formulaParamValue;
                        }
                        else if (formulaParam == "THICKNESS")
                        {
                            payItemData.ComputeMethodData.Thickness = formulaParamValue;
                        }
                        else if (formulaParam == "WEIGHT")
                        {
                            payItemData.ComputeMethodData.Weight = formulaParamValue;
                        }

                        // Every value after the id uses up one of the counted pairs, even when its
                        // name matches none of the branches above.
                        count -= 1;

                        if (count <= 0)
                        {
                            // Leaves the scan for this pay item once its pairs are used up. The
                            // outer loop then starts the next pay item with fresh local state.
                            break;
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// For each pay item, sets ComputedQuantity either from a fixed quantity or by substituting
    /// values into the formula text and evaluating it with NCalc. Failures stop the whole element:
    /// the exception is wrapped and rethrown to ComputeQuantityTakeoff's handler.
    /// </summary>
    internal static void ComputePayItemQuantities(QuantityTakeoffObjectData quantityTakeoffObjectData)
    {
        foreach (PayItemData payItemData in quantityTakeoffObjectData.PayItemDataList)
        {
            try
            {
                // A missing compute method is reported to EventViewerMessageList and leaves
                // ComputedQuantity unset for that pay item. It does not raise an exception.
                if (String.IsNullOrWhiteSpace(payItemData.ComputeMethodData.ComputeMethod))
                {
                    EventViewerData evd = new (Autodesk.AECC.Interop.Land.AeccEventMessageType.aeccErrorMessage)
                    {
                        Message = $"Pay Item \"{payItemData.PayItemId}\" does Not have a valid Compute Method!"
                    };

                    EventViewerMessageList.Add(evd);
                    continue;
                }

                // ComputeMethod must have at least three comma-separated parts. Index 1 is the
                // unit and index 2 is the formula with trailing ')' removed. Example:
                // "(A,LF,ELEMENT_LENGTH*QF)" gives unit "LF" and formula "ELEMENT_LENGTH*QF". A
                // comma inside the formula would cut it short, since only the third part is used.
                var splitStrings = payItemData.ComputeMethodData.ComputeMethod.Split([","], StringSplitOptions.None);
                var unitOfMeasure = splitStrings[1];
                var computeMethod = splitStrings[2].TrimEnd(')');
                // A positive fixed quantity replaces the formula. Example: QuantityValue "10" with
                // QF "1.5" gives 15. An empty QuantityValue is treated as 0, so the formula is used.
                if (!String.IsNullOrWhiteSpace(payItemData.ComputeMethodData.QuantityValue) && Convert.ToDouble(payItemData.ComputeMethodData.QuantityValue, CultureInfo.InvariantCulture) > 0)
                {
                    // ComputeMethod is overwritten with the unit here, or with the formula in the
                    // other branch. After this method runs, it no longer has the comma form, so
                    // running this method again on the same data fails at the split.
                    payItemData.ComputeMethodData.ComputeMethod = unitOfMeasure;
                    payItemData.ComputedQuantity = Convert.ToDouble(payItemData.ComputeMethodData.QuantityValue, CultureInfo.InvariantCulture) * Convert.ToDouble(payItemData.ComputeMethodData.QuantityFactor, CultureInfo.InvariantCulture);
                }
                else
                {
                    payItemData.ComputeMethodData.ComputeMethod = computeMethod;
                    // Placeholders are replaced as plain text, and the order matters. ELEMENT_*
                    // tokens go first. QF goes last so it does not hit letters inside values
                    // already inserted. The numbers are inserted using the invariant culture's
                    // ToString, so the expression is written with a decimal point.
                    var newComputeMethod = computeMethod.Replace("ELEMENT_AREA", quantityTakeoffObjectData.Area.ToString(CultureInfo.InvariantCulture))
                                                        .Replace("ELEMENT_COUNT", quantityTakeoffObjectData.Count.ToString(CultureInfo.InvariantCulture))
                                                        .Replace("ELEMENT_LENGTH", quantityTakeoffObjectData.Length.ToString(CultureInfo.InvariantCulture));

                    // CYCLES and DAYS come from the element's entity manager data. The other
                    // tokens come from the pay item's compute data, which the overrides may have
                    // changed. A null value makes String.Replace delete the token, and the
                    // evaluation below then usually fails and is reported.
                    var newComputeMethod1 = newComputeMethod.Replace("ADDQTY", payItemData.ComputeMethodData.AddQty)
                                                            .Replace("CYCLES", quantityTakeoffObjectData.EntityManagerData.Cycles)
                                                            .Replace("DAYS", quantityTakeoffObjectData.EntityManagerData.Duration)
                                                            .Replace("LAYERS", payItemData.ComputeMethodData.Layers)
                                                            .Replace("POUNDS", payItemData.ComputeMethodData.Pounds)
                                                            .Replace("RATE", payItemData.ComputeMethodData.Rate)
                                                            .Replace("SKIP", payItemData.ComputeMethodData.Skip)
                                                            .Replace("SLOPE", payItemData.ComputeMethodData.Slope)
                                                            .Replace("STRIPE", payItemData.ComputeMethodData.Stripe)
                                                            .Replace("THICKNESS", payItemData.ComputeMethodData.Thickness)
                                                            .Replace("WEIGHT", payItemData.ComputeMethodData.Weight);

                    // QF is replaced after every other token so that names containing those
                    // letters are already gone. SQRT is renamed to Sqrt, the spelling of NCalc's
                    // square root function.
                    var newComputeMethod2 = newComputeMethod1.Replace("QF", payItemData.ComputeMethodData.QuantityFactor)
                                                             .Replace("SQRT", "Sqrt");

                    if (!string.IsNullOrEmpty(payItemData.ComputeMethodData.ExtraLength))
                    {
                        // A non-empty extra length is added to the whole formula result. Example:
                        // "120.5*1.1" with ExtraLength "5" becomes "120.5*1.1+5", which evaluates
                        // to 137.55.
                        newComputeMethod2 += "+" + payItemData.ComputeMethodData.ExtraLength;
                    }

                    var expression = new Expression(newComputeMethod2);
                    var result = Convert.ToDouble(expression.Evaluate());
                    // Assign computed quantity to the PayItemData object
                    payItemData.ComputedQuantity = result;
                }
            }
            catch (Exception ex)
            {
                // The message is built from ComputeMethod as it stands at failure time, which is
                // the already-reduced formula or unit once the split above has run.
                string exceptionMessage = GetComputeMethodErrorMessage(payItemData.ComputeMethodData.ComputeMethod, payItemData, quantityTakeoffObjectData);
                throw new Exception(exceptionMessage, ex);
            }
        }
    }

    /// <summary>
    /// Take compute method with all variables and return a string to be displayed in an error messagebox.
    /// </summary>
    /// <param name="expressionToCompute"></param>
    /// <param name="payItemData"></param>
    /// <param name="quantityTakeoffObjectData"></param>
    /// <returns>An exception message listing the pay item, element, compute method and missing properties.</returns>
    internal static string GetComputeMethodErrorMessage(string expressionToCompute, PayItemData payItemData, QuantityTakeoffObjectData quantityTakeoffObjectData)
    {
        // The first four lines always appear. A line for a blank property is added below only when
        // the expression mentions its token.
        List<string> messageList =
        [
            $"Element missing quantity data for {payItemData.Description}",
            $"Pay Item Number: {payItemData.PayItemId}",
            $"ElementID: {quantityTakeoffObjectData.ObjectId}",
            $"Compute method: {expressionToCompute}"
        ];
        string message = "";

        // Token tests use the upper-cased expression, so they match in any case, and substring
        // matching means any text containing the letters counts. Each test mirrors a substitution
        // in ComputePayItemQuantities and checks the same source value, entity manager data for
        // CYCLES and DAYS and the pay item's compute data for the others.
        if (expressionToCompute.ToUpper().Contains("ELEMENT_AREA") && string.IsNullOrEmpty(quantityTakeoffObjectData.Area.ToString()))
            messageList.Add("Area Planar property is blank");
        if (expressionToCompute.ToUpper().Contains("ELEMENT_COUNT") && string.IsNullOrEmpty(quantityTakeoffObjectData.Count.ToString()))
            messageList.Add("Count property is blank");
        if (expressionToCompute.ToUpper().Contains("ELEMENT_LENGTH") && string.IsNullOrEmpty(quantityTakeoffObjectData.Length.ToString()))
            messageList.Add("Length property is blank");
        if (expressionToCompute.ToUpper().Contains("ADDQTY") && string.IsNullOrEmpty(payItemData.ComputeMethodData.AddQty))
            messageList.Add("Additional Quantity property is blank");
        if (expressionToCompute.ToUpper().Contains("CYCLES") && string.IsNullOrEmpty(quantityTakeoffObjectData.EntityManagerData.Cycles))
            messageList.Add("Cycles property is blank");
        if (expressionToCompute.ToUpper().Contains("DAYS") && string.IsNullOrEmpty(quantityTakeoffObjectData.EntityManagerData.Duration))
            messageList.Add("Days property is blank");
        if (expressionToCompute.ToUpper().Contains("LAYERS") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Layers))
            messageList.Add("Layers property is blank");
        if (expressionToCompute.ToUpper().Contains("POUNDS") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Pounds))
            messageList.Add("Pounds property is blank");
        if (expressionToCompute.ToUpper().Contains("RATE") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Rate))
            messageList.Add("Rate property is blank");
        if (expressionToCompute.ToUpper().Contains("SKIP") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Skip))
            messageList.Add("Skip property is blank");
        if (expressionToCompute.ToUpper().Contains("SLOPE") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Slope))
            messageList.Add("Slope property is blank");
        if (expressionToCompute.ToUpper().Contains("STRIPE") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Stripe))
            messageList.Add("Stripe property is blank");
        if (expressionToCompute.ToUpper().Contains("THICKNESS") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Thickness))
            messageList.Add("Thickness property is blank");
        if (expressionToCompute.ToUpper().Contains("WEIGHT") && string.IsNullOrEmpty(payItemData.ComputeMethodData.Weight))
            messageList.Add("Volume property is blank");
        if (expressionToCompute.ToUpper().Contains("QF") && string.IsNullOrEmpty(payItemData.ComputeMethodData.QuantityFactor))
            messageList.Add("Quantity Factor property is blank");

        foreach (string m in messageList)
        {
            // Every line, including the last, ends with CRLF, so the message box text has a
            // trailing line break.
            message = message + m + "\r\n";
        }

        return message;
    }
}
