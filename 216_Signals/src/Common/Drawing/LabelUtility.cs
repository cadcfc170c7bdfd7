/*
 * Builds, rebuilds and removes pay-item labels for signal items in the active MicroStation model.
 * CreateLabel stacks one line per pay item number in a single text block, can frame each line with
 * a rectangle or a rounded border, and groups everything into an orphan cell named "SignalLabel".
 * Labels are matched to signals by comparing the label's Id with the signal's ElementId.
 * DeleteUnusedLabels removes labels that have no matching signal. UpdateContentLabels and
 * RecreateLabel rebuild a label only when its numbers or border style changed, keep it at its old
 * snap origin and turn it by the active view's rotation. The text style, justification, spacing
 * and level are read from the application settings each time they are used, and a text style
 * missing from the active file is first copied in from the text-style libraries.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Signals;
using System.Collections.Generic;

namespace Common.Drawing
{

    internal static class LabelUtility
    {



        /// <summary>
        /// Read from the settings on every access. CreateLabel uses it twice: as the text style's
        /// line spacing and as a factor in the height that sizes border padding and the step
        /// between lines.
        /// </summary>
        private static double LabelSpacing
        {
            get
            {
                return Signals.Properties.Settings.Default.LabelSpacing;
            }
        }
        /// <summary>
        /// CreateLabel casts a member to uint and writes it to the text style's Justification
        /// property. GetTextElementJustification only ever produces the three Middle members.
        /// </summary>
        public enum TextElementJustification
        {
            LeftTop = 0,
            LeftMiddle = 1,
            LeftBaseline = 2,
            LeftDescender = 16,

            CenterTop = 6,
            CenterMiddle = 7,
            CenterBaseline = 8,
            CenterDescender = 20,

            RightTop = 12,
            RightMiddle = 13,
            RightBaseline = 14,
            RightDescender = 24,

        }
        private static TextElementJustification LabelJustification
        {
            get
            {
                return GetTextElementJustification(Signals.Properties.Settings.Default.LabelJustification);
            }
        }



        /// <summary>
        /// Level name that CreateLabel applies through ElementUtility.SetSymbologyByLevel to every
        /// border and to the text element.
        /// </summary>
        private static string LabelLayer
        {
            get
            {
                return Signals.Properties.Settings.Default.LabelLayer;
            }
        }

        private static string LabelTextStyleName
        {
            get
            {

                return Signals.Properties.Settings.Default.LabelTextStyleName;
            }
        }

   

        /// <summary>
        /// The comparison is exact and case-sensitive, so "left", null or any other string falls
        /// back to LeftMiddle.
        /// </summary>
        public static TextElementJustification GetTextElementJustification(string justification)
        {
            TextElementJustification result = TextElementJustification.LeftMiddle;
            if (justification == "Left")
                result = TextElementJustification.LeftMiddle;
            else if (justification == "Center")
                result = TextElementJustification.CenterMiddle;
            else if (justification == "Right")
                result = TextElementJustification.RightMiddle;

            return result;
        }

        /// <summary>
        /// Keeps a label only while SignalItemType.Query finds a signal for the label's Id.
        /// </summary>
        public static void DeleteUnusedLabels()
        {
            List<LabelItemType> labelItemTypes = LabelItemType.Query();

            foreach (LabelItemType labelItemType in labelItemTypes)
            {

                // A label whose Id converts to 0 is deleted without querying for a signal.
                if ( (long)labelItemType.Id == 0)
                {
                    labelItemType.DeleteFromModel();
                }
                else
                {
                    var signalItemType =  SignalItemType.Query(labelItemType.Id);
                    if (signalItemType == null)
                        labelItemType.DeleteFromModel();
                }
            }


            // The views are redrawn once, after the whole loop, rather than once per deleted
            // label.
            Session.Instance.Keyin("UPDATE VIEW EXTENDED");
        }

        /// <summary>
        /// Labels with no matching signal are skipped here, not deleted. The two-argument
        /// RecreateLabel then decides whether each remaining label needs rebuilding.
        /// </summary>
        public static void UpdateContentLabels()
        {
            List<LabelItemType> labelItemTypes = LabelItemType.Query();

            foreach (LabelItemType labelItemType in labelItemTypes)
            {
                var signalItemType = SignalItemType.Query(labelItemType.Id);
                if (signalItemType == null)
                {
                    continue;
                }

                RecreateLabel(labelItemType, signalItemType);
            }

            Session.Instance.Keyin("UPDATE VIEW EXTENDED");
        }

        /// <summary>
        /// Every label whose Id equals the signal's ElementId is passed on, so duplicates are all
        /// handled. Unlike the batch methods, this one does not redraw the views.
        /// </summary>
        public static void RecreateLabel(SignalItemType signalItemType)
        {
            var labelItemTypes = LabelItemType.Query();
            ElementId elementId = signalItemType.ElementId;

            foreach (LabelItemType labelItemType in labelItemTypes)
            {
                if (labelItemType.Id == elementId)
                {
                    RecreateLabel(labelItemType, signalItemType);
                }
            }
        }
        /// <summary>
        /// Returns true when the signal's current pay item numbers differ from the numbers stored
        /// in the label cell, either in count or at any position. For example, ["A","B"] against
        /// ["A"] gives true, and ["A","B"] against ["B","A"] also gives true.
        /// </summary>
        static bool ContentChanged(LabelItemType labelItemType, SignalItemType signalItemType)
        {
            List<string> labelPN = signalItemType.GetPayItemNumbers();
            List<string> cell = labelItemType.CellPayItemNumbers;

            if (labelPN.Count != cell.Count)
                return true;

            for (int i = 0; i < labelPN.Count; i++)
            {
                if (labelPN[i].Equals(cell[i]) == false)
                    return true;
            }

            return false;
        }
        /// <summary>
        /// Does nothing unless the content or the border style changed. Otherwise the old label is
        /// replaced by a new cell that is placed at the old snap origin and rotated.
        /// </summary>
        public static void RecreateLabel(LabelItemType labelItemType, SignalItemType signalItemType)
        {
            if ( ContentChanged(labelItemType, signalItemType) || labelItemType.CellBorderStyle != labelItemType.BorderStyle)
            {
                string previous_name = labelItemType.CellName;

                var previous_origin = labelItemType.CellSnapOrigin;

                var border = labelItemType.BorderStyle;

                // The old snap origin and border are read into locals first, because after this
                // deletion the rebuilt cell is positioned from them.
                labelItemType.DeleteFromModel();

                var Cell =  CreateLabel(signalItemType, border);

                // The vector runs from the world origin to the old snap origin. It moves the new
                // cell, which was built around its own coordinates, into the old label's area.
                var vector = new DVector3d(new DPoint3d(), previous_origin);
                var transform3d = DTransform3d.FromTranslation(vector);
                Bentley.DgnPlatformNET.TransformInfo transformInfo = new Bentley.DgnPlatformNET.TransformInfo(transform3d);
                 Cell.ApplyTransform(transformInfo);

                 
                // The angle comes from ActiveViewPortalRotation, which for a view rotated in XY
                // returns that rotation with its angle negated. The cell is then turned by that
                // angle about the world origin.
                Angle angle;
                ActiveViewPortalRotation().IsXYRotation(out angle);

                DMatrix3d rotationInverse = DMatrix3d.XYRotation( new Angle { Degrees = angle.Degrees });

                 DTransform3d dTransform3DRotationInverse = new DTransform3d(rotationInverse);
                Bentley.DgnPlatformNET.TransformInfo transformInfoRotationInverse = new Bentley.DgnPlatformNET.TransformInfo(dTransform3DRotationInverse);
                Cell.ApplyTransform(transformInfoRotationInverse);
                
                

                // Rotating about the world origin moves the cell away. This last translation
                // carries the new snap origin back onto the old one. For example, if the old
                // origin is (100,50) and the rotated snap lies at (90,60), the cell is shifted by
                // (10,-10).
                Cell.GetSnapOrigin(out DPoint3d snap);
                vector = new DVector3d(snap, previous_origin);
                transform3d = DTransform3d.FromTranslation(vector);
                transformInfo = new Bentley.DgnPlatformNET.TransformInfo(transform3d);
                Cell.ApplyTransform(transformInfo);

                Cell.AddToModel();

                var newLabel = new LabelItemType(Cell);

                // The new label is tied to the signal's ElementId, so later Id lookups in this
                // class find it again.
                newLabel.Attach(signalItemType.ElementId, border);
            }
            
        }

        /// <summary>
        /// Grows the range on each side in X and Y only, leaving Z unchanged. For example,
        /// (0,0)-(10,2) expanded by 1 and 0.5 becomes (-1,-0.5)-(11,2.5).
        /// </summary>
        public static Bentley.GeometryNET.DRange3d Expand(DRange3d range, double expandX, double expandY)
        {
            DPoint3d low = range.Low;
            DPoint3d high = range.High;

            low.X -= expandX;
            low.Y -= expandY;

            high.X += expandX;
            high.Y += expandY;

            return DRange3d.FromPoints(low, high);
        }

        /// <summary>
        /// Measures each pay item number on its own and keeps the nominal range with the greatest
        /// XSize. The strict comparison keeps the first of equal widths. An empty list returns a
        /// default DRange3d.
        /// </summary>
        static DRange3d GetMaximumTextRange(SignalItemType signalItemType)
        {
            DRange3d result = new DRange3d();

            List<string> Texts = signalItemType.GetPayItemNumbers();

            foreach (string content in Texts)
            {
                TextBlock textBlock = CreateTextBlock(content);


                var textRange = textBlock.GetNominalRange();

                if (textRange.XSize > result.XSize)
                    result = textRange;
            }
            return result;
        }
        /// <summary>
        /// Every line's border shares the widest line's range. Each following line's border is that
        /// range moved down, so all borders have the same size.
        /// </summary>
        public static CellHeaderElement CreateLabel(SignalItemType signalItemType, BorderStyle labelBorderStyle)
        {
            List<Element> Children = new List<Element>();

            DgnTextStyle dgnTextStyle = GetDgnTextStyle(LabelTextStyleName);

            dgnTextStyle.GetProperty(TextStyleProperty.Height, out double Height);

            dgnTextStyle.SetProperty(TextStyleProperty.Justification, (uint)LabelJustification);

            dgnTextStyle.GetProperty(TextStyleProperty.LineSpacing, out double LineSpacing);

            // For example, a height of 0.1, an annotation scale of 20 and a spacing of 1.5 give
            // 3.0. With the multiplier of 0.2, that adds 0.6 of padding on each side.
            double calculationHeight = Height * AnnotationScaleFactor() * LabelSpacing;

            dgnTextStyle.SetProperty(TextStyleProperty.LineSpacing, LabelSpacing);
 

            
            DRange3d range = GetMaximumTextRange(signalItemType);

            double multiplier = 0.2;

            range = Expand(range, multiplier * calculationHeight, multiplier * calculationHeight);

            TextBlock textBlock = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());

            List<string> Texts = signalItemType.GetPayItemNumbers();


            int index = 0;
            foreach (string content in Texts)
            {
                // Each later line moves the range down by its own height plus (1 - 0.4) times
                // calculationHeight. With the figures above, that is the padded height plus 1.8.
                if (index > 0)
                {
                    DPoint3d low = range.Low;
                    DPoint3d high = range.High;

                    low.Y -= range.YSize;
                    high.Y -= range.YSize;

                    low.Y -= (1.0 - 2*multiplier) * calculationHeight;
                    high.Y -= (1.0 - 2*multiplier) * calculationHeight;

                    range = DRange3d.FromPoints(low, high);
                }

                


                Element border = null;

                // BorderStyle.None, or a failed oval, leaves border null, and no element is added
                // for that line.
                if (labelBorderStyle == BorderStyle.Rectangle)
                    border = CreateRectangle(range);
                else if (labelBorderStyle == BorderStyle.Oval)
                    border = CreateOval(range);


                if (border != null)
                {
                    ElementUtility.SetSymbologyByLevel(border, LabelLayer);
                    Children.Add(border);
                }


                string text = content;
                // A factor above 1 adds a requirement count to the line. For example, "X" with a
                // factor of 3 becomes "X  3 REQ.".
                int quantityFactor = signalItemType.GetPayItemQuantityFactor(index);
                if (quantityFactor > 1)            
                {
                    text += $"  {quantityFactor} REQ.";
                }

                // The pay-item number, with any REQ. suffix built above, is appended as one line.
                textBlock.AppendText(text);
                // The break follows every line, including the last one.
                textBlock.AppendLineBreak();
                index++;
            }

            // One text element carrying all the lines is added after all the borders.
            TextHandlerBase textElement = TextHandlerBase.CreateElement(null, textBlock);
            ElementUtility.SetSymbologyByLevel(textElement, LabelLayer);
            Children.Add(textElement);

            return CreateCell(Children); ;
        }

        public static double AnnotationScaleFactor()
        {
            return Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
        }

        /// <summary>
        /// For a viewport whose rotation is purely in XY, this returns a rotation about the Z axis
        /// (index 2) by the negated angle. Any other rotation is returned unchanged.
        /// </summary>
        public static DMatrix3d ActiveViewPortalRotation()
        {
            var viewPort = Session.GetActiveViewport();
            DMatrix3d dMatrix3D = viewPort.GetRotation();
            if (dMatrix3D.IsXYRotation(out Angle angle))
            {
                return DMatrix3d.Rotation(2, Angle.FromRadians(-angle.Radians));
            }
            return dMatrix3D;
        }
        /// <summary>
        /// The cell is created without being added to the model. The caller applies its transforms
        /// first and then calls AddToModel.
        /// </summary>
        private static CellHeaderElement CreateCell(IList<Element> children)
        {
            CellHeaderElement Cell = CellHeaderElement.CreateOrphanCellElement(Session.Instance.GetActiveDgnModel(),  "SignalLabel", children);

            return Cell;
        }
        /// <summary>
        /// Expects the corners in the order lower-left, lower-right, upper-right, upper-left. It
        /// builds a stadium shape: the bottom line, a half circle on the right edge, the top line
        /// and a half circle on the left edge. A failure at any step returns null.
        /// </summary>
        private static ComplexShapeElement CreateOval(DPoint3d[] points)
        {
            DgnModel activeDgnModel = Session.Instance.GetActiveDgnModel();
            ComplexShapeElement complexShapeElement = new ComplexShapeElement(Session.Instance.GetActiveDgnModel(), null);
            if (complexShapeElement.AddComponentElement(new LineElement(activeDgnModel, null, new DSegment3d(points[0], points[1]))) != BentleyStatus.Success)
                return null;
            // The radius is half the right edge's length, and the arc is centred on that edge's
            // midpoint, running 180 degrees from -90 degrees. For a range of (0,0)-(10,2), the
            // centre is (10,1) with a radius of 1, so the shape reaches x = 11.
            double radius = new DSegment3d(points[1], points[2]).Length * 0.5;
            DPoint3d center = DPoint3d.Multiply(DPoint3d.Add(points[1], points[2]), 0.5);
            if (complexShapeElement.AddComponentElement(new ArcElement(activeDgnModel, null, center, radius, radius, 0.0, -Angle.PiOver2, Angle.Pi)) != BentleyStatus.Success)
                return null;
            if (complexShapeElement.AddComponentElement(new LineElement(activeDgnModel, null, new DSegment3d(points[2], points[3]))) != BentleyStatus.Success)
                return null;
            radius = new DSegment3d(points[0], points[3]).Length * 0.5;
            center = DPoint3d.Multiply(DPoint3d.Add(points[0], points[3]), 0.5);
            // The left cap mirrors the right one, starting at 90 degrees. With the same range, it
            // reaches x = -1.
            if (complexShapeElement.AddComponentElement(new ArcElement(activeDgnModel, null, center, radius, radius, 0.0, Angle.PiOver2, Angle.Pi)) != BentleyStatus.Success)
                return null;
            if (complexShapeElement.AddComponentComplete() != BentleyStatus.Success)
                return null;
            return complexShapeElement;
        }



        /// <summary>
        /// Five points close the outline by repeating the lower-left corner: low, (high.X, low.Y),
        /// high, (low.X, high.Y), low.
        /// </summary>
        private static ShapeElement CreateRectangle(DRange3d range)
        {
            DPoint3d[] points = new DPoint3d[5];

            
            DPoint3d low = range.Low;
            DPoint3d high = range.High;
           points[0] = points[1] = points[3] = points[4] = low;

            points[2] = high;
            points[1].X = high.X;
            points[3].Y = high.Y;

            return new ShapeElement(Session.Instance.GetActiveDgnModel(), null, points);
        }

        /// <summary>
        /// Orders the corners the way the point-array CreateOval expects.
        /// </summary>
        private static ComplexShapeElement CreateOval(DRange3d range)
        {
            DPoint3d[] points = new DPoint3d[4];
            points[0] = points[1] = points[3] = range.Low;
            points[2] = range.High;
            points[1].X = range.High.X;
            points[3].Y = range.High.Y;

            return CreateOval(points);
        }

        /// <summary>
        /// Collects the text style names from every text-style library. Repeated names are kept
        /// once, using a case-sensitive check, and the list is sorted before it is returned.
        /// </summary>
        public static List<string> GetTextStyleNames()
        {
            List<string> results = new List<string>();

            DgnLibIterator dgnLibIterator = new DgnLibIterator(DgnLibSelector.TextStyles);
            foreach (DgnFile file in dgnLibIterator)
            {
                foreach (DgnTextStyle textStyle in file.GetTextStyles())
                {
                    if (!results.Contains(textStyle.Name))
                        results.Add(textStyle.Name);
                }
            }
            results.Sort();
            return results;


        }
        /// <summary>
        /// Looks in the active file first. Otherwise it copies the first library style with the
        /// exact same name into the active file, saves the change and reads the style back from the
        /// file. If the name is found nowhere, it returns null.
        /// </summary>
        private static DgnTextStyle GetDgnTextStyle(string name)
        {
            DgnTextStyle result = DgnTextStyle.GetByName(name, Session.Instance.GetActiveDgnFile());
            if (result != null)
                return result;
            else
            {
                DgnLibIterator dgnLibIterator = new DgnLibIterator(DgnLibSelector.TextStyles);

                foreach (DgnFile file in dgnLibIterator)
                {
                    foreach (DgnTextStyle textStyle in file.GetTextStyles())
                    {
                        if (string.Equals(name, textStyle.Name))
                        {
                            DgnTextStyle dgnTextStyle = textStyle.Copy();

                            // This copies it to the Text Style dictionary

                            dgnTextStyle.Add(Session.Instance.GetActiveDgnFile());

                            Session.Instance.GetActiveDgnFile().ProcessChanges(DgnSaveReason.ApplInitiated);

                            result = DgnTextStyle.GetByName(name, Session.Instance.GetActiveDgnFile());
                            return result;
                        }
                    }
                }

                return null;
            }
        }
        /// <summary>
        /// Used only to measure text in GetMaximumTextRange. The style is fetched again through
        /// GetDgnTextStyle and used as it comes, without the justification and line spacing that
        /// CreateLabel sets.
        /// </summary>
        private static TextBlock CreateTextBlock(string text)
        {

            DgnTextStyle dgnTextStyle = GetDgnTextStyle(LabelTextStyleName);

            TextBlock textBlock = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());
            textBlock.AppendText(text);

            return textBlock;
        }

        /// <summary>
        /// Returns the active model's units-of-resolution per master unit, as stored in its model
        /// info.
        /// </summary>
        public static double UorsPerMaster()
        {
            DgnModel activeDgnModel = Session.Instance.GetActiveDgnModel();

            ModelInfo modelInfo = activeDgnModel.GetModelInfo();

            return modelInfo.UorPerMaster;
        }
    }
}
