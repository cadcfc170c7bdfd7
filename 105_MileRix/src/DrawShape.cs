using System;
using System.Collections.Generic;
using ClosedXML.Excel;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MicroStation;
using System.Windows.Forms;
using Path = System.IO.Path;

namespace MileRix
{
    class DrawShape : DgnElementSetTool
    {
        /// <summary>
        /// Each tool instance owns one form. The shape and name checks read the form's current
        /// choice through combinedName().
        /// </summary>
        ShapeSelectionForm form = new ShapeSelectionForm();

        //called as part of the install lifecycle to begin the form and data inputs
        protected override void OnPostInstall()
        {
            form.Show();
            // TopMost keeps the selection form above the drawing window while the cursor moves
            // over the view.
            form.TopMost = true;
            BeginDynamics();
        }
        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            SteelData.pointsToDraw.Clear();
            // Runs on every cursor move. The point list is emptied and rebuilt from the current
            // cursor event, so the preview always matches the cursor and never draws from a stale
            // frame. Nothing is drawn unless the stored selection's Name equals the form's
            // combined name, so a half-changed form selection shows no preview.
            if (SteelData.shapeSelection.Name == form.combinedName())
            {
                SteelData.pointsToDraw = SteelData.CalculateShape(SteelData.shapeSelection, ev);
                // Key 7 with ellDouble set needs two closed outlines: drawAShape gives the first
                // angle from points 0-7, and drawLShapeDouble gives the second from points 8-15.
                // CalculateShape has to have filled at least 16 points for this branch.
                if (SteelData.shapeSelection.Key == 7 && SteelData.ellDouble == true)
                {
                    
                    //drawing Shape for outer
                    ComplexShapeElement ccsDraw = this.drawAShape(ev);
                    // TempDraw with the Dynamics purpose draws into the dynamics views only.
                    // Nothing is written to the model, so the next frame replaces this outline.
                    RedrawElems rd = new RedrawElems();
                    rd.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd.DrawMode = DgnDrawMode.TempDraw;
                    rd.DrawPurpose = DrawPurpose.Dynamics;
                    rd.DoRedraw(ccsDraw);


                    // drawing closing shape outer
                    ComplexShapeElement ccsDraw2 = this.drawLShapeDouble(ev);
                    RedrawElems rd2 = new RedrawElems();
                    rd2.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd2.DrawMode = DgnDrawMode.TempDraw;
                    rd2.DrawPurpose = DrawPurpose.Dynamics;
                    rd2.DoRedraw(ccsDraw2);
                    
                }
                else if (SteelData.shapeSelection.Name.Contains("Pipe"))
                {
                    //inner shape
                    ComplexShapeElement ccsDraw = this.drawPShapeinner(ev);
                    RedrawElems rd = new RedrawElems();
                    rd.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd.DrawMode = DgnDrawMode.TempDraw;
                    rd.DrawPurpose = DrawPurpose.Dynamics;
                    rd.DoRedraw(ccsDraw);

                    //outer shape
                    ComplexShapeElement ccsDraw2 = this.drawPShapeOuter(ev);
                    RedrawElems rd2 = new RedrawElems();
                    rd2.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd2.DrawMode = DgnDrawMode.TempDraw;
                    rd2.DrawPurpose = DrawPurpose.Dynamics;
                    rd2.DoRedraw(ccsDraw2);
                }
                else if(SteelData.shapeSelection.Key == 15)
                {
                    //inner shape
                    ComplexShapeElement ccsDraw = this.drawHSSSShapeInner(ev);
                    RedrawElems rd = new RedrawElems();
                    rd.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd.DrawMode = DgnDrawMode.TempDraw;
                    rd.DrawPurpose = DrawPurpose.Dynamics;
                    rd.DoRedraw(ccsDraw);

                    //outer shape
                    ComplexShapeElement ccsDraw2 = this.drawHSSSShapeOuter(ev);
                    RedrawElems rd2 = new RedrawElems();
                    rd2.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd2.DrawMode = DgnDrawMode.TempDraw;
                    rd2.DrawPurpose = DrawPurpose.Dynamics;
                    rd2.DoRedraw(ccsDraw2);
                }
                else if(SteelData.shapeSelection.Key == 16)
                {
                     //inner shape
                    ComplexShapeElement ccsDraw = this.drawHSSRShapeInner(ev);
                    RedrawElems rd = new RedrawElems();
                    rd.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd.DrawMode = DgnDrawMode.TempDraw;
                    rd.DrawPurpose = DrawPurpose.Dynamics;
                    rd.DoRedraw(ccsDraw);

                    //outer shape
                    ComplexShapeElement ccsDraw2 = this.drawHSSRShapeOuter(ev);
                    RedrawElems rd2 = new RedrawElems();
                    rd2.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd2.DrawMode = DgnDrawMode.TempDraw;
                    rd2.DrawPurpose = DrawPurpose.Dynamics;
                    rd2.DoRedraw(ccsDraw2);
                }
                else
                {
                    ComplexShapeElement ccsDraw = this.drawAShape(ev);
                    RedrawElems rd = new RedrawElems();
                    rd.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                    rd.DrawMode = DgnDrawMode.TempDraw;
                    rd.DrawPurpose = DrawPurpose.Dynamics;
                    rd.DoRedraw(ccsDraw);
                }
            }
        }
        protected override bool OnDataButton( DgnButtonEvent ev)
        {
            // Points are recalculated from the click location before the name check, so what is
            // placed sits exactly at the clicked point rather than at the last preview frame.
            SteelData.pointsToDraw = SteelData.CalculateShape(SteelData.shapeSelection, ev);
            if (SteelData.shapeSelection.Name == form.combinedName())
            {
                //now that we have calculated our shapes, lets create the dynamics section
                if (SteelData.shapeSelection.Key == 12 || SteelData.shapeSelection.Key == 13 || SteelData.shapeSelection.Key == 14)
                {
                    //round pipe drawings
                    DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
                    ComplexShapeElement elmInnerCShape = this.drawPShapeinner(ev);
                    ComplexShapeElement elmOuterCShape = this.drawPShapeOuter(ev);
                    elmInnerCShape.AddToModel();
                    elmOuterCShape.AddToModel();

                }
                else if (SteelData.shapeSelection.Key == 15)
                {
                    DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
                    ComplexShapeElement elmOuterCShape = this.drawHSSSShapeOuter(ev);
                    ComplexShapeElement elmInnerCShape = this.drawHSSSShapeInner(ev);
                    elmOuterCShape.AddToModel();
                    elmInnerCShape.AddToModel();
                }
                else if (SteelData.shapeSelection.Key == 16)
                {
                    DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
                    ComplexShapeElement elmOuterCShape = this.drawHSSRShapeOuter(ev);
                    ComplexShapeElement elmInnerCShape = this.drawHSSRShapeInner(ev);
                    elmOuterCShape.AddToModel();
                    elmInnerCShape.AddToModel();
                }
                else if (SteelData.shapeSelection.Key == 7 && SteelData.ellDouble == true)
                {
                    //drawing Shape for outer
                    DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
                    ComplexShapeElement elmCShape = this.drawLShape(ev);
                    ComplexShapeElement elmCShape2 = this.drawLShapeDouble(ev);
                    elmCShape.AddToModel();
                    elmCShape2.AddToModel();
                }
                else
                {
                    //drawing Shape for outer
                    ComplexShapeElement elmCShape = this.drawAShape(ev);
                    elmCShape.AddToModel();
                }
                // Dynamics are restarted after each placement so the tool stays active and the
                // next click places another copy of the section.
                BeginDynamics();
            }

            // Returning false leaves the tool installed, so the user can keep clicking to place
            // more sections.
            return false; //signifies that event was not handled, no commands are processed
        }

        /// <summary>
        /// Reset is not handled, so it does nothing beyond the base tool's default handling.
        /// </summary>
        protected override bool OnResetButton( DgnButtonEvent ev)
        {

            return false;
        }
        protected override void OnRestartTool()
        {
            // A restart installs a fresh DrawShape. Each instance builds its own ShapeSelectionForm in its
            // field initializer and shows it in OnPostInstall.
            InstallNewInstance();
        }

        public static void InstallNewInstance()
        {
            DrawShape tool = new DrawShape();
            tool.InstallTool();
        }
        /// <summary>
        /// This tool only creates new elements. Returning Error means no existing element is ever
        /// modified through it.
        /// </summary>
        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Error;
        }

        /// <summary>
        /// These statics are set once, on first use of the type, from whatever model is active at
        /// that moment. Later methods fetch the active model again themselves.
        /// </summary>
        private static DgnModel activeModel = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
        private static ModelInfo modInfo = activeModel.GetModelInfo();
        /// <summary>
        /// UorPerMaster converts master units to internal units. For example, at 10000 units per
        /// master, a 2.5 master-unit dimension is 25000 internal units.
        /// </summary>
        private static double units = modInfo.UorPerMaster;
        public static List<DPoint3d> points = new List<DPoint3d>();

        //drawing methods
        //generic shape command for all shapes - references back to a switch for calculation points and then give that back to the method below
        private ComplexShapeElement drawAShape( DgnButtonEvent ev)
        {
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            ComplexShapeElement complexShapeElm = new ComplexShapeElement(activeModelRef, null);
            // The switch compares the key as a string, so a case label must match the integer's
            // ToString form exactly, such as "10" and not "010".
            switch (SteelData.shapeSelection.Key.ToString())
            {
                case "1":
                case "3":
                case "4":
                    complexShapeElm = drawMShape(ev);
                    break;
                case "2":
                    complexShapeElm = drawSShape(ev);
                    break;
                case "5":
                case "6":
                    complexShapeElm = drawCShape(ev);
                    break;
                case "7":
                    complexShapeElm = drawLShape(ev);
                    break;
                case "8":
                case "9":
                    complexShapeElm = drawTShape(ev);
                    break;
                case "10":
                    complexShapeElm = drawSTShape(ev);
                    break;
            }
            return complexShapeElm;
        }

        //helper function for C shapes
        private List<DPoint3d> GetFilletEndPointsFrom2Rays(DPoint3d ray1StartPoint, DPoint3d ray1EndPoint, DPoint3d ray2StartPoint, DPoint3d ray2EndPoint, double filletRadius)
        {
            // Find a fillet curve that is tangent to the 2 rays.
            List<DPoint3d> retPts = new List<DPoint3d>();
            // Each ray starts at its segment's end point and points back toward the start point.
            // The fillet is solved on that orientation, so swapping the point order changes which
            // side the fillet lands on.
            DRay3d ray1 = new DRay3d(ray1EndPoint, ray1StartPoint);
            DRay3d ray2 = new DRay3d(ray2EndPoint, ray2StartPoint);
            DEllipse3d result;
            if (DEllipse3d.TryCircularFilletBetweenRays(ray2, ray1, filletRadius, out result))
            {
                DPoint3d centerPt = result.Center;
                // Taking X from ray1StartPoint instead of the centre assumes that segment is
                // vertical, so its tangent point is level with the centre. Example: with a centre
                // at (3, 5), a radius of 1 and ray1StartPoint.X = 2, the points are (2, 5) and (3,
                // 4).
                retPts.Add(new DPoint3d(ray1StartPoint.X, centerPt.Y));
                retPts.Add(new DPoint3d(centerPt.X, centerPt.Y - filletRadius));
            }
            return retPts;
        }

        //selecting which shape method to use and drawing
        private ComplexShapeElement drawSTShape(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing segment for line 2
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line 3
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);

            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = 80;
            // The centre takes its X from the second point and its Y from the first, so both
            // points sit at the ends of the arc.
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            // The second angle is the sweep. Here the arc starts at 0 degrees and runs 80 degrees
            // counterclockwise.
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //drawing segment for line 4
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,

            //drawing segment for line 5
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            endLinePoints.Add(SteelData.pointsToDraw[5]);

            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 260;
            ellipseEnd = new Angle();
            // A negative sweep runs clockwise. From 260 degrees, -70 ends at 190 degrees.
            ellipseEnd.Degrees = -70;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arcElm2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arcElm2); //added to te complex shape,

            // drawing segment for arc2
            //points for start and end were already created
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            LineStringElement lineElement5 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement5); //added to te complex shape,

            //drawing segment for line 7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);

            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -70;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            //drawing segment for line 8
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            LineStringElement lineElement7 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement7); //added to te complex shape,

            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            // The arc runs from points 8 to 9 with the same X-gap radius rule. The centre takes
            // its X from point 8 and its Y from point 9.
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 100;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 80;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,

            // drawing segment for arc2
            //points for start and end were already created
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            LineStringElement lineElement8 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement8); //added to te complex shape,

            return cseElm;
        }

        /// <summary>
        /// Builds the channel outline for keys 5 and 6. In this method pointsToDraw[9].X and
        /// pointsToDraw[10].X are radii, not coordinates: [9] is used for the web-to-flange fillets
        /// and [10] for the toe fillets.
        /// </summary>
        private ComplexShapeElement drawCShape(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            System.Collections.Generic.List<DPoint3d> interPoint = new System.Collections.Generic.List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing segment for line 2.1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line 2.2 using a tangent line method
            List<DPoint3d> pointList = new List<DPoint3d>();
            // The fillet at the corner at point 3 comes from the segments 2-3 and 3-4.
            // pointList[0] and [1] are indexed right after, so these points must allow a fillet of
            // radius pointsToDraw[9].X.
            pointList = GetFilletEndPointsFrom2Rays(SteelData.pointsToDraw[2], SteelData.pointsToDraw[3], SteelData.pointsToDraw[3], SteelData.pointsToDraw[4], SteelData.pointsToDraw[9].X);

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            // The straight edge stops at the first tangent point so that the arc that follows
            // starts exactly where this line ends.
            endLinePoints.Add(pointList[0]);
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,


            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            endLinePoints.Clear();
            endLinePoints.Add(pointList[0]);
            endLinePoints.Add(pointList[1]);
            double ellipseRadius = SteelData.pointsToDraw[9].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -80;
            // The centre is built from the tangent points rather than from result.Center. Example:
            // tangent points (2, 5) and (3, 4) give the centre (3, 5).
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            pointList.Clear();
            // This ray runs from point 5 back toward the end of the previous arc. The next fillet
            // is tangent to that edge and to the edge from 6 to 5.
            DRay3d ray1 = new DRay3d(SteelData.pointsToDraw[5], endLinePoints[1]);
            DRay3d ray2 = new DRay3d(SteelData.pointsToDraw[6], SteelData.pointsToDraw[5]);
            ellipseRadius = SteelData.pointsToDraw[10].X;
            DEllipse3d result;
            if (DEllipse3d.TryCircularFilletBetweenRays(ray2, ray1, ellipseRadius, out result))
            {
                DPoint3d centerPt = result.Center;
                // The tangent points for this corner lie radius above the centre and radius to its
                // left. The directions differ from the helper's because the corner opens the other
                // way.
                pointList.Add(new DPoint3d(centerPt.X, centerPt.Y + ellipseRadius));
                pointList.Add(new DPoint3d(centerPt.X - ellipseRadius, centerPt.Y));
            }

            // pointList[0] and [1] are read without a count check, so this step needs the fillet
            // attempt above to have succeeded.
            endLinePoints.Clear();
            endLinePoints.Add(pointList[0]);
            endLinePoints.Add(pointList[1]);
            ellipseRadius = SteelData.pointsToDraw[10].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 105;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 75;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,
                                               //arc closing element

            List<DPoint3d> toeFilletPoints = new List<DPoint3d>();
            // The toe fillet at point 6 starts from the second tangent point of the previous
            // fillet, so the two fillets join without a gap.
            ray1 = new DRay3d(SteelData.pointsToDraw[6], pointList[1]);
            ray2 = new DRay3d(SteelData.pointsToDraw[7], SteelData.pointsToDraw[6]);
            ellipseRadius = SteelData.pointsToDraw[10].X;
            if (DEllipse3d.TryCircularFilletBetweenRays(ray2, ray1, ellipseRadius, out result))
            {
                DPoint3d centerPt = result.Center;
                toeFilletPoints.Add(new DPoint3d(centerPt.X - ellipseRadius, centerPt.Y));
                toeFilletPoints.Add(new DPoint3d(centerPt.X, centerPt.Y - ellipseRadius));
            }

            //line between the two flange fillets
            endLinePoints.Clear();
            // The straight flange edge between the two toe-side fillets runs from the end of one
            // fillet to the start of the next.
            endLinePoints.Add(pointList[1]);
            endLinePoints.Add(toeFilletPoints[0]);
            LineStringElement lineElement7 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement7); //added to te complex shape,

            endLinePoints.Clear();
            endLinePoints.Add(toeFilletPoints[0]);
            endLinePoints.Add(toeFilletPoints[1]);
            ellipseRadius = SteelData.pointsToDraw[10].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = -180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 75;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,
                                               //arc closing element

            List<DPoint3d> webFilletPoints = new List<DPoint3d>();
            // The last fillet returns to the web using radius [9].X again, so the inner corners at
            // both flanges use the same radius.
            ray1 = new DRay3d(SteelData.pointsToDraw[7], toeFilletPoints[1]);
            ray2 = new DRay3d(SteelData.pointsToDraw[8], SteelData.pointsToDraw[7]);
            ellipseRadius = SteelData.pointsToDraw[9].X;
            if (DEllipse3d.TryCircularFilletBetweenRays(ray2, ray1, ellipseRadius, out result))
            {
                DPoint3d centerPt = result.Center;
                webFilletPoints.Add(new DPoint3d(centerPt.X, centerPt.Y + ellipseRadius));
                webFilletPoints.Add(new DPoint3d(centerPt.X + ellipseRadius, centerPt.Y));
            }

            endLinePoints.Clear();
            endLinePoints.Add(webFilletPoints[0]);
            endLinePoints.Add(webFilletPoints[1]);
            ellipseRadius = SteelData.pointsToDraw[9].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 85;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -75;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,
                                               //arc closing element

            // drawing segment for arc2
            //points for start and end were already created
            endLinePoints.Clear();
            endLinePoints.Add(webFilletPoints[1]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            LineStringElement lineElement8 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement8); //added to te complex shape,

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            // The closing edge back to point 0 keeps the complex shape closed.
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            LineStringElement lineElement9 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement9); //added to te complex shape,


            return cseElm;
        }

        /// <summary>
        /// Builds a single angle outline from points 0-7. This is also the first of the two shapes
        /// for a double angle.
        /// </summary>
        private ComplexShapeElement drawLShape(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            // The radius is end X minus start X. Here the second point lies to the right, which is
            // the reverse of the order used in the other shapes.
            double ellipseRadius = endLinePoints[1].X - endLinePoints[0].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            // The centre is directly below point 1 by one radius, so point 1 is the top of a
            // circle and the 90 degree start begins there.
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[0].Y - ellipseRadius)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //drawing segment for line3
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,


            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            ellipseRadius = endLinePoints[1].X - endLinePoints[0].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 90;
            // The centre takes its X from point 4 and its Y from point 3. The arc starts at 180
            // degrees and sweeps 90 degrees.
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,

            //drawing segment for line5
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,


            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            ellipseRadius = endLinePoints[1].X - endLinePoints[0].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            // The centre is one radius left of point 6, level with it, so the arc ends at point 6.
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X - ellipseRadius, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            //drawing segment for line7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            LineStringElement lineElement5 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement5); //added to te complex shape,

            return cseElm;
        }

        /// <summary>
        /// Builds the second angle of a double angle from points 8-15. The arc radii use start X
        /// minus end X, the mirror of drawLShape, so this outline is drawn the other way around.
        /// </summary>
        private ComplexShapeElement drawLShapeDouble(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,
            //drawing segment for line 3
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = 90;
            // The centre takes its X from point 9 and its Y from point 10. The arc starts at 90
            // degrees and sweeps 90 degrees counterclockwise to 180 degrees.
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //drawing segment for line3
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,



            //drawing segment for line5
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,

            //drawing segment for line5
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            endLinePoints.Add(SteelData.pointsToDraw[13]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[13]);
            endLinePoints.Add(SteelData.pointsToDraw[14]);
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            // A start of -270 degrees is the same direction as 90 degrees, so this arc covers 90
            // to 180 degrees.
            ellipseStart.Degrees = -270;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            //drawing segment for line7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[14]);
            endLinePoints.Add(SteelData.pointsToDraw[15]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,


            return cseElm;
        }
        /// <summary>
        /// Builds the outline for keys 1, 3 and 4 from points 0-12 with straight edges only. The
        /// last edge returns to point 0.
        /// </summary>
        private ComplexShapeElement drawMShape(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing segment for line2
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line3
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,

            //drawing segment for line5
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            LineStringElement lineElement5 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement5); //added to te complex shape,

            //drawing segment for line6
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            LineStringElement lineElement6 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement6); //added to te complex shape,

            //drawing segment for line7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            LineStringElement lineElement7 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement7); //added to te complex shape,

            //drawing segment for line8
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            LineStringElement lineElement8 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement8); //added to te complex shape,


            //drawing segment for line9
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            LineStringElement lineElement9 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement9); //added to te complex shape,

            //drawing segment for line10
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            LineStringElement lineElement10 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement10); //added to te complex shape,

            //drawing segment for line11
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            LineStringElement lineElement11 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement11); //added to te complex shape,

            //drawing segment for line12
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            LineStringElement lineElement12 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement12); //added to te complex shape,

            //drawing segment for line13 - closing line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            LineStringElement lineElement13 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement13); //added to te complex shape,

            return cseElm;
        }

        /// <summary>
        /// Builds the pipe's inner circle from four quarter arcs on points 5-9. All four quarters
        /// share the centre and radius set from points 5 and 6.
        /// </summary>
        private ComplexShapeElement drawPShapeinner(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 6 - yes, im starting at 6
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 270;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //segment 7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,


            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,


            return cseElm;
        }
        /// <summary>
        /// Builds the pipe's outer circle in the same way from points 0-4. Its radius comes from
        /// points 0 and 1, so it is independent of the inner circle's radius.
        /// </summary>
        private ComplexShapeElement drawPShapeOuter(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 270;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //segment 7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,


            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,

            return cseElm;
        }
        /// <summary>
        /// Builds the inner circle for key 16 from points 5-9 using the same four-quarter scheme as
        /// the pipe.
        /// </summary>
        private ComplexShapeElement drawHSSRShapeInner(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 6 - yes, im starting at 6
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 270;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //segment 7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,


            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,

            return cseElm;
        }
        /// <summary>
        /// Builds the outer circle for key 16 from points 0-4.
        /// </summary>
        private ComplexShapeElement drawHSSRShapeOuter(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 270;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //segment 7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,


            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,

            return cseElm;
        }

        /// <summary>
        /// Builds the inner outline for key 15 from points 10-19: four straight sides joined by
        /// four corner arcs. Each corner's radius is the X gap between its end points.
        /// </summary>
        private ComplexShapeElement drawHSSSShapeInner(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing segment for line 1
            endLinePoints.Clear();

            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 270;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            endLinePoints.Add(SteelData.pointsToDraw[13]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[13]);
            endLinePoints.Add(SteelData.pointsToDraw[14]);
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[14]);
            endLinePoints.Add(SteelData.pointsToDraw[15]);
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[15]);
            endLinePoints.Add(SteelData.pointsToDraw[16]);
            // At this corner the later point lies to the right, so the radius is taken as end X
            // minus start X to keep it positive.
            ellipseRadius = endLinePoints[1].X - endLinePoints[0].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[16]);
            endLinePoints.Add(SteelData.pointsToDraw[17]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,
            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[17]);
            endLinePoints.Add(SteelData.pointsToDraw[18]);
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,

            //drawing segment for line6
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[18]);
            endLinePoints.Add(SteelData.pointsToDraw[19]);
            LineStringElement lineElement5 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement5); //added to te complex shape,

            return cseElm;
        }
        /// <summary>
        /// Builds the outer outline for key 15 from points 0-9, matching the inner outline's
        /// pattern of lines and corner arcs.
        /// </summary>
        private ComplexShapeElement drawHSSSShapeOuter(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing arc/radius - this allows for the nice curves. Gets a radius, start, and end point
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 270;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 180;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            ellipseRadius = endLinePoints[1].X - endLinePoints[0].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc3 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc3); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = -90;
            cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc4 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc4); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            LineStringElement lineElement5 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement5); //added to te complex shape,

            return cseElm;
        }

        /// <summary>
        /// Builds the outline for key 2 from points 0-13 using straight edges.
        /// </summary>
        private ComplexShapeElement drawSShape(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing segment for line2
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line3
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,

            //drawing segment for line5
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            LineStringElement lineElement5 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement5); //added to te complex shape,

            //drawing segment for line6
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            LineStringElement lineElement6 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement6); //added to te complex shape,

            //drawing segment for line7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            LineStringElement lineElement7 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement7); //added to te complex shape,

            //drawing segment for line8
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            LineStringElement lineElement8 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement8); //added to te complex shape,


            //drawing segment for line9
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            LineStringElement lineElement9 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement9); //added to te complex shape,

            //drawing segment for line10
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            LineStringElement lineElement10 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement10); //added to te complex shape,

            //drawing segment for line11
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            LineStringElement lineElement11 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement11); //added to te complex shape,

            //drawing segment for line12
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            LineStringElement lineElement12 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement12); //added to te complex shape,

            //drawing segment for line13
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[12]);
            endLinePoints.Add(SteelData.pointsToDraw[13]);
            LineStringElement lineElement13 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement13); //added to te complex shape,

            return cseElm;
        }
        /// <summary>
        /// Builds the outline for keys 8 and 9 from points 0-11. The straight edges include two
        /// arcs, one at point 2-3 and one at point 8-9.
        /// </summary>
        private ComplexShapeElement drawTShape(DgnButtonEvent ev)
        {
            //set active model scope and create new lists for use
            DgnModel activeModelRef = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            List<DPoint3d> endLinePoints = new List<DPoint3d>();
            ComplexShapeElement cseElm = new ComplexShapeElement(activeModelRef, null);

            //drawing segment for line 1
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[0]);
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            LineStringElement lineElement1 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement1); //added to te complex shape,

            //drawing segment for line2
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[1]);
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            LineStringElement lineElement2 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement2); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[2]);
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            // The radius is the X gap from point 2 down to point 3. The centre is at point 3's X
            // and point 2's Y, with a 90 degree sweep from 0 degrees.
            double ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            Angle ellipseStart = new Angle();
            ellipseStart.Degrees = 0;
            Angle ellipseEnd = new Angle();
            ellipseEnd.Degrees = 90;
            DPlacementZX cp = new DPlacementZX(new DPoint3d(endLinePoints[1].X, endLinePoints[0].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            DEllipse3d ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc); //added to te complex shape,


            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[3]);
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            //drawing segment for line3
            LineStringElement lineElement3 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement3); //added to te complex shape,

            //drawing segment for line
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[4]);
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            LineStringElement lineElement4 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement4); //added to te complex shape,

            //drawing segment for line5
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[5]);
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            LineStringElement lineElement5 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement5); //added to te complex shape,

            //drawing segment for line6
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[6]);
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            LineStringElement lineElement6 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement6); //added to te complex shape,

            //drawing segment for line7
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[7]);
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            LineStringElement lineElement7 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement7); //added to te complex shape,

            //drawing segment for line8
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[8]);
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            ellipseRadius = endLinePoints[0].X - endLinePoints[1].X;
            ellipseStart = new Angle();
            ellipseStart.Degrees = 90;
            ellipseEnd = new Angle();
            ellipseEnd.Degrees = 90;
            // The centre is at point 8's X and point 9's Y. The arc starts at 90 degrees and
            // sweeps 90 degrees counterclockwise to 180 degrees.
            cp = new DPlacementZX(new DPoint3d(endLinePoints[0].X, endLinePoints[1].Y)); //calculates the center point so its always symmetrical to base point and Half Width
            ellipse = new DEllipse3d(cp, ellipseRadius, ellipseRadius, ellipseStart, ellipseEnd);
            ArcElement arc2 = new ArcElement(activeModelRef, null, ellipse);
            cseElm.AddComponentElement(arc2); //added to te complex shape,

            //drawing segment for line9
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[9]);
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            LineStringElement lineElement8 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement8); //added to te complex shape,

            //drawing segment for line10
            endLinePoints.Clear();
            endLinePoints.Add(SteelData.pointsToDraw[10]);
            endLinePoints.Add(SteelData.pointsToDraw[11]);
            LineStringElement lineElement11 = new LineStringElement(activeModelRef, null, endLinePoints.ToArray());
            cseElm.AddComponentElement(lineElement11); //added to te complex shape,

            return cseElm;
        }

    }

}
