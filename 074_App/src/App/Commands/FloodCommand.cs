/*
 * Turns one data point inside a closed area into a boundary shape built by flood from the graphics
 * visible in that view, then places it on a second data point. DataPoint drives a two-step cycle
 * counted by ptcount: the first point previews the shape as a highlighted transient, and the
 * second point rebuilds the shape at the stored first point and writes it. DrawFloodedShape
 * gathers candidate elements with BuildListEltEnum and hands them to BuildShape, whose drawing
 * mode decides between preview and placement. EndCommand, reached from Cleanup, Reset or the
 * second point, clears the preview and restarts the command through RunCommand.
 */
using Bentley.Interop.MicroStationDGN;
using System;
using System.Collections.Generic;

namespace App.Commands
{
    public partial class FloodCommand : IPrimitiveCommandEvents
    {
        private ToolSettings.FloodCommand toolSettings = null;
        private TransientElementContainer m_tec;

        /// <summary>
        /// First data point; the placed shape is rebuilt from this point, not from the confirming
        /// point.
        /// </summary>
        private Point3d m_p1 { get; set; }
        /// <summary>
        /// 0 while waiting for the inside point, 1 while waiting for accept or reject.
        /// </summary>
        private int ptcount { get; set; }
        /// <summary>
        /// View origin and extents captured by SaveOriginalView on the first data point.
        /// </summary>
        private Point3d m_origin { get; set; }
        private Point3d m_extents { get; set; }
        private View m_originalView { get; set; }

        public void RunCommand()
        {
            try
            {
                AddInMain.ComApp.CommandState.StartPrimitive(this, false);
                AddInMain.ComApp.CommandState.CommandName = "Create Feature Shape by Flood";

                // The settings object receives this command instance, so it is created after the
                // primitive has started.
                toolSettings = new ToolSettings.FloodCommand(this);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
                AddInMain.ComApp.CommandState.StartDefaultCommand();
            }
        }

        public void Start()
        {
            ptcount = 0;
            AddInMain.ComApp.CommandState.SetDefaultCursor();
            AddInMain.ComApp.ShowCommand("Create Feature Shape by Flood");
            AddInMain.ComApp.ShowPrompt("Enter data point inside area");
        }

        public void Cleanup()
        {
            EndCommand();
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            // First point: preview only. Saving the view comes before DrawFloodedShape, because
            // the preview branch of BuildShape calls ZoomToShape.
            if (ptcount == 0)
            {
                m_p1 = Point;
                AddInMain.ComApp.ShowPrompt("Accept/Reject");
                SaveOriginalView(View);
                DrawFloodedShape(Point, View, MsdDrawingMode.msdDrawingModeHilite);
                m_originalView = View;
                ptcount = 1;
            }
            else
            {
                // Any later point accepts; its location is ignored and the shape is flooded again
                // from m_p1 in the view of this call.
                Active.InfoMessage("Draw Flood and restart.");
                DrawFloodedShape(m_p1, View, MsdDrawingMode.msdDrawingModeNormal);

                EndCommand();
            }
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            // No dynamics
        }

        public void Keyin(string Keyin)
        {
        }

        private void EndCommand()
        {
            // Stores the tolerance text typed in the settings as the default for the next run.
            toolSettings.DefaultGapTolerance = toolSettings.txtTolerance.Text;
            RecallOriginalView();
            // Clears the preview transient so it does not stay on screen after the command
            // restarts.
            if (m_tec != null)
                m_tec.Reset();
            m_tec = null;
            // Restarts the same command rather than the default one, so the tool stays active for
            // another shape.
            RunCommand();
        }

        public void Reset()
        {
            EndCommand();
        }

        private void DrawFloodedShape(Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            List<Element> elts = new List<Element>();
            double tol = toolSettings.GapTolerance;

            try
            {
                elts = BuildListEltEnum(elts, View);

                // On failure the primitive is started again so the user can pick another inside
                // point.
                if (!BuildShape(elts, Point, View, DrawMode))
                {
                    Application.ShowMessage("Unable to create flood shape.");
                    AddInMain.ComApp.ShowPrompt("Enter data point inside area");
                    AddInMain.ComApp.CommandState.StartPrimitive(this, false);
                }
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        /// <summary>
        /// Appends to the list it is given every graphical element of the active model whose level
        /// is set and displayed in the given view, then returns that same list.
        /// </summary>
        private List<Element> BuildListEltEnum(List<Element> elts, View View)
        {
            Element elem;
            ElementScanCriteria esc = new ElementScanCriteria();
            esc.ExcludeNonGraphical();
            ElementEnumerator ee = AddInMain.ComApp.ActiveModelReference.Scan(esc);

            ee.Reset();
            while (ee.MoveNext())
            {
                elem = (Element)ee.Current;

                if (elem.Level != null && elem.Level.get_IsDisplayedInView(View))
                    elts.Add(elem);
            }

            return elts;
        }

        private bool BuildShape(List<Element> elts, Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            try
            {
                var arrElts = elts.ToArray();
                var chelts = new List<ChainableElement>();

                double gapTol = toolSettings.GapTolerance;

                // Floods from Point over the candidate elements, bridging gaps up to gapTol, and
                // returns an unfilled boundary or null when none is found.
                Element elem = AddInMain.ComApp.GetFloodBoundary(ref arrElts, null, ref Point, View, false, gapTol, MsdFillMode.msdFillModeNotFilled);

                if (elem != null)
                {
                    elem.Redraw(DrawMode);

                    // Highlight mode previews: zoom to the shape, draw it with color 5 and weight
                    // 4, and hold it in m_tec. Normal mode places it on the active level with
                    // ByLevel symbology.
                    if (DrawMode != MsdDrawingMode.msdDrawingModeNormal)
                    {
                        ZoomToShape(elem, View);
                        elem.Color = 5;
                        elem.LineWeight = 4;
                        elem.Level = AddInMain.ComApp.ActiveSettings.Level;
                        m_tec = CreateTransient(elem);
                    }
                    else
                    {
                        elem.Level = AddInMain.ComApp.ActiveSettings.Level;
                        elem.LineStyle = AddInMain.ComApp.ByLevelLineStyle();
                        elem.Color = AddInMain.ComApp.ByLevelColor();
                        elem.LineWeight = AddInMain.ComApp.ByLevelLineWeight();
                        AddInMain.ComApp.ActiveModelReference.AddElement(elem);
                        elem.Rewrite();
                    }

                    return true;
                }
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }

            // Reached when no boundary is found or an exception was already reported.
            return false;
        }

        private TransientElementContainer CreateTransient(Element elem)
        {
            MsdTransientFlags flags = MsdTransientFlags.msdTransientFlagsOverlay;
            // Overlay transient shown in every view in highlight mode; EndCommand resets it.
            return AddInMain.ComApp.CreateTransientElementContainer1(elem, flags, MsdViewMask.msdViewAll, MsdDrawingMode.msdDrawingModeHilite);
        }

        private void SaveOriginalView(View vw)
        {
            m_origin = vw.Origin;
            m_extents = vw.Extents;
        }
    }
}
