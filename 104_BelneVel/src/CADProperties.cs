/*
 * Moves a placed sign block reference onto its destination layer. It also makes the entities
 * inside its block definition, and inside any nested definitions, take their color, linetype and
 * lineweight from the block. SetEntityProperties runs the two steps in that order, and each step
 * catches and logs its own exceptions, so the ByBlock step still runs when the layer step fails.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using System.Collections.Generic;

using BelneVel.Common;

namespace BelneVel
{
    public static class CADProperties
    {
        #region Entities

        internal static void SetEntityProperties(ObjectId id, bool isPanel, string state, string overrideName, Database db)
        {
            try
            {
                SetBlockLayer(id, isPanel, state, overrideName, db);
                SetByBlock(id, db);
            }
            catch (System.Exception e)
            {
                LogUtility.Log("CADProperties - SetEntityProperties: " + e.Message);
            }
        }

        private static void SetBlockLayer(ObjectId id, bool isPanel, string state, string overrideName, Database db)
        {
            try
            {
                using Transaction transaction = db.TransactionManager.StartOpenCloseTransaction();
                // The layer is chosen from isPanel, state and overrideName; a null id means no
                // matching layer was found.
                ObjectId lineLayerId = PlacementGuide.GetDestinationLayer(isPanel, state, overrideName, db);

                // If no layer found, leave the signs alone. They will go on the default layer '0'.
                if (lineLayerId.IsNull)
                {
                    transaction.Commit();
                    return;
                }

                BlockReference block = (BlockReference)transaction.GetObject(id, OpenMode.ForWrite);
                block.LayerId = lineLayerId;

                transaction.Commit();
            }
            catch (System.Exception e)
            {
                LogUtility.Log("CADProperties - SetBlockLayer: " + e.Message);
            }
        }

        private static void SetByBlock(ObjectId blockId, Database db)
        {
            try
            {
                using Transaction transaction = db.TransactionManager.StartOpenCloseTransaction();
                // Works as a queue: each pass handles the first reference, appends the nested
                // references found in its definition, then removes it, until none are left.
                List<ObjectId> references = [blockId];

                while (references.Count != 0)
                {
                    var blkRef = (BlockReference)transaction.GetObject(references[0], OpenMode.ForRead);
                    // The definition is opened for write because its entities are changed, so
                    // every other reference to the same definition in the drawing shows the change
                    // too.
                    var blkDef = (BlockTableRecord)transaction.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite);

                    foreach (ObjectId id in blkDef)
                    {
                        // Nested block references are queued rather than recolored, so their own
                        // definitions get the same treatment.
                        if (id.ObjectClass.DxfName == "INSERT")
                        {
                            references.Add(id);
                        }
                        else
                        {
                            using Entity entity = (Entity)transaction.GetObject(id, OpenMode.ForWrite);
                            // Color index 0 with ByBlock, together with the ByBlock linetype and
                            // lineweight, makes each entity take these properties from the
                            // containing block reference.
                            entity.Color = Color.FromColorIndex(ColorMethod.ByBlock, (short)0);
                            entity.LinetypeId = SymbolUtilityServices.GetLinetypeByBlockId(db);
                            entity.LineWeight = LineWeight.ByBlock;
                        }
                    }
                    references.Remove(references[0]);
                }

                transaction.Commit();
            }
            catch (System.Exception e)
            {
                LogUtility.Log("CADProperties - SetByBlock: " + e.Message);
            }
        }

        #endregion
    }
}
