/*
 * Puts a placed sign block on its destination layer, then makes every entity inside its
 * definition, and inside nested block definitions, take its color, linetype and lineweight from
 * the block reference. The layer step and the ByBlock step each open their own open-close
 * transaction and log their own errors, so a failure in one does not stop the other from running.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Common;

namespace APP.PeltelinSigns
{
    public static class CADProperties
    {
        internal static void SetEntityProperties(ObjectId id, bool isPanel, string state, string overrideName, Database db)
        {
            try
            {
                SetBlockLayer(id, isPanel, state, overrideName, db);
                SetByBlock(id, db);
            }
            catch (Exception ex_SetEntityProperties)
            {
                LogUtility.Log("CADProperties - SetEntityProperties: " + ex_SetEntityProperties.Message);
            }
        }

        private static void SetBlockLayer(ObjectId id, bool isPanel, string state, string overrideName, Database db)
        {
            try
            {
                using (Transaction trans = db.TransactionManager.StartOpenCloseTransaction())
                {
                    // A null layer id means no destination layer was found; the reference keeps
                    // its current layer and the transaction is committed with no change.
                    ObjectId layerId = PlacementGuide.GetDestinationLayer(isPanel, state, overrideName, db);
                    if (layerId.IsNull)
                    {
                        trans.Commit();
                        return;
                    }

                    BlockReference block = (BlockReference)trans.GetObject(id, OpenMode.ForWrite);
                    block.LayerId = layerId;
                    trans.Commit();
                }
            }
            catch (Exception ex_SetBlockLayer)
            {
                LogUtility.Log("CADProperties - SetBlockLayer: " + ex_SetBlockLayer.Message);
            }
        }

        private static void SetByBlock(ObjectId blockId, Database db)
        {
            try
            {
                using (Transaction trans = db.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> blocks = new List<ObjectId>();
                    blocks.Add(blockId);
                    // Walks nested blocks breadth-first: blocks[0] is the reference being
                    // processed, nested INSERTs found in its definition are queued at the end, and
                    // blocks[0] is removed only after its definition has been scanned. Because the
                    // definition is edited rather than the reference, every other reference to the
                    // same definition in the drawing changes too.
                    while (blocks.Count != 0)
                    {
                        BlockReference block = (BlockReference)trans.GetObject(blocks[0], OpenMode.ForRead);
                        foreach (ObjectId entId in (BlockTableRecord)trans.GetObject(block.BlockTableRecord, OpenMode.ForWrite))
                        {
                            if (entId.ObjectClass.DxfName == "INSERT")
                            {
                                // Nested references are only queued; their own color, linetype and
                                // lineweight are not set here, only those of the non-INSERT
                                // entities inside each definition.
                                blocks.Add(entId);
                            }
                            else
                            {
                                using (Entity ent = (Entity)trans.GetObject(entId, OpenMode.ForWrite))
                                {
                                    // Color index 0 with the ByBlock method is the ByBlock color,
                                    // so the entity draws in the color of whichever reference
                                    // contains it.
                                    ent.Color = Color.FromColorIndex(ColorMethod.ByBlock, 0);
                                    ent.LinetypeId = SymbolUtilityServices.GetLinetypeByBlockId(db);
                                    ent.LineWeight = LineWeight.ByBlock;
                                }
                            }
                        }
                        blocks.Remove(blocks[0]);
                    }
                    trans.Commit();
                }
            }
            catch (Exception ex_SetByBlockLinetype)
            {
                LogUtility.Log("CADProperties - SetByBlock: " + ex_SetByBlockLinetype.Message);
            }
        }
    }
}
