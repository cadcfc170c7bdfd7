/*
 * Builds a Civil 3D note label style whose text components form a stack of sign label lines, one
 * per LabelLine entry. A caller sets LabelLines, Drag, Spacing and AddShapes, then calls
 * CreateSignsLabelStyle. That call first adds a new note label style with its text components
 * removed, then, in a second transaction, adds one text component per line, each anchored to the
 * one before it. Failures are logged rather than thrown, and ObjectId.Null is returned when the
 * style could not be created.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.Civil;

namespace BelneVel
{
    class C3DLabelStyleBuilder
    {
        /// <summary>
        /// Read in order by addLineComponents; the first entry becomes component L1, the second L2,
        /// and so on.
        /// </summary>
        internal List<LabelLine> LabelLines { get; set; }
        internal bool IsPanel { get; set; }
        internal bool AddShapes { get; set; }
        internal bool Drag { get; set; }
        internal double Spacing { get; set; }

        internal C3DLabelStyleBuilder()
        {

        }

        internal class LabelLine
        {
            internal string LabelText;
            /// <summary>
            /// 0 means no border, 1 a rounded border and any other value a square border; it is
            /// ignored unless AddShapes is true.
            /// </summary>
            internal int ShapeType;

            internal LabelLine(string labelText, int shapeType)
            {
                LabelText = labelText;
                ShapeType = shapeType;
            }
        }

        public ObjectId CreateSignsLabelStyle(string styleName)
        {
            try
            {
                // Create new NoteLabel Style and remove any components
                ObjectId styleId = CreateClearedLabelStyle(styleName);

                // Add Components
                addLineComponents(styleId, LabelLines);

                // addLineComponents catches and logs its own failures, so this id is returned even
                // when no components were added.
                return styleId;
            }
            catch (Exception e)
            {
                LogUtility.Log("C3DLabelStyleBuilder - CreateSignsLabelStyle: " + e.Message);
            }

            return ObjectId.Null;
        }

        //
        // Call with each new label line.
        //
        private void addLineComponents(ObjectId styleId,
                                       List<LabelLine> LabelLines)
        {
            try
            {
                using Transaction tr = Active.Database.TransactionManager.StartTransaction();
                LabelStyle tempStyle = (LabelStyle)tr.GetObject(styleId, OpenMode.ForWrite);

                // Get components added
                int i = 1;
                foreach (var line in LabelLines)
                {
                    // Add text component
                    ObjectId textCompoId = tempStyle.AddComponent(str: "L" + i.ToString(),
                                                                  type: LabelStyleComponentType.Text);
                    LabelStyleTextComponent textComponent = (LabelStyleTextComponent)tr.GetObject(textCompoId, OpenMode.ForWrite);
                    // Contents become SignLabelLine1, SignLabelLine2 and so on, matching the
                    // component numbering.
                    textComponent.Text.Contents.Value = "SignLabelLine" + i.ToString();

                    // Line #1 - Set t-shift properties for dragging
                    if (i == 1)
                    {
                        // Only the first line's attachment depends on Drag: TopLeft when true,
                        // BottomLeft otherwise.
                        if (Drag)
                            textComponent.Text.Attachment.Value = LabelTextAttachmentType.TopLeft;
                        else
                            textComponent.Text.Attachment.Value = LabelTextAttachmentType.BottomLeft;
                    }

                    // LineX - Positions text properly up the component chain
                    else
                    {
                        textComponent.Text.Attachment.Value = LabelTextAttachmentType.BottomLeft;
                        // Each line is placed relative to the middle-left of the previous
                        // component rather than to the label origin; for example, a Spacing of 6
                        // gives a YOffset of -0.5.
                        textComponent.Text.YOffset.Value = -Spacing / 12;
                        textComponent.General.AnchorComponent.Value = "L" + (i - 1).ToString();
                        textComponent.General.AnchorLocation.Value = AnchorPointType.MiddleLeft;
                    }

                    // When AddShapes is false, the border settings of the new component are left
                    // as the style created them.
                    if (AddShapes)
                    {
                        if (line.ShapeType == 0)
                            textComponent.Border.Visible.Value = false;

                        else if (line.ShapeType == 1)
                        {
                            textComponent.Border.BorderType.Value = TextBorderType.Rounded;
                            textComponent.Border.Visible.Value = true;
                        }
                        else // default (square)
                        {
                            textComponent.Border.BorderType.Value = TextBorderType.Square;
                            textComponent.Border.Visible.Value = true;
                        }
                    }

                    i++;
                }

                // Without this commit, the added components are discarded when the transaction is
                // disposed.
                tr.Commit();
            }
            catch (Exception ex)
            {
                LogUtility.Log("C3DLabelStyleBuilder - addLineComponents: " + ex.Message);
            }
        }

        private static ObjectId CreateClearedLabelStyle(string styleName)
        {
            try
            {
                using Transaction transaction = Active.Database.TransactionManager.StartOpenCloseTransaction();
                ObjectId styleId = Active.NoteLabelStyles.Add(styleName);
                LabelStyle labelStyle = (LabelStyle)transaction.GetObject(styleId, OpenMode.ForWrite);

                // Remove all current components
                ObjectId[] compoIds = labelStyle.GetComponents(LabelStyleComponentType.Text);
                foreach (ObjectId compoId in compoIds)
                {
                    LabelStyleComponent compo = (LabelStyleComponent)transaction.GetObject(compoId, OpenMode.ForWrite);
                    labelStyle.RemoveComponent(compo.Name);
                }

                transaction.Commit();

                return styleId;
            }
            catch (Exception ex)
            {
                LogUtility.Log("C3DLabelStyleBuilder - CreateClearedLabelStyle: " + ex.Message);
            }

            return ObjectId.Null;
        }
    }
}
