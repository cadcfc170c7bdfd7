/*
 * Keeps the sign tool's palettes in step with the active drawing. When a drawing is activated, a
 * one-time upgrade and initialization runs for drawings not seen before, and then data is reloaded
 * from the drawing and the palettes are reset. It tracks the names of drawings already initialized
 * and of the last drawing activated, and hides the palettes when the last tracked drawing closes.
 * The constructor reads the current document's name, so it needs a document to be open.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Common;

namespace APP.PeltelinSigns
{
    internal class DocumentEvents
    {

        /// <summary>
        /// Names of drawings already upgraded and initialized in this session. It is seeded with
        /// the drawing open at construction, so that drawing is not initialized again on its first
        /// activation.
        /// </summary>
        private List<string> docs;
        /// <summary>
        /// Name of the drawing handled by the last completed activation. Empty means the next
        /// activation always refreshes.
        /// </summary>
        private string lastDoc = "";


        internal DocumentEvents()
        {
            try
            {
                docs = new List<string>();
                docs.Add(Active.DocumentManager.CurrentDocument.Name);

                // ===== Document Events =====
                Active.DocumentManager.DocumentActivated += PeltelinSigns.DoNothing;
                // Removing before adding keeps this instance's handler from being attached twice
                // to the same event.
                Active.DocumentManager.DocumentActivated -= DocChanged;
                Active.DocumentManager.DocumentActivated += DocChanged;
                Active.DocumentManager.DocumentActivated -= PeltelinSigns.DoNothing;

                Active.DocumentManager.DocumentToBeDestroyed += PeltelinSigns.DoNothing;
                Active.DocumentManager.DocumentToBeDestroyed -= DocToBeDestroyed;
                Active.DocumentManager.DocumentToBeDestroyed += DocToBeDestroyed;
                Active.DocumentManager.DocumentToBeDestroyed -= PeltelinSigns.DoNothing;
                // ===========================
            }
            catch (Exception ex_DocumentEvents)
            {
                LogUtility.Log("DocumentEvents - DocumentEvents: " + ex_DocumentEvents.Message);
            }
        }

        internal void DocChanged(object sender, DocumentCollectionEventArgs e)
        {
            try
            {
                // A null document means activation ended with no drawing, so the palettes are
                // hidden and nothing is reloaded.
                if (e.Document == null)
                {
                    SignsApp.peltelinSigns.toolboxPS.Visible = false;
                    SignsApp.peltelinSigns.windowQuick.Hide();
                    return;
                }

                
                // Reactivating the drawing that was already handled skips the reload entirely.
                if (e.Document.Name == this.lastDoc)
                {
                    return;
                }
                

                // This locks and reads Active.Document and Active.Database rather than e.Document,
                // as Upgrade does, so it relies on the activated drawing already being the active
                // one.
                using (Active.Document.LockDocument())
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        // The name is added before the upgrade runs, so a drawing is upgraded and
                        // initialized at most once per session, even if those steps log an error.
                        if (!docs.Contains(e.Document.Name))
                        {
                            docs.Add(e.Document.Name);

                            Upgrade.Upgrade2016();

                            SignsApp.peltelinSigns.InitializeDoc();
                        }

                        // Import from Drawing
                        PeltelinSigns.ImportFromDrawing();

                        SignsApp.peltelinSigns.toolboxLabel.SetLayers();

                        SignsApp.peltelinSigns.toolboxAssembly.SetMode("View");

                        SignsApp.peltelinSigns.SetTabView(true);

                        // Set only after every refresh step has succeeded. If any step throws,
                        // lastDoc keeps its old value and the next activation of this drawing
                        // retries the refresh.
                        lastDoc = e.Document.Name;

                        trans.Commit();
                    }
                }
            }
            catch (Exception ex_DocChanged)
            {
                LogUtility.Log("DocumentEvents - DocChanged: " + ex_DocChanged.Message);
            }
        }

        internal void DocToBeDestroyed(object sender, DocumentCollectionEventArgs e)
        {
            try
            {
                // Closing the last tracked drawing hides the palettes. Removing the name means a
                // drawing reopened later goes through the upgrade and initialization again.
                if (docs.Contains(e.Document.Name))
                {
                    if (docs.Count == 1)
                    {
                        SignsApp.peltelinSigns.toolboxPS.Visible = false;
                        SignsApp.peltelinSigns.windowQuick.Hide();
                    }
                    docs.Remove(e.Document.Name);
                }
                if (e.Document.Name == this.lastDoc)
                {
                    // Cleared so that a drawing reopened under the same name is refreshed on its
                    // next activation.
                    lastDoc = "";
                }
            }
            catch (Exception ex_DocToBeDestroyed)
            {
                LogUtility.Log("DocumentEvents - DocToBeDestroyed: " + ex_DocToBeDestroyed.Message);
            }
        }

    }
}
