/*
 * Registers a command that opens the takeoff form as a modeless dialog and keeps its alignment
 * list in step with the active drawing. Each run creates a new form and stores it in the shared
 * field. The document-activated handler then refreshes that form's alignments combo box whenever
 * another drawing becomes active, as long as the form is still open.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using DocumentServices = Autodesk.AutoCAD.ApplicationServices;


namespace QuantityTakeoffManagerCore
{
    public class Civil3DTakeoffManager
    {
        private QuantityTakeoffManagerForm quantityTakeoffManagerForm;

        [CommandMethod("QuantityTakeoffManagerCore")]
        public void Test()
        {
            quantityTakeoffManagerForm = new QuantityTakeoffManagerForm();
            DocumentServices.Application.ShowModelessDialog(quantityTakeoffManagerForm);

            // Add a handler for the DocumentActivated event.
            DocumentServices.Core.Application.DocumentManager.DocumentActivated -= DocumentActivatedEventHandler;
            // Removing the handler before adding it keeps a single subscription however many times
            // the command runs, so the refresh fires once per activation.
            DocumentServices.Core.Application.DocumentManager.DocumentActivated += DocumentActivatedEventHandler;
        }

        // Event handler for DocumentActivated event.
        public void DocumentActivatedEventHandler(Object senderObj, DocumentServices.DocumentCollectionEventArgs args)
        {
            if (args.Document != null && quantityTakeoffManagerForm != null && !quantityTakeoffManagerForm.IsDisposed)
            {
                quantityTakeoffManagerForm.InitializeAlignmentsComboBox();
            }
        }
    }
}
