/*
 * Registers the DeCloak command, which shows MainForm and, when the user presses Process, makes
 * every invisible entity in model space visible again. While doing so it can also apply the layer,
 * color and lineweight chosen on the form, each only if its checkbox is ticked. The block table is
 * walked, and only the model-space record gets a nested transaction that flips each hidden
 * entity's Visible flag and records its id. The inner transaction commits, then the outer one,
 * then the editor regenerates and a message box reports how many entities changed. Errors go to a
 * message box, and the wait cursor is reset in finally.
 */
using System;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;
using System.Windows.Forms;
using Autodesk.AutoCAD.Geometry;


using acad = Autodesk.AutoCAD.ApplicationServices.Core.Application;


namespace ObjectDeCloaker
{
    public class DeCloaker
    {

        /// <summary>
        /// The attribute makes DeCloak the command name typed at the AutoCAD command line.
        /// </summary>
        [CommandMethod("DeCloak")]
        public void DeCloak()
        {

            // Stays 0 unless the model-space pass commits, so a drawing with nothing hidden
            // reports 0.
            int count = 0;
            MainForm frm = new MainForm();
            // Cancel or closing the dialog leaves the drawing untouched; the Process button
            // carries DialogResult.OK.
            if (frm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                try
                {
                    Document doc = acad.DocumentManager.MdiActiveDocument;

                    // With no active document nothing is processed and no message appears.
                    if (doc != null)
                    {
                        Database db = doc.Database;
                        using (Transaction te = db.TransactionManager.StartTransaction())
                        {
                            BlockTable bt = te.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                            BlockTableRecord btr = te.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite) as BlockTableRecord;

                            ObjectIdCollection ids = new ObjectIdCollection();

                            // Every block record is opened ForWrite, but only the one whose Id
                            // matches model space is processed, so hidden entities inside other
                            // block definitions stay hidden.
                            foreach (ObjectId id in bt)
                            {
                                BlockTableRecord bttr;
                                bttr = (BlockTableRecord)te.GetObject(id, OpenMode.ForWrite);

                                if (bttr.Id == btr.Id)
                                {

                                    // Nested transaction from the same manager; its changes become
                                    // final only once the outer te also commits.
                                    using (Transaction tr = db.TransactionManager.StartTransaction())
                                    {
                                        BlockTableRecord space = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);

                                        foreach (ObjectId objId in space.Cast<ObjectId>())
                                        {
                                            // The fourth argument forces the open on locked
                                            // layers, so hidden entities there can still be
                                            // changed.
                                            Entity ent = tr.GetObject(objId, OpenMode.ForWrite, false, true) as Entity;
                                            // Only entities whose Visible is false are touched, so
                                            // the form options never alter already visible
                                            // objects.
                                            if (!ent.Visible)
                                            {
                                                ids.Add(objId);
                                                ent.Visible = true;
                                                if (frm.checkBoxLayer.Checked)
                                                {
                                                    ent.Layer = frm.comboBoxLayer.Text;
                                                }
                                                if (frm.checkBoxColor.Checked)
                                                {
                                                    // frm.color is set only through the color button,
                                                    // and frm.lineWeight defaults to ByLayer if no
                                                    // weight was picked.
                                                    ent.Color = frm.color;
                                                }
                                                if (frm.checkBoxWeight.Checked)
                                                {
                                                    ent.LineWeight = frm.lineWeight;
                                                }

                                            }
                                        }

                                        ObjectId[] objIds = new ObjectId[ids.Count];
                                        int i = 0;
                                        foreach (ObjectId hiddenId in ids)
                                        {
                                            objIds[i] = hiddenId;
                                            i++;
                                        }

                                        tr.Commit();
                                        // Equals the number of entities made visible, for example
                                        // 3 when three hidden entities were found.
                                        count = ids.Count;

                                    }

                                }
                            }

                            te.Commit();
                            // Regen redraws the display so the newly visible entities appear.
                            doc.Editor.Regen();
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                        }

                            MessageBox.Show("Entities processed: " + count.ToString());

                    }
                }
                catch (System.Exception ex)
                {
                    // An exception before te.Commit disposes the transaction uncommitted, so
                    // AutoCAD rolls back all changes.
                    MessageBox.Show("Processing not complete: " + ex.Message);
                }
                finally
                {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                }
            }
        }
    }
}
