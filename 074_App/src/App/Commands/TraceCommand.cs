/*
 * Runs as a host primitive command. RunCommand registers it, and the host then calls Start,
 * DataPoint for each pick, Reset on a reset, and Cleanup at the end. Each located element goes to
 * one ChainController, which returns a shape only once the chain is closed; until then the chain
 * is redrawn as transients. A finished shape is added to the active model, and a new controller
 * takes over so the next pick starts a fresh chain.
 */
using System;
using Bentley.Interop.MicroStationDGN;

namespace App.Commands
{
    /// <summary>
    /// Create Feature Shape by Trace: each data point identifies an element that ChainController adds to the
    /// chain (shown as a transient with a circle at its end); identifying the chain's first element again closes
    /// the chain into a complex shape, stored on the active level with by-level symbology. A reset takes the last
    /// element off the chain.
    /// </summary>
    public class TraceCommand : IPrimitiveCommandEvents
    {
        /// <summary>
        /// Holds the chain in progress between DataPoint and Reset calls; it is replaced after each
        /// stored shape, so nothing carries over from one shape to the next.
        /// </summary>
        private ChainController controller = new ChainController();

        public void RunCommand()
        {
            try
            {
                AddInMain.ComApp.CommandState.StartPrimitive(this, false);
                AddInMain.ComApp.CommandState.CommandName = "Create Feature Shape by Trace";
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
                // If starting fails, the default command is started so the host still has an
                // active command.
                AddInMain.ComApp.CommandState.StartDefaultCommand();
            }
        }

        public void Start()
        {
            AddInMain.ComApp.CommandState.SetDefaultCursor();
            AddInMain.ComApp.ShowCommand("Create Feature Shape by Trace");
            AddInMain.ComApp.ShowPrompt("Identify first element");
        }

        public void Cleanup()
        {
            // Removes the transient chain display when the command ends, so no preview stays
            // drawn.
            controller.ClearTransients();
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            try
            {
                Element element = (Element)AddInMain.ComApp.CommandState.LocateElement(ref Point, View, true);
                // A miss leaves the chain unchanged and only prompts again.
                if (element == null)
                {
                    AddInMain.ComApp.ShowPrompt("Element not found, identify element");
                    return;
                }
                ComplexShapeElement shape = controller.AddToChain(element, Point);
                // Null means the chain is still open, so the longer chain and its end circle are
                // redrawn in the view that was picked in.
                if (shape == null)
                {
                    controller.DrawChain();
                    controller.DrawCircle(View);
                    AddInMain.ComApp.ShowPrompt("Identify next element, or the first element to close");
                    return;
                }
                shape.Level = AddInMain.ComApp.ActiveSettings.Level;
                shape.LineStyle = AddInMain.ComApp.ByLevelLineStyle();
                shape.Color = AddInMain.ComApp.ByLevelColor();
                shape.LineWeight = AddInMain.ComApp.ByLevelLineWeight();
                AddInMain.ComApp.ActiveModelReference.AddElement(shape);
                shape.Rewrite();
                // The old controller clears its own transients before it is dropped; after the
                // replacement they could no longer be reached.
                controller.ClearTransients();
                controller = new ChainController();
                AddInMain.ComApp.ShowPrompt("Identify first element");
            }
            catch (Exception ex)
            {
                // The error is shown, but the command stays active, so the user can pick again.
                Application.ShowException(ex);
            }
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }

        public void Keyin(string Keyin)
        {
        }

        public void Reset()
        {
            try
            {
                // Reset gets no view from the host, so the circle is drawn in the last view the
                // command state recorded.
                controller.RewindChain();
                controller.DrawChain();
                controller.DrawCircle(AddInMain.ComApp.CommandState.LastView());
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }
    }
}
