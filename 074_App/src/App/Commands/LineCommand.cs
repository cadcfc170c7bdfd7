/*
 * Places a line string from data points, drawing the segment to the cursor as the user moves it.
 * Start clears the vertex list, DataPoint adds vertices, and Dynamics redraws the line with the
 * cursor appended until Reset finishes it. DrawLineString both draws the rubber band and, in
 * normal mode, adds the finished line to the active model. The transient container m_tec keeps the
 * segments entered so far visible between dynamics frames.
 */
using Bentley.Interop.MicroStationDGN;
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.Commands
{
    public class LineCommand : IPrimitiveCommandEvents
    {
        private ToolSettings.LineCommand toolSettings = null;
        /// <summary>
        /// Vertices entered so far; Start creates a fresh list each time the primitive begins.
        /// </summary>
        private List<Point3d> m_vertices;
        /// <summary>
        /// Last element built by DrawLineString, reused by DataPoint for the transient.
        /// </summary>
        private LineElement line;
        private TransientElementContainer m_tec;

        public void RunCommand()
        {
            try
            {
                AddInMain.ComApp.CommandState.StartPrimitive(this, false);
                AddInMain.ComApp.CommandState.CommandName = "Place Feature Line";

                toolSettings = new ToolSettings.LineCommand(this);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
                AddInMain.ComApp.CommandState.StartDefaultCommand();
            }
        }

        public void Start()
        {
            m_vertices = new List<Point3d>();

            AddInMain.ComApp.CommandState.EnableAccuSnap();
            AddInMain.ComApp.CommandState.SetDefaultCursor();
            AddInMain.ComApp.ShowCommand("Place Feature Line");
            AddInMain.ComApp.ShowPrompt("Enter first vertex");
        }

        public void Cleanup()
        {
            if (m_tec != null)
                m_tec.Reset();

            m_tec = null;

            toolSettings.DetachFromMicroStation();

            AddInMain.ComApp.CommandState.StartDefaultCommand();
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            m_vertices.Add(Point);

            AddInMain.ComApp.ShowPrompt("Enter next vertex or reset to complete");

            // From the second vertex on, the transient is rebuilt from line, the element last
            // drawn in Dynamics: the earlier vertices plus the last cursor position.
            if (m_vertices.Count() >= 2)
            {
                if (m_tec != null)
                    m_tec.Reset();

                m_tec = CreateTransient(line, MsdDrawingMode.msdDrawingModeNormal);
            }

            // Dynamics start once there is a first vertex to draw from.
            if (m_vertices.Count() == 1)
                AddInMain.ComApp.CommandState.StartDynamics();
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            if (m_vertices.Count() > 0)
                DrawLineString(Point, DrawMode);
        }

        public void Keyin(string Keyin)
        {
        }

        public void Reset()
        {
            // No vertices: leave the tool. One vertex: restart the primitive, which discards it
            // through Start. More than one: place the line and start over.
            if (m_vertices.Count() == 0)
            {
                AddInMain.ComApp.CommandState.StartDefaultCommand();
            }
            else if (m_vertices.Count() == 1)
            {
                AddInMain.ComApp.CommandState.StartPrimitive(this, false);
            }
            else if (m_vertices.Count() > 1)
            {
                // In normal mode the point argument is not appended, so m_vertices[0] is only
                // filler and the placed line uses exactly the entered vertices.
                DrawLineString(m_vertices[0], MsdDrawingMode.msdDrawingModeNormal);
                RunCommand();
            }
        }

        private void DrawLineString(Point3d Point, MsdDrawingMode DrawMode)
        {
            if (m_vertices.Count() == 0)
                return;

            var l = new List<Point3d>();

            foreach (var p in m_vertices)
                l.Add(p);

            // Outside normal mode the cursor point is added as a trailing vertex; for example,
            // vertices A and B with the cursor at C draw A-B-C.
            if (DrawMode != MsdDrawingMode.msdDrawingModeNormal)
                l.Add(Point);

            var points = l.ToArray();
            line = AddInMain.ComApp.CreateLineElement1(null, ref points);

            line.Level = AddInMain.ComApp.ActiveSettings.Level;

            SetElementToByLevel(ref line);

            line.Redraw(DrawMode);

            // Only normal mode adds the line to the model; other modes just redraw it.
            if (DrawMode != MsdDrawingMode.msdDrawingModeNormal)
                return;

            AddInMain.ComApp.ActiveModelReference.AddElement(line);
            line.Rewrite();
        }

        private TransientElementContainer CreateTransient(Element elem, MsdDrawingMode DrawMode)
        {
            // Snappable, plotted overlay transient, so the entered segments can be snapped to
            // while the line is still being placed.
            MsdTransientFlags flags = MsdTransientFlags.msdTransientFlagsSnappable | MsdTransientFlags.msdTransientFlagsIncludeInPlot | MsdTransientFlags.msdTransientFlagsOverlay;
            return AddInMain.ComApp.CreateTransientElementContainer1(elem, flags, MsdViewMask.msdViewAll, DrawMode);
        }

        /// <summary>
        /// Sets line style, color and weight to ByLevel, so they follow the level assigned
        /// beforehand.
        /// </summary>
        private void SetElementToByLevel(ref LineElement e)
        {
            e.LineStyle = AddInMain.ComApp.ByLevelLineStyle();
            e.Color = AddInMain.ComApp.ByLevelColor();
            e.LineWeight = AddInMain.ComApp.ByLevelLineWeight();
        }
    }
}
