/*
 * A MicroStation primitive command, started after a stripe is located, that places a text label
 * with a note leader. Start reads the pay item from the element that LocateLabelStripeCOM stored.
 * It looks up the pavement marking and builds an uppercase label from the width and color, plus
 * skip lengths and raised marker information for skip items, then starts dynamics. Dynamics and
 * DataPoint both call DrawStripeLabel, which draws a leader from the stored point on the stripe to
 * the cursor and sets the text beside the cursor. Only a DataPoint adds these elements to the
 * model. DataPoint then passes the placed text and the cursor point to PlaceLeaderCOM, while Reset
 * goes back to picking a stripe.
 */
using System.Linq;
using System.Windows.Input;
using Bentley.Interop.MicroStationDGN;
using PavementMarkingTool.Drawing;

namespace PavementMarkingTool
{
    public class PlaceLabelStripeCOM : IPrimitiveCommandEvents
    {
        #region Constructor

        private int clickcount { get; set; }
        /// <summary>
        /// A fresh graphic group number taken in Start, so the text and the note placed by this
        /// command share one group.
        /// </summary>
        private int graphicGroup { get; set; }
        private string label { get; set; }
        private PavementMarking pm { get; set; }
        private TextElement TextElement { get; set; }

        /// <summary>
        /// Static, and reloaded from user settings on each Start; DrawStripeLabel places the label
        /// on the level with this name.
        /// </summary>
        public static string UserLabelLevelName { get; set; }
        private Point3d TextPoint { get; set; }

        private bool IsAltKey => Keyboard.IsKeyDown(Key.LeftAlt) || Keyboard.IsKeyDown(Key.RightAlt);

        #endregion

        public void Keyin(string Keyin)
        {
        }

        public void DataPoint(ref Point3d point, View view)
        {
            // Nothing is placed when Start could not build a label.
            if (string.IsNullOrEmpty(label))
                return;

            // Normal drawing mode is the one that writes the text and note to the model, and it
            // also sets TextElement and TextPoint for the next command.
            DrawStripeLabel(ref point, view, MsdDrawingMode.msdDrawingModeNormal);

            Program.microstation.CommandState.StartLocate(
              new Drawing.PlaceLeaderCOM(this.TextElement, this.TextPoint));

        }

        public void Reset()
        {
            // Reset returns to stripe selection instead of ending the command.
            Program.microstation.CommandState.StartLocate(new LocateLabelStripeCOM());
        }

        public void Dynamics(ref Point3d point, View view, MsdDrawingMode drawMode)
        {
            // The draw mode passed in here is not normal, so DrawStripeLabel only redraws the
            // preview and adds nothing.
            DrawStripeLabel(ref point, view, drawMode);
        }


        public void Cleanup()
        {
        }

        public void Start()
        {
            clickcount = 0;
            graphicGroup = Program.microstation.UpdateGraphicGroupNumber();
            UserLabelLevelName = Properties.Settings.Default.userLabelLevelName;
            Program.microstation.ShowCommand("Place Labels");
            Program.microstation.ShowPrompt("Select Point");

            // Both values come from the element stored by LocateLabelStripeCOM.LocateFilter.
            var pin = PayItemItemTypes.GetPayItemNumber(PayItemItemTypes.ActivePayItemElement);
            var description = PayItemItemTypes.GetPayItemDescription(PayItemItemTypes.ActivePayItemElement);
            pm = GetPavementMarking(pin, description);

            // These early returns skip StartDynamics and leave label unset, so DataPoint then
            // places nothing.
            if (pm is null)
            {
                Active.InfoMessage($"ItemType not found on this element/stripe.");
                return;
            }
            if (string.IsNullOrEmpty(pm.Width))
            {
                Active.InfoMessage($"Pavement marking width not found for this element/stripe.");
                return;
            }

            // Only the text before the first '(' is used, so a width of "A(B)" becomes "A".
            var strLabel = pm.Width;
            if (pm.Width.Contains("("))
            {
                var widthList = pm.Width.Split('(');
                if (0 < widthList.Count())
                {
                    strLabel = widthList[0];
                }
            }

            var rpmText = "";
            // The "skip" test ignores case. Both lengths must be positive, and they are written
            // with no decimals. For example, skip 30 and stripe 10 give " 30-10 SKIP" followed by
            // any RPM text.
            if (description.ToLower().Contains("skip"))
            {
                var rpmInfoString = GetRPMInfoFromGG(PayItemItemTypes.ActivePayItemElement.GraphicGroup);
                if (0 < pm.SkipLength && 0 < pm.StripeLength)
                {
                    rpmText = " " + pm.SkipLength.ToString("F0") + "-" + pm.StripeLength.ToString("F0") + " SKIP" + rpmInfoString;
                }
            }

            // For example, width "6", color "white" and no skip text give "6 WHITE".
            label = strLabel + " " + pm.Color.ToUpper() + rpmText;
            label = label.ToUpper();

            Program.microstation.CommandState.StartDynamics();

        }
        //---------------------------------------
        private string GetRPMInfoFromGG(int gg)
        {
            // Returns the first RPM text found in the given graphic group as ", RPM " plus the
            // part after the first comma. If no cell qualifies, it returns an empty string.
            var rpmtext = string.Empty;
            var esc = new ElementScanCriteriaClass();
            esc.ExcludeAllTypes();
            esc.IncludeType(MsdElementType.msdElementTypeCellHeader);
            var scan1 = Program.microstation.ActiveModelReference.Scan(null);
            scan1.Reset();

            // Walks every element of the active model and considers only graphical cells in
            // graphic group gg.
            while (scan1.MoveNext())
            {
                var element = (Element)scan1.Current;

                if (element.IsGraphical && element.IsCellElement())
                {
                    if (element.GraphicGroup == gg)
                    {

                        rpmtext = PayItemItemTypes.GetRpmPayItemDescription(element);

                        // Both words are matched ignoring case. A qualifying cell whose
                        // description has no comma does not end the scan. A description of "Raised
                        // Marker, Type X" gives ", RPM Type X".
                        if (rpmtext.ToLower().Contains("raised") && rpmtext.ToLower().Contains("marker"))
                        {
                            var rpmparsed = rpmtext.Split(',');
                            if (1 < rpmparsed.Length)
                            {
                                return ", RPM " + rpmparsed[1].Trim();
                            }
                        }
                    }
                }
            }

            return string.Empty;
        }
        //-------------------------------------------------------------
        private double AngleFromPoints(Point3d p0, Point3d p1)
        {
            var Axis = Program.microstation.Vector3dFromPoint3d(Program.microstation.Point3dSubtract(ref p0, ref p1));
            Point3d p = p0;
            p.X = p.X + 1;
            var Xvec = Program.microstation.Vector3dFromPoint3d(Program.microstation.Point3dSubtract(ref p0, ref p));
            return 180.0 * Program.microstation.Vector3dAngleBetweenVectors(ref Axis, ref Xvec) / System.Math.PI;
        }
        //----------------------------------------------------------------
        private MsdTextJustification GetJustification(View View, Point3d ep)
        {
            var edep = Program.microstation.Point3dSubtract(Program.microstation.Point3dZero(), ep);
            var angle = 0.0;
            if (Program.microstation.Matrix3dIsXYRotation(View.Rotation, ref angle))
                ep = Program.microstation.Point3dRotateXY(ref edep, angle);
            var ang = AngleFromPoints(Program.microstation.Point3dZero(), ep);
            var just = MsdTextJustification.msdTextJustificationRightCenter;
            if (90.0 <= ang)
                just = MsdTextJustification.msdTextJustificationLeftCenter;
            return just;
        }

        //--------------------------------------------------------------
        private void DrawStripeLabel(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            // The anchor is the point projected onto the stripe during locate; if the cursor sits
            // exactly on it, nothing is drawn.
            var point = PayItemItemTypes.ActivePoint3dOnPayItemElement;

            if (Program.microstation.Point3dEqual(ref Point, ref point))
                return;

            var ep = Program.microstation.Point3dSubtract(point, Program.microstation.Point3dZero());
            var spoint = Program.microstation.Point3dSubtract(Point, ep);
            var TextJust = GetJustification(View, spoint);
            int dx;
            // Left-center text makes the landing lines run toward +X, and right-center makes them
            // run toward -X.
            if (MsdTextJustification.msdTextJustificationLeftCenter == TextJust)
                dx = 1;
            else
                dx = -1;
            var s = Program.microstation.Point3dZero();
            var e = s;
            // line1 is one text-style width long scaled by the annotation factor, and line3 is
            // two; both start at the origin before being moved.
            e.X = e.X + dx * Program.microstation.ActiveSettings.TextStyle.Width * ElementUtility.AnnotationScaleFactor();
            var e2 = e;
            e2.X = e2.X + dx * Program.microstation.ActiveSettings.TextStyle.Width * ElementUtility.AnnotationScaleFactor();
            var line2 = Program.microstation.CreateLineElement2(null,
          ref point, ref Point);
            var line1 = Program.microstation.CreateLineElement2(null,
          ref s, ref e);
            var line3 = Program.microstation.CreateLineElement2(null, ref s, ref e2);
            TextElement = Program.microstation.CreateTextElement1(null,
          label, ref s, Program.microstation.Matrix3dIdentity());
            TextElement.let_TextStyle(Program.microstation.ActiveSettings.TextStyle);
            var lvl = Levels.LevelFromName(UserLabelLevelName);
            TextElement.let_Level(lvl);
            TextElement.Color = Program.microstation.ByLevelColor();
            TextElement.LineWeight = Program.microstation.ByLevelLineWeight();
            TextElement.let_LineStyle(Program.microstation.ByLevelLineStyle());
            TextElement.TextStyle.Justification = TextJust;
            line2.let_Level(lvl);
            line2.Color = Program.microstation.ByLevelColor();
            line2.LineWeight = Program.microstation.ByLevelLineWeight();
            // The text and landing lines are built at the origin, rotated to the view, and then
            // moved to the cursor, so the rotation pivots about the origin. The text is then moved
            // to the far end of line3.
            var vrot = ViewRotation(View);
            TextElement.Transform(ref vrot);
            line1.Transform(ref vrot);
            line3.Transform(ref vrot);
            var trans = Program.microstation.Transform3dFromPoint3d(ref Point);
            line1.Transform(ref trans);
            line3.Transform(ref trans);
            trans = Program.microstation.Transform3dFromPoint3d(line3.EndPoint);
            TextElement.Transform(ref trans);
            // The note dimension follows the leader from the anchor to the cursor and then to the
            // end of the short landing line.
            var dmeelem = Program.microstation.CreateDimensionElement1(
          line2, Program.microstation.Matrix3dIdentity(), MsdDimType.msdDimTypeNote, View);
            dmeelem.AddReferencePoint(Program.microstation.ActiveModelReference,
          line2.StartPoint);
            dmeelem.AddReferencePoint(Program.microstation.ActiveModelReference,
          line2.EndPoint);
            dmeelem.AddReferencePoint(Program.microstation.ActiveModelReference,
          line1.EndPoint);

            // The cursor end of the leader, which is handed to PlaceLeaderCOM after a data point.
            TextPoint = line2.EndPoint;
            TextElement.Redraw(DrawMode);
            dmeelem.Redraw(DrawMode);

            // Only a normal draw puts the elements in the shared graphic group and on the label
            // level and adds them to the model.
            if (MsdDrawingMode.msdDrawingModeNormal == DrawMode)
            {
                TextElement.GraphicGroup = graphicGroup;
                dmeelem.GraphicGroup = graphicGroup;
                dmeelem.let_Level(lvl);
                Program.microstation.ActiveModelReference.AddElement(TextElement);
                Program.microstation.ActiveModelReference.AddElement(dmeelem);
                TextElement.Rewrite();
                dmeelem.Rewrite();
            }
        }
        //---------------------------------------------------------------------

        private static Transform3d ViewRotation(View View)
        {
            var angle = 0.0;
            if (Program.microstation.Matrix3dIsXYRotation(View.Rotation, ref angle))
            {
                var m = Program.microstation.Matrix3dFromVectorAndRotationAngle(
              Program.microstation.Point3dFromXYZ(0.0, 0.0, 1.0), 0.0 - angle);
                return Program.microstation.Transform3dFromMatrix3dAndFixedPoint3d(ref m, Program.microstation.Point3dZero());
            }
            return Program.microstation.Transform3dIdentity();
        }
        /// <summary>
        /// Returns null if either string is empty, the database is missing or no pay item matches;
        /// Start reports that case to the user.
        /// </summary>
        private PavementMarking GetPavementMarking(string payItemNumber, string payItemDescription)
        {
            if (string.IsNullOrEmpty(payItemNumber))
            {
                return null;
            }

            if (string.IsNullOrEmpty(payItemDescription))
            {
                return null;
            }

            var db = Common.PayitemDatabase.Instance;
            if (null == db)
            {
                return null;
            }

            var payitem = db.GetPayItem(payItemNumber, payItemDescription);
            if (null == payitem)
            {
                return null;
            }

            return new PavementMarking(payitem);

        }
    }
}
