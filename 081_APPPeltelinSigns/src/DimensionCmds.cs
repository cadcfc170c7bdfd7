/*
 * Adds text attributes to sign panel block references and registers application names in the
 * active AutoCAD drawing. AddBlock sets entity properties and layer for most panel classes, then
 * calls SetPanelAttributes. SetPanelAttributes fills each attribute definition from the panel's
 * Fields and centres the text horizontally on the block's insertion point by measuring a throwaway
 * copy first. AddRegAppTableRecord adds any missing registered application names. Both database
 * methods work inside their own open-close transaction on Active.Database, and every method logs
 * exceptions instead of rethrowing them.
 */
using System;
using System.Collections.Generic;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

using Common;
using SignsCommon;

namespace APP.PeltelinSigns
{
    public static class DimensionCmds
    {
        #region Methods
        internal static void AddBlock(
            ObjectId blockId,
            SignPanel signPanel,
            Database db)
        {
            try
            {
                // Panel classes beginning with "Spec" skip property and layer assignment, but
                // their attributes are still set below.
                if (!signPanel.PanelClass.StartsWith("Spec"))
                {
                    CADProperties.SetEntityProperties(blockId, true, signPanel.State,
                        PeltelinSigns.appSettings.GetPanelClassLayer(signPanel.PanelClass), db);
                }

                SetPanelAttributes(blockId, signPanel, db);
            }
            catch (Exception err)
            {
                // Failures are logged and swallowed, so callers receive no signal that the block
                // was left unfinished.
                LogUtility.Log("DimensionCmds - AddBlock: " + err.Message);
            }
        }

        public static void AddRegAppTableRecord(List<string> regAppNames)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    RegAppTable regAppTable = (RegAppTable)tr.GetObject(Active.Database.RegAppTableId, OpenMode.ForWrite);
                    {
                        foreach (string regName in regAppNames)
                        {
                            // Names already in the table are skipped, so repeated calls add
                            // nothing.
                            if (!regAppTable.Has(regName))
                            {
                                RegAppTableRecord regAppTblRec = new RegAppTableRecord();
                                regAppTblRec.Name = regName;
                                regAppTable.Add(regAppTblRec);
                                // Registering the new record with the transaction lets the commit
                                // write it together with the table change.
                                tr.AddNewlyCreatedDBObject(regAppTblRec, true);
                            }
                        }
                    }
                    tr.Commit();
                }
            }
            catch (Exception err)
            {
                LogUtility.Log("DimensionCmds - AddRegAppTableRecord: " + err.Message);
            }
        }

        internal static void SetPanelAttributes(ObjectId blockId, SignPanel signPanel, Database db)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference blockRef = (BlockReference)tr.GetObject(blockId, OpenMode.ForWrite);
                    BlockTableRecord blockDef = (BlockTableRecord)tr.GetObject(blockRef.BlockTableRecord, OpenMode.ForWrite);
                    // A block with no attribute definitions is left unchanged.
                    if (!blockDef.HasAttributeDefinitions)
                    {
                        tr.Commit();
                        return;
                    }

                    Point3d panelCenter = blockRef.Position;
                    foreach (ObjectId attrDefId in blockDef)
                    {
                        // The definition also holds ordinary geometry, and only ATTDEF entries are
                        // processed.
                        if (attrDefId.ObjectClass.DxfName != "ATTDEF")
                            continue;
                        AttributeDefinition attrDef = (AttributeDefinition)tr.GetObject(attrDefId, OpenMode.ForWrite);
                        if (attrDef == null)
                            continue;

                        string fieldText = string.Empty;
                        // Tags FIELD1 to FIELD6 map to Fields indices 0 to 5. Any other tag leaves
                        // fieldText empty, so it is skipped below. If Fields is too short for a
                        // tag, the index throws and the transaction is disposed without a commit.
                        // The exception is then logged.
                        switch (attrDef.Tag)
                        {
                            case "FIELD1":
                                fieldText = signPanel.Fields[0];
                                break;
                            case "FIELD2":
                                fieldText = signPanel.Fields[1];
                                break;
                            case "FIELD3":
                                fieldText = signPanel.Fields[2];
                                break;
                            case "FIELD4":
                                fieldText = signPanel.Fields[3];
                                break;
                            case "FIELD5":
                                fieldText = signPanel.Fields[4];
                                break;
                            case "FIELD6":
                                fieldText = signPanel.Fields[5];
                                break;
                        }

                        // Constant attributes and blank fields get no attribute reference.
                        if (attrDef.Constant || string.IsNullOrWhiteSpace(fieldText))
                            continue;

                        // This first reference exists only for measurement. It is appended and
                        // registered so that GeometricExtents reports the width of the transformed
                        // text, and then it is erased.
                        AttributeReference attRef1 = new AttributeReference();
                        attRef1.SetAttributeFromBlock(attrDef, blockRef.BlockTransform);
                        attRef1.TextString = fieldText.Trim();
                        attRef1.Visible = false;
                        ObjectId newAttrId = blockRef.AttributeCollection.AppendAttribute(attRef1);
                        tr.AddNewlyCreatedDBObject(attRef1, true);

                        Extents3d ext = attRef1.GeometricExtents;
                        // The width is taken along world X. For example, extents from X = 60 to X
                        // = 100 give 40.
                        double txtWidth = ext.MaxPoint.X - ext.MinPoint.X;

                        Entity ent = (Entity)tr.GetObject(newAttrId, OpenMode.ForWrite);
                        // Erasing the measuring copy leaves only the second, visible reference on
                        // the block.
                        ent.Erase();
                        attRef1.Dispose();
                        ent.Dispose();

                        AttributeReference attRef2 = new AttributeReference();
                        attRef2.SetAttributeFromBlock(attrDef, blockRef.BlockTransform);
                        attRef2.TextString = fieldText.Trim();
                        // BaseLeft makes Position the left end of the baseline, which the centring
                        // calculation below depends on.
                        attRef2.Justify = AttachmentPoint.BaseLeft;
                        attRef2.Position = attrDef.Position.TransformBy(blockRef.BlockTransform);
                        // Centring is by a computed left edge under a BaseLeft justify: X
                        // is the panel insertion point minus half the measured text width. For
                        // example, a panel at X = 100 and text 40 wide gives X = 80. Only X moves;
                        // Y and Z come from the definition's transformed position.
                        attRef2.Position = new Point3d(panelCenter.X - 0.5 * txtWidth, attRef2.Position.Y, attRef2.Position.Z);
                        attRef2.Visible = true;
                        blockRef.AttributeCollection.AppendAttribute(attRef2);
                        tr.AddNewlyCreatedDBObject(attRef2, true);
                    }
                    // All appended attributes are written in a single commit, and a failure part
                    // way through writes none of them.
                    tr.Commit();
                }
            }
            catch (Exception err)
            {
                LogUtility.Log("DimensionCmds - SetPanelAttributes: " + err.Message);
            }
        }
        #endregion
    }
}
