/*
 * Implements the DeCloak command, which finds hidden entities in model space, makes them visible
 * again and can also reassign their layer, color and lineweight. It first shows MainForm modally
 * and does nothing unless the user closes it with OK. The form's check boxes, layer combo, color
 * field and lineWeight field then decide which edits are made. All edits run in a transaction
 * nested inside an outer one. The drawing is then regenerated and the number of entities changed
 * is reported in a message box, while any exception is reported in its place.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;

namespace ObjectDeCloaker
{
    public class DeCloaker
    {
        [CommandMethod("DeCloak")]
        public void DeCloak()
        {

            int count = 0;
            // The form is built before the dialog is shown, and its constructor already reads the
            // active document to fill the layer list.
            MainForm frm = new MainForm();

            // Process returns OK and Cancel returns Cancel through their DialogResult settings, so
            // anything but OK ends the command with no changes.
            if (frm.ShowDialog() == DialogResult.OK )
            {
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    Autodesk.AutoCAD.ApplicationServices.Document docCurrent = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

                    // With no active document nothing is processed and no message is shown.
                    if (docCurrent != null)
                    {
                        // If an exception escapes before Commit, disposing the transaction aborts
                        // it, so no entity edits are kept.
                        using (Transaction ts = docCurrent.Database.TransactionManager.StartTransaction())
                        {
                            BlockTable bkTbl = (BlockTable)ts.GetObject(docCurrent.Database.BlockTableId, OpenMode.ForRead);
                            BlockTableRecord btrCurrentSpace = (BlockTableRecord)ts.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(docCurrent.Database), OpenMode.ForWrite);

                            ObjectIdCollection idColl = new ObjectIdCollection();

                            // Every block table record is visited, but only the one whose id
                            // equals model space's is processed, so entities inside block
                            // definitions or layouts stay hidden.
                            foreach (ObjectId bkTbleID in bkTbl)
                            {
                                BlockTableRecord bkRecord = (BlockTableRecord)ts.GetObject(bkTbleID, OpenMode.ForWrite);
                                if (bkRecord.Id == btrCurrentSpace.Id)
                                {
                                    // Nested transaction: its commit only becomes permanent once
                                    // the outer transaction ts commits as well.
                                    using (Transaction tsNested = docCurrent.Database.TransactionManager.StartTransaction())
                                    {
                                        BlockTableRecord ms = (BlockTableRecord)tsNested.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(docCurrent.Database), OpenMode.ForWrite);
                                        foreach (var id in ms.Cast<ObjectId>())
                                        {
                                            // false skips erased objects, and the last argument
                                            // true forces entities on locked layers to open for
                                            // write so they can still be edited.
                                            var dbobj = (Entity)tsNested.GetObject(id, OpenMode.ForWrite, false, true);
                                            // Only hidden entities are touched; visible ones keep
                                            // their layer, color and lineweight.
                                            if (dbobj.Visible == false)
                                            {
                                                idColl.Add(id);
                                                dbobj.Visible = true;
                                                // Each option is applied only while its check box is
                                                // ticked, so a value set in the form and then
                                                // unchecked is ignored.
                                                if (frm.checkBoxLayer.Checked)
                                                {
                                                    // Uses the combo's current text as the layer name.
                                                    dbobj.Layer = frm.comboBoxLayer.Text;
                                                }

                                                if (frm.checkBoxColor.Checked)
                                                {
                                                    dbobj.Color = frm.color;
                                                }

                                                if (frm.checkBoxWeight.Checked)
                                                {
                                                    dbobj.LineWeight = frm.lineWeight;
                                                }
                                            }
                                        }

                                        ObjectId[] array = new ObjectId[idColl.Count];
                                        int j = 0;
                                        foreach (ObjectId id in idColl)
                                        {
                                            array[j] = id;
                                            j++;
                                        }
                                        tsNested.Commit();
                                        // count comes from idColl, which holds one id per entity
                                        // made visible; for example, three hidden lines give 3.
                                        count = idColl.Count;
                                    }
                                }
                            }
                            ts.Commit();
                            // Regen redraws the drawing so the newly visible entities appear on
                            // screen.
                            docCurrent.Editor.Regen();
                            Cursor.Current = Cursors.Default;
                        }
                        // Reached only when processing finished without an exception.
                        DialogResult result = MessageBox.Show("Entities processed: " + count);
                    }
                }
                catch (System.Exception e)
                {
                    MessageBox.Show("Processing not complete: " + e.Message);
                }
                finally
                {
                    // Restores the normal cursor whether processing succeeded or threw.
                    Cursor.Current = Cursors.Default;
                }
            }


        }
    }
}
