using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;

namespace BelneVel
{
  internal class DocumentEvents
  {
    List<String> docs;
    string lastDoc = string.Empty;

    internal DocumentEvents()
    {
      try
      {
        docs = new List<String>();
        docs.Add(Active.DocumentManager.CurrentDocument.Name);

        // DoNothing is added before and removed after, so the handler list is never empty while
        // DocChanged is swapped; removing first keeps DocChanged from being attached twice.
        Active.DocumentManager.DocumentActivated += PeltelinSigns.DoNothing;
        Active.DocumentManager.DocumentActivated -= DocChanged;
        Active.DocumentManager.DocumentActivated += DocChanged;  //Happens after a document opens but before doc events intialize      
        Active.DocumentManager.DocumentActivated -= PeltelinSigns.DoNothing;

        Active.DocumentManager.DocumentToBeDestroyed += PeltelinSigns.DoNothing;
        Active.DocumentManager.DocumentToBeDestroyed -= DocToBeDestroyed;
        Active.DocumentManager.DocumentToBeDestroyed += DocToBeDestroyed; //  Happens during the close     
        Active.DocumentManager.DocumentToBeDestroyed -= PeltelinSigns.DoNothing;
      }
      catch (Exception ex)
      {
        Common.LogUtility.Log("DocumentEvents - DocumentEvents: " + ex.Message);
      }
    }

    internal void DocChanged(object sender, DocumentCollectionEventArgs e)
    {
      try
      {
        // A null document means the last drawing closed and no new window opened yet.
        if (e.Document == null) //New drawing window did not open yet (Closing last drawing)
        {
          SignsApp.peltelinSigns.toolboxPS.Visible = false;
          SignsApp.peltelinSigns.windowQuick.Hide();
        }
        else
        {
          // Skips repeat activations of the same drawing so styles and views are not refreshed
          // again.
          if (e.Document.Name != lastDoc)
          {
            using Autodesk.AutoCAD.ApplicationServices.DocumentLock docLock = Active.Document.LockDocument();
            using var trx = Active.Database.TransactionManager.StartTransaction();

            // Names are tracked, so a drawing is prepared only the first time it activates.
            if (!docs.Contains(e.Document.Name))  //New drawing
            {
              docs.Add(e.Document.Name);
              Upgrade.Upgrade2016();   //new drawings should be XAML signs
              SignsApp.peltelinSigns.InitializeDoc();  //Brings everything up in new drawing doc
            }

            PeltelinSigns.ImportFromDrawing();  //Updates styles from Document.  (for odd cases were color styles are used in CADD Map Mode.)
            SignsApp.peltelinSigns.toolboxLabel.SetLayers();
            SignsApp.peltelinSigns.toolboxAssembly.SetMode("View");
            SignsApp.peltelinSigns.SetTabView(true);  //To update including title block when new drawing opens
            // Set only after the refresh succeeds; a thrown error leaves it unchanged so the next
            // activation retries.
            lastDoc = e.Document.Name;

            trx.Commit();
          }
        }
      }
      catch (Exception ex)
      {
        Common.LogUtility.Log("DocumentEvents - DocChanged: " + ex.Message);
      }
    }

    internal void DocToBeDestroyed(object sender, DocumentCollectionEventArgs e)
    {
      try
      {
        if (docs.Contains(e.Document.Name))
        {
          // Count is checked before Remove, so 1 means this is the last tracked drawing.
          if (docs.Count == 1)        //Hide Toolboxes when closing last drawing
          {
            SignsApp.peltelinSigns.toolboxPS.Visible = false;
            SignsApp.peltelinSigns.windowQuick.Hide();
          }

          docs.Remove(e.Document.Name);
        }

        if (e.Document.Name == lastDoc)
          lastDoc = string.Empty;
      }
      catch (Exception ex)
      {
        Common.LogUtility.Log("DocumentEvents - DocToBeDestroyed: " + ex.Message);
      }
    }
  }
}
