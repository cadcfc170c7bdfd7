/*
 * Builds label cells for posts and panels in the active model and rebuilds post labels whose
 * content has gone stale. The Create methods read the user settings for text style, line spacing,
 * justification, level and which lines to show. They measure the text to size an optional
 * rectangle or oval, then wrap text and shape into an orphan cell that the caller transforms and
 * adds. The Recreate and Update methods find label item types, look up the post each one points
 * to, and pass the pair to RecreateLabel. RecreateLabel deletes a stale label and places a fresh
 * one at the old snap origin, rotated to the active view. The Delete and Update loops set
 * properties writable with SetPropertiesIsReadOnly(false) first and set them back to read-only
 * afterwards.
 */
using System;
using System.Collections.Generic;

using System.Linq;
using System.Runtime.CompilerServices;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;


namespace BraviLia
{
    internal static class LabelUtility
    {
        #region Universal methods

        /// <summary>
        /// Removes label item types that no longer point at an existing post. It then issues a view
        /// update key-in so the changes are redrawn.
        /// </summary>
        public static void DeleteUnusedLabels()
        {
            LabelItemType itemType = new LabelItemType();
            itemType.SetPropertiesIsReadOnly(false);

            List<LabelItemType> labelItemTypes = LabelItemType.Query();
            foreach (LabelItemType labelItemType in labelItemTypes)
            {
                // A label whose ElementId casts to zero is deleted without any post lookup.
                if ((long)labelItemType.ElementId == 0)
                {
                    labelItemType.DeleteFromModel();
                    continue;
                }
                // The label's ElementId is used as the key of its post. A null result means the
                // post is gone, so the label is deleted.
                PostItemType postItemType = PostItemType.Query(labelItemType.ElementId);
                if (postItemType == null)
                {
                    labelItemType.DeleteFromModel();
                }
            }
            itemType.SetPropertiesIsReadOnly(true);
            Session.Instance.Keyin("UPDATE VIEW EXTENDED");
        }

        /// <summary>
        /// Walks every label item type and hands each one that still has a post to RecreateLabel.
        /// Labels without a post are skipped, not deleted. RecreateLabel decides per label whether
        /// anything is rebuilt.
        /// </summary>
        public static void UpdateContentLabels()
        {
            LabelItemType itemType = new LabelItemType();
            itemType.SetPropertiesIsReadOnly(false);
            List<LabelItemType> labelItemTypes = LabelItemType.Query();
            foreach (LabelItemType labelItemType in labelItemTypes)
            {
                PostItemType postItemType = PostItemType.Query(labelItemType.ElementId);
                if (postItemType == null)
                {
                    continue;
                }
                RecreateLabel(labelItemType, postItemType);
            }
            itemType.SetPropertiesIsReadOnly(true);
            Session.Instance.Keyin("UPDATE VIEW EXTENDED");
        }
        /// <summary>
        /// Recreates the labels attached to the given post
        /// </summary>
        /// <param name="itemType"></param>
        public static void RecreateLabel(PostItemType itemType)
        {
            // Two new item type instances serve only to switch properties to writable before the
            // loop and back to read-only after it.
            PostItemType postItemtype = new PostItemType();
            postItemtype.SetPropertiesIsReadOnly(false);
            LabelItemType itemType2 = new LabelItemType();
            itemType2.SetPropertiesIsReadOnly(false);

            List<LabelItemType> list = LabelItemType.Query();

            // Unlike the Update loop, this overload recreates every label whose ElementId equals
            // this post's element id, not only the first match.
            ElementId postElementId = itemType.Element.ElementId;

            foreach(LabelItemType labelItemType in list)
            {
                if(labelItemType.ElementId == postElementId)
                {
                    RecreateLabel(labelItemType, itemType);
                }
            }
            postItemtype.SetPropertiesIsReadOnly(true);
            itemType2.SetPropertiesIsReadOnly(true); 
            
        }
        /// <summary>
        /// Compares the post's current pay item numbers with those stored on the label cell,
        /// position by position. Any difference in count, order or case returns true. For example,
        /// ["A","B"] against ["B","A"] is a change.
        /// </summary>
        static bool ContentChanged(LabelItemType labelItemType, PostItemType itemType)
        {
            List<string> payItemNumbers = itemType.GetPayItemNumbers();
            List<string> _payItemNumbers = labelItemType.CellPayItemNumbers;
            if (payItemNumbers.Count != _payItemNumbers.Count)
            {
                return true;
            }
            for (int i = 0; i < payItemNumbers.Count; i++)
            {
                if (!payItemNumbers[i].Equals(_payItemNumbers[i]))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Recreates the label when its pay items or border style changed
        /// </summary>
        /// <param name="labelItemType"></param>
        /// <param name="itemType"></param>
        public static void RecreateLabel(LabelItemType labelItemType, PostItemType itemType)
        {
            // Nothing is rebuilt when the pay items match and CellBorderStyle equals BorderStyle.
            // For example, ["A","B"] on both sides with equal styles returns here.
            if (!ContentChanged(labelItemType, itemType) && labelItemType.CellBorderStyle == labelItemType.BorderStyle)
            {
                return;
            }
            string cellName = labelItemType.CellName;
            // The old snap origin is read before DeleteFromModel, because the label is gone
            // afterwards.
            DPoint3d cellOrigin = labelItemType.CellSnapOrigin;
            labelItemType.DeleteFromModel();
            CellHeaderElement newLabelElement = LabelUtility.CreateLabelPost(itemType);
            // The new cell is built at the origin, so it is rotated first and only then translated
            // into place.
            DTransform3d rotation = new DTransform3d(LabelUtility.ActiveViewPortalRotation());
            newLabelElement.ApplyTransform(new TransformInfo(rotation));    ///Apply the view port rotation.
            DPoint3d snapOrigin;
            newLabelElement.GetSnapOrigin(out snapOrigin);
            // The vector runs from the new cell's snap origin to the old label's origin. For
            // example, a snap origin of (1,2) and an old origin of (10,20) give a move of (9,18),
            // which puts the snap point exactly on the old spot.
            DTransform3d translation = DTransform3d.FromTranslation(new DVector3d(snapOrigin, cellOrigin));
            newLabelElement.ApplyTransform(new TransformInfo(translation));     ///Move the new label to the old label's origin.
            newLabelElement.AddToModel();
            LabelItemType newItemType = new LabelItemType(newLabelElement);
            // The new label records the post's element id as a string, the current pay item
            // setting as text, and the tag "POST". These are the values that later lookups read
            // back.
            newItemType.Attach((itemType.Element.ElementId).ToString(), Cadmanage.Properties.Settings.Default.userLabelPostPayItem.ToString(), "POST");
        }
        /// <summary>
        /// Justification codes that are cast to uint and written to the text style's Justification
        /// property.
        /// </summary>
        private enum TextElementJustification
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
            RightDescender = 24
        };
        /// <summary>
        /// Builds each string as text at the origin and keeps the range with the largest XSize, so
        /// the widest line decides the frame size. An empty list returns the range as constructed.
        /// </summary>
        private static DRange3d GetMaximumTextRange(List<string> payItemNumbers)
        {
            DRange3d range = new DRange3d();
            DPoint3d textUserOrigin = new DPoint3d();
            foreach (string item in payItemNumbers)
            {
                TextHandlerBase text = CreateText(item, textUserOrigin);
                DRange3d _range;
                text.CalcElementRange(out _range);
                if (_range.XSize > range.XSize)
                {
                    range = _range;
                }
            }
            return range;
        }
        private static DRange3d GetTextRange(string payItemNumber)
        {
            TextHandlerBase text = CreateText(payItemNumber, new DPoint3d());
            DRange3d range;
            text.CalcElementRange(out range);
            return range;
        }
        /// <summary>
        /// Create Pay Item Label used in Panel Location
        /// </summary>
        /// <param name="panelItemType"></param>
        /// <returns></returns>
        public static CellHeaderElement CreateLabelPanel(PanelItemType panelItemType)
        {
            // Shapes are added to the list before the text, so the text comes after them inside
            // the cell.
            List<Element> elements = new List<Element>();

            // When the named style is found neither in the active file nor in the libraries, an
            // unnamed style created on the active file is used instead.
            DgnTextStyle textStyle = GetDgnTextStyle(Cadmanage.Properties.Settings.Default.userLabelTextStyle) ?? new DgnTextStyle("", Session.Instance.GetActiveDgnFile());

            double textHeight;
            textStyle.GetProperty(TextStyleProperty.Height, out textHeight);
            // Evaluates left to right as (height / UorPerMaster) × annotation scale. For example,
            // height 100, UorPerMaster 10 and scale 2 give a factor of 20. A spacing setting of 5
            // then sets LineSpacing to 0.25.
            double factor = textHeight / UorPerMaster() * AnnotationScaleFactor();
            textStyle.SetProperty(TextStyleProperty.LineSpacing, Cadmanage.Properties.Settings.Default.userLabelPanelSpacing / factor);

            TextElementJustification justification = TextElementJustification.LeftTop;
            // Any setting value other than Left, Center or Right keeps the LeftTop default.
            switch (Cadmanage.Properties.Settings.Default.userLabelPanelJustification)
            {
                case "Left":
                    justification = TextElementJustification.LeftTop;
                    break;
                case "Center":
                    justification = TextElementJustification.CenterTop;
                    break;
                case "Right":
                    justification = TextElementJustification.RightTop;
                    break;
            }
            textStyle.SetProperty(TextStyleProperty.Justification, (uint)justification);

            // Each enabled setting adds one line, in the order name, size, state.
            List<string> textStrings = new List<string>();
            if (Cadmanage.Properties.Settings.Default.userLabelPanelName)
            {
                textStrings.Add(panelItemType.PanelName);
            }
            if (Cadmanage.Properties.Settings.Default.userLabelPanelSize)
            {
                textStrings.Add(panelItemType.PanelSize);
            }
            if (Cadmanage.Properties.Settings.Default.userLabelPanelState)
            {
                textStrings.Add(panelItemType.State);
            }
            TextBlock tBlock;
            if (Cadmanage.Properties.Settings.Default.userAddLabelShapes && textStrings.Count > 0)
            {
                // Only the first line sets the oval's size. If no panel text setting is on,
                // textStrings is empty and no oval is drawn.
                DRange3d range = GetMaximumTextRange(new List<string>() { textStrings[0] });
                elements.Add(CreateOval(range));
            }
            // Every line is followed by a line break, including the last one.
            tBlock = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
            foreach (string str in textStrings)
            {
                tBlock.AppendText(str);
                tBlock.AppendLineBreak();
            }
            TextHandlerBase text = TextHandlerBase.CreateElement(null, tBlock);
            // The text takes its symbology from the panel label level set in the settings.
            ElementUtility.SetSymbologyByLevel(text, Cadmanage.Properties.Settings.Default.userLabelPanelLayer);
            elements.Add(text);

            return CreateCell("PanelLabel", elements);
        }
        /// <summary>
        /// Create Pay Item Label used in Post Location
        /// </summary>
        /// <param name="postItemType"></param>
        /// <returns></returns>
        public static CellHeaderElement CreateLabelPost(PostItemType postItemType)
        {
            List<Element> elements = new List<Element>();
            DgnTextStyle textStyle = GetDgnTextStyle(Cadmanage.Properties.Settings.Default.userLabelTextStyle) ?? new DgnTextStyle("", Session.Instance.GetActiveDgnFile());

            double textHeight;
            textStyle.GetProperty(TextStyleProperty.Height, out textHeight);
            double factor = textHeight / UorPerMaster() * AnnotationScaleFactor();
            textStyle.SetProperty(TextStyleProperty.LineSpacing, Cadmanage.Properties.Settings.Default.userLabelPostSpacing / factor);


            TextElementJustification justification = TextElementJustification.LeftTop;
            switch (Cadmanage.Properties.Settings.Default.userLabelPostJustification)
            {
                case "Left":
                    justification = TextElementJustification.LeftTop;
                    break;
                case "Center":
                    justification = TextElementJustification.CenterTop;
                    break;
                case "Right":
                    justification = TextElementJustification.RightTop;
                    break;
            }
            textStyle.SetProperty(TextStyleProperty.Justification, (uint)justification);

            TextBlock tBlock = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
            if (Cadmanage.Properties.Settings.Default.userLabelPostPayItem)
            {
                // The post's PayItemNumber goes first when it is non-empty, followed by the
                // numbers from GetPayItemNumbers. With neither, the single line "N/A" is used.
                List<string> payItemNumbers = postItemType.GetPayItemNumbers();
                if (!string.IsNullOrEmpty(postItemType.PayItemNumber))
                {
                    payItemNumbers.Insert(0, postItemType.PayItemNumber);
                }
                if (payItemNumbers.Count == 0)
                {
                    payItemNumbers.Add("N/A");
                }
                // The rectangle is sized from all pay item lines but not from the station or state
                // lines. It is only drawn when the pay item setting is on.
                if (Cadmanage.Properties.Settings.Default.userAddLabelShapes)
                {
                    DRange3d range = GetMaximumTextRange(payItemNumbers);
                    elements.Add(CreateRectangle(range));
                }
                foreach (string str in payItemNumbers)
                {
                    tBlock.AppendText(str);
                    tBlock.AppendLineBreak();
                }
            }
            if (Cadmanage.Properties.Settings.Default.userLabelPostStation)
            {
                // An empty station shows as "STA. N/A". Otherwise the line reads "STA. " followed
                // by the station.
                tBlock.AppendText(string.Format("STA. {0}", (string.IsNullOrEmpty(postItemType.Station) ? "N/A" : postItemType.Station)));
                tBlock.AppendLineBreak();
            }
            if (Cadmanage.Properties.Settings.Default.userLabelPostState)
            {
                tBlock.AppendText(string.IsNullOrEmpty(postItemType.State) ? "N/A" : postItemType.State);
                tBlock.AppendLineBreak();
            }
            TextHandlerBase text = TextHandlerBase.CreateElement(null, tBlock);
            ElementUtility.SetSymbologyByLevel(text, Cadmanage.Properties.Settings.Default.userLabelPostLayer);
            elements.Add(text);

            return CreateCell("PostLabel", elements);
        }

        /// <summary>
        /// Reads the annotation scale factor from the model info of the active model.
        /// </summary>
        public static double AnnotationScaleFactor()
        {
            DgnModel model = Session.Instance.GetActiveDgnModel();
            DgnModelRef modelRef = model;
            DgnModelInfo info = modelRef.GetModelInfo();
            return info.AnnotationScaleFactor;
        }
        /// <summary>
        /// For a view that is a pure rotation in the XY plane, returns the opposite rotation about
        /// the Z axis (index 2). For example, a view at 30° yields −30°. Any other view returns the
        /// view matrix itself.
        /// </summary>
        public static DMatrix3d ActiveViewPortalRotation()  ///For creating Label Cells.
        {
            DMatrix3d viewRotation = Session.GetActiveViewport().GetRotation();
            if (viewRotation.IsXYRotation(out Angle rotAngle))
            {
                return DMatrix3d.Rotation(2, Angle.FromRadians(-rotAngle.Radians));
            }
            return viewRotation;
        }
        /// <summary>
        /// Creates an orphan cell from the given elements
        /// </summary>
        /// <param name="cellName"></param>
        /// <param name="children"></param>
        /// <returns></returns>
        private static CellHeaderElement CreateCell(string cellName, IList<Element> children)
        {
            // The cell is built in the active model but not added to it. The caller must call
            // AddToModel.
            return CellHeaderElement.CreateOrphanCellElement(Session.Instance.GetActiveDgnModel(), cellName, children);
        }
        /// <summary>
        /// Oblong
        /// </summary>
        /// <param name="points"></param>
        /// <returns></returns>
        private static ComplexShapeElement CreateOval(DPoint3d[] points)
        {
            DgnModel dgnModel = Session.Instance.GetActiveDgnModel();

            ComplexShapeElement complexElement = new ComplexShapeElement(Session.Instance.GetActiveDgnModel(), null);
            if (complexElement.AddComponentElement(new LineElement(dgnModel, null, new DSegment3d(points[0], points[1]))) != Bentley.DgnPlatformNET.BentleyStatus.Success)
            {
                return null;
            }
            // The arc radius is half the right edge's length and its center is that edge's
            // midpoint. For corners (0,0) to (10,4), that gives radius 2 centered at (10,2), swept
            // π from −π/2 so it bulges outward on the right.
            double radius = new DSegment3d(points[1], points[2]).Length * 0.5;
            DPoint3d tangent = DPoint3d.Multiply(DPoint3d.Add(points[1], points[2]), 0.5);
            if (complexElement.AddComponentElement(new ArcElement(dgnModel, null, tangent, radius, radius, 0, -1.5707963267948966, 3.1415926535897931)) != Bentley.DgnPlatformNET.BentleyStatus.Success)
            {
                return null;
            }
            if (complexElement.AddComponentElement(new LineElement(dgnModel, null, new DSegment3d(points[2], points[3]))) != Bentley.DgnPlatformNET.BentleyStatus.Success)
            {
                return null;
            }
            // The left arc starts at +π/2 and sweeps π about the left edge's midpoint, closing the
            // outline back at corner 0.
            radius = new DSegment3d(points[0], points[3]).Length * 0.5;
            tangent = DPoint3d.Multiply(DPoint3d.Add(points[0], points[3]), 0.5);
            if (complexElement.AddComponentElement(new ArcElement(dgnModel, null, tangent, radius, radius, 0, 1.5707963267948966, 3.1415926535897931)) != Bentley.DgnPlatformNET.BentleyStatus.Success)
            {
                return null;
            }
            if(complexElement.AddComponentComplete() != Bentley.DgnPlatformNET.BentleyStatus.Success)
            {
                return null;
            }
            // Takes its symbology from the panel label level.
            ElementUtility.SetSymbologyByLevel(complexElement, Cadmanage.Properties.Settings.Default.userLabelPanelLayer);
            return complexElement;
        }
        /// <summary>
        /// Rectangle
        /// </summary>
        /// <param name="range"></param>
        /// <returns></returns>
        private static ShapeElement CreateRectangle(DRange3d range)
        {
            DPoint3d[] points = new DPoint3d[5];
            DPoint3d low = range.Low;
            DPoint3d high = range.High;
            double padding = range.YSize / 2.0;
            low.X -= padding;
            high.X += padding;
            // All points start at the padded low corner. Points 1, 2 and 3 then get the high X,
            // the high corner and the high Y, and point 4 repeats point 0 to close the shape.
            points[0] = points[1] = points[3] = points[4] = low;
            points[2] = high;
            points[1].X = high.X;
            points[3].Y = high.Y;
            ShapeElement element = new ShapeElement(Session.Instance.GetActiveDgnModel(), null, points);
            ElementUtility.SetSymbologyByLevel(element, Cadmanage.Properties.Settings.Default.userLabelPostLayer);
            return element;
        }
        /// <summary>
        /// Turns a range into the four corners CreateOval expects. The oval gets no extra padding
        /// beyond the text range.
        /// </summary>
        private static ComplexShapeElement CreateOval(DRange3d range)
        {
            DPoint3d[] points = new DPoint3d[4] { range.Low, range.Low, range.Low, range.Low };
            points[2] = range.High;
            points[1].X = range.High.X;
            points[3].Y = range.High.Y;
            return CreateOval(points);
        }

        #endregion
        #region Updated for SS7
        /// <summary>
        /// Searches the active file first. It then checks the styles of the selected libraries in
        /// iteration order, with a case-sensitive name compare, and returns the first match or
        /// null.
        /// </summary>
        private static DgnTextStyle GetDgnTextStyle(string name)
        {
            DgnTextStyle textStyle = DgnTextStyle.GetByName(name, Session.Instance.GetActiveDgnFile());
            if (textStyle != null)
            {
                return textStyle;
            }
            DgnLibIterator itr = new DgnLibIterator(DgnLibSelector.ExclusiveActiveSelectedLibraries);
            foreach (DgnFile libFile in itr)
            {
                foreach (DgnTextStyle style in libFile.GetTextStyles())
                {
                    if (string.Equals(name, style.Name))
                    {
                        return style;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// Builds single-line text used only for measuring. Line spacing is forced to zero so the
        /// range covers the glyphs alone.
        /// </summary>
        private static TextHandlerBase CreateText(string text, DPoint3d userOrigin)
        {
            DgnTextStyle textStyle = GetDgnTextStyle(Cadmanage.Properties.Settings.Default.userLabelTextStyle);
            if (textStyle == null)
            {
                return CreateTextHardCoded(text, userOrigin);
            }
            // This writes to the style object returned by the lookup, not to a copy made here.
            textStyle.SetProperty(TextStyleProperty.LineSpacing, 0.0);
            TextBlock tBlock = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
            tBlock.SetUserOrigin(userOrigin);
            tBlock.AppendText(text);
            return TextHandlerBase.CreateElement(null, tBlock);
        }
        /// <summary>
        /// Fallback used when no named style is found. It makes left-middle text whose font size is
        /// the style height scaled by UorPerMaster.
        /// </summary>
        private static TextHandlerBase CreateTextHardCoded(string text, DPoint3d userOrigin)
        {
            DgnTextStyle textStyle = new DgnTextStyle("", Session.Instance.GetActiveDgnFile());
            textStyle.SetProperty(TextStyleProperty.Justification, (uint)TextElementJustification.LeftMiddle);
            TextBlock tBlock = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
            RunProperties runProperties = tBlock.GetRunPropertiesForAdd();
            double textHeight;
            textStyle.GetProperty(TextStyleProperty.Height, out textHeight);
            DPoint2d fontSize = new DPoint2d(textHeight, textHeight);
            // For example, a height of 0.1 with 1000 UOR per master unit gives a font size of 100
            // by 100.
            fontSize.ScaleInPlace(UorPerMaster());
            runProperties.FontSize = fontSize;
            tBlock.SetUserOrigin(userOrigin);
            tBlock.AppendText(text);
            return TextHandlerBase.CreateElement(null, tBlock);
        }
        public static double UorPerMaster()
        {
            DgnModel model = Session.Instance.GetActiveDgnModel();
            DgnModelRef modelRef = model;
            DgnModelInfo info = modelRef.GetModelInfo();
            return info.UorPerMaster;
        }
        /// <summary>
        /// Returns the post labels found in the active model
        /// </summary>
        /// <returns></returns>
        public static List<LabelItemType> GetPostLabels()
        {
            List<LabelItemType> labelPostItemTypes = new List<LabelItemType>();
            // Only graphic elements are scanned. An element must pass the label check, be a valid
            // label and report IsPostLabel.
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element element in modelElements)
            {
                if (SignsItemTypeLibrary.IsLabelElement(element))
                {
                    LabelItemType itemType = new LabelItemType(element);
                    if (itemType.IsValid && itemType.IsPostLabel)
                    {
                        labelPostItemTypes.Add(itemType);
                    }
                }
            }
            return labelPostItemTypes;
        }

        /// <summary>
        /// Finds its labels by scanning the model's graphics, not by querying item types. It
        /// matches each label to its post through IdAsElementId.
        /// </summary>
        public static void RecreatePostLabels()
        {
            List<LabelItemType> postLabels = GetPostLabels();
            foreach (LabelItemType labelItemType in postLabels)
            {
                PostItemType labelPostItemType = PostItemType.Query(labelItemType.IdAsElementId);
                if (labelPostItemType == null)
                {
                    continue;
                }
                RecreateLabel(labelItemType, labelPostItemType);
            }
        }

        /// <summary>
        /// Does nothing when the label's post can no longer be found.
        /// </summary>
        public static void RecreatePostLabels(LabelItemType labelItemType)
        {
            PostItemType labelsPostItemType = PostItemType.Query(labelItemType.IdAsElementId);
            if (labelsPostItemType == null)
            {
                return;
            }
            RecreateLabel(labelItemType, labelsPostItemType);
        }

        public static void RecreatePostLabels(PostItemType itemType)
        {
            List<LabelItemType> postLabels = GetPostLabels();
            foreach (LabelItemType labelItemType in postLabels)
            {
                // Matches by comparing the label's Id string with the post id's string form. The
                // loop stops after the first match, so only one label per post is rebuilt.
                if (labelItemType.Id == itemType.ElementId.ToString())
                {
                    RecreateLabel(labelItemType, itemType);
                    break;
                }
            }
        }
        #endregion
    }
}
