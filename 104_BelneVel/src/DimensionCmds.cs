/*
 * Writes sign panel data into AutoCAD block references and registers application names in the
 * drawing's regapp table. AddBlock sets layer and display properties through CADProperties. It
 * then passes the same block to SetPanelAttributes, which fills the FIELD1 to FIELD6 attribute
 * tags from the panel's fields and centres each text on the insertion point. Each method works in
 * its own open-close transaction on the active database and logs exceptions instead of rethrowing
 * them, so a failure discards that transaction's changes and the caller carries on.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Common;
using System;
using System.Collections.Generic;

namespace BelneVel
{
    public static class DimensionCmds
    {
        /// <summary>
        /// Panels whose class starts with "Spec" keep their current properties and only get
        /// attributes; other classes are first put on the layer the app settings assign to their
        /// class.
        /// </summary>
        internal static void AddBlock(ObjectId blockId, SignPanel signPanel, Database db)
        {
            try
            {
                if (!signPanel.PanelClass.StartsWith("Spec"))
                    CADProperties.SetEntityProperties(blockId, true, signPanel.State, PeltelinSigns.appSettings.GetPanelClassLayer(signPanel.PanelClass), db);
                SetPanelAttributes(blockId, signPanel, db);
            }
            catch (Exception ex)
            {
                LogUtility.Log("DimensionCmds - AddBlock: " + ex.Message);
            }
        }

        /// <summary>
        /// Registers each name in the active drawing's regapp table, where an application name must
        /// exist before extended data can be stored under it. Names already present are skipped, so
        /// repeat calls add nothing.
        /// </summary>
        public static void AddRegAppTableRecord(List<string> regAppNames)
        {
            try
            {
                // open the database and grab the regapp table
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    RegAppTable regAppTable = (RegAppTable)tr.GetObject(Active.Database.RegAppTableId, OpenMode.ForWrite);

                    // add a regapp table record for each registered app name
                    foreach (string regAppName in regAppNames)
                    {
                        if (!regAppTable.Has(regAppName))
                        {
                            RegAppTableRecord regAppRecord = new RegAppTableRecord();
                            regAppRecord.Name = regAppName;
                            regAppTable.Add(regAppRecord);
                            tr.AddNewlyCreatedDBObject(regAppRecord, true);
                        }
                    }

                    // commit changes
                    tr.Commit();
                }
            }
            catch (Exception ex) { LogUtility.Log("DimensionCmds - AddRegAppTableRecord: " + ex.Message); }
        }

        /// <summary>
        /// Appends a visible attribute reference for each non-constant definition tagged FIELD1 to
        /// FIELD6 whose matching field is not blank; other tags get empty text and are skipped.
        /// Existing references are not removed, so each call adds new ones. If Fields is shorter
        /// than a tag needs, the index throws, the exception is logged, and the uncommitted
        /// transaction drops every attribute from this call.
        /// </summary>
        internal static void SetPanelAttributes(ObjectId blockId, SignPanel signPanel, Database db)
        {
            try
            {
                // open database, get block reference and its definition
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference blk = (BlockReference)tr.GetObject(blockId, OpenMode.ForWrite);
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(blk.BlockTableRecord, OpenMode.ForWrite);

                    //check if attributes exist
                    if (!btr.HasAttributeDefinitions)
                    {
                        tr.Commit();
                        return;
                    }
                    Point3d centerPoint = blk.Position;

                    // look at attribute definition, getting attribute text and properties and set to blockreference
                    foreach (ObjectId entityId in btr)
                    {
                        // Testing the DXF class name avoids opening every entity of the definition
                        // just to find its attribute definitions.
                        if (entityId.ObjectClass.DxfName != "ATTDEF")
                            continue;
                        AttributeDefinition attDef = (AttributeDefinition)tr.GetObject(entityId, OpenMode.ForWrite);
                        if (attDef == null)
                            continue;

                        string attText = string.Empty;
                        switch (attDef.Tag)
                        {
                            case "FIELD1": attText = signPanel.Fields[0]; break;
                            case "FIELD2": attText = signPanel.Fields[1]; break;
                            case "FIELD3": attText = signPanel.Fields[2]; break;
                            case "FIELD4": attText = signPanel.Fields[3]; break;
                            case "FIELD5": attText = signPanel.Fields[4]; break;
                            case "FIELD6": attText = signPanel.Fields[5]; break;
                        }
                        if (attDef.Constant || string.IsNullOrWhiteSpace(attText))
                            continue;

                        // get background mask size
                        AttributeReference maskAR = new AttributeReference();
                        // A hidden copy of the trimmed text is appended, measured and erased, so
                        // only its width carries over, with the definition's style and the block
                        // transform already applied.
                        maskAR.SetAttributeFromBlock(attDef, blk.BlockTransform);
                        maskAR.TextString = attText.Trim();
                        maskAR.Visible = false;
                        ObjectId arId = blk.AttributeCollection.AppendAttribute(maskAR);
                        tr.AddNewlyCreatedDBObject(maskAR, true);
                        Extents3d maskExtents = maskAR.GeometricExtents;
                        double maskW = maskExtents.MaxPoint.X - maskExtents.MinPoint.X;
                        Entity arEnt = (Entity)tr.GetObject(arId, OpenMode.ForWrite);
                        arEnt.Erase();
                        maskAR.Dispose();
                        arEnt.Dispose();

                        // setting attribute
                        AttributeReference ar = new AttributeReference();
                        ar.SetAttributeFromBlock(attDef, blk.BlockTransform);
                        ar.TextString = attText.Trim();
                        ar.Justify = AttachmentPoint.BaseLeft;
                        ar.Position = attDef.Position.TransformBy(blk.BlockTransform);
                        // With BaseLeft justification Position is the text's left end, so starting
                        // half the measured width left of the insertion point centres the text.
                        // For example, insertion X 100 and width 40 give a left end at 80 and text
                        // spanning 80 to 120, while Y and Z stay at the transformed definition
                        // position.
                        ar.Position = new Point3d(centerPoint.X - 0.5 * maskW, ar.Position.Y, ar.Position.Z);
                        ar.Visible = true;

                        blk.AttributeCollection.AppendAttribute(ar);
                        tr.AddNewlyCreatedDBObject(ar, true);
                    }
                    tr.Commit();
                }
            }   
            catch (Exception ex) { LogUtility.Log("DimensionCmds - SetPanelAttributes: " + ex.Message); }
        }
    }
}
