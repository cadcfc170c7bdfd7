/*
 * Interactive COM primitive command that draws a conduit as one multi-vertex line element on the
 * level named by the current conduit pay item. The first data point starts dynamics and creates a
 * one-vertex element, and later points append vertices. Dynamics redraws on each cursor move, and
 * Reset adds the element to the model and restarts the command for the next conduit. A Reset with
 * nothing started ends the command.
 */
using Bentley.Interop;
using Bentley.Interop.MicroStationDGN;

namespace DalvoLor
{
    public class DrawConduit : IPrimitiveCommandEvents
    {
        private LineElement complexline { get; set; }
        /// <summary>
        /// Uses the layer of Program.conduit's pay item, or the level named "Default" when no
        /// conduit is set.
        /// </summary>
        private string conduitlevel
        {
            get
            {
                if (Program.conduit != null)
                    return Program.conduit.ConduitPayItem.attributes.Layer;
                else
                    return "Default";
            }
        }

        public void Keyin(string Keyin)
        {
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            if (complexline == null)
            {
                Program.microstation.CommandState.StartDynamics();
                
                var points = new Point3d[] { Point };
                complexline = Program.microstation.CreateLineElement1(null, ref points);
                complexline.Level = Levels.LevelFromName(conduitlevel);
                Program.microstation.ShowPrompt("Next Point");          
            }
            else
            {
                // Inserting at index VerticesCount places the point after the current last vertex.
                complexline.InsertVertex(complexline.VerticesCount, ref Point);
                Program.microstation.ShowPrompt("Next Point | Reset to End");
            }
        }

        public void Reset()
        {
            if (complexline != null)
            {
                // The last vertex is passed only so the one-vertex branch of DrawConduitLines has
                // an end point. With one vertex this gives a zero-length segment that is drawn but
                // never added, so a Reset after a single point adds nothing.
                var p = complexline.get_Vertex(complexline.VerticesCount - 1);
                DrawConduitLines(ref p, MsdDrawingMode.Normal);
                complexline = null;
                // Clearing complexline before restarting makes the next data point begin a new
                // element.
                Program.microstation.CommandState.StartPrimitive(this, false);
            }

            else
                Program.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            DrawConduitLines(ref Point, DrawMode);
        }

        public void Start()
        {
            Program.microstation.ActiveSettings.SnapLockEnabled = true;
            Program.microstation.ShowCommand("Draw Conduit");
            Program.microstation.ShowPrompt("First Point");
        }

        private void DrawConduitLines(ref Point3d Point, MsdDrawingMode DrawMode)
        {
            // With a single vertex, a temporary segment from that vertex to the cursor is drawn
            // and not added. Otherwise only the committed vertices are redrawn, and Normal mode
            // also writes the element to the model.
            if (complexline.VerticesCount == 1)
            {
                var startpoint = complexline.get_Vertex(0);
                var line = Program.microstation.CreateLineElement2(null, ref startpoint, ref Point);
                line.Level = Levels.LevelFromName(conduitlevel);
                line.Redraw(DrawMode);
            }
            else
            {
                complexline.Redraw(DrawMode);

                if (DrawMode == MsdDrawingMode.Normal)
                {
                    Program.microstation.ActiveModelReference.AddElement(complexline);
                    complexline.Rewrite();
                }
            }
        }

        private LineElement AddConduitLineToDrawing(LineElement line, MsdDrawingMode DrawMode)
        {
            line.Redraw(DrawMode);

            if (DrawMode == MsdDrawingMode.Normal)
            {
                Program.microstation.ActiveModelReference.AddElement(line);
                line.Rewrite();
            }
            return line;
        }

    }

}
