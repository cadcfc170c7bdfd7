namespace BraviLia
{
    using System.Collections.Generic;
    using Bentley.DgnPlatformNET;
    using Bentley.DgnPlatformNET.Elements;
    using Bentley.GeometryNET;
    using static Bentley.Interop.MicroStationDGN.ElementMembersSignPlacement;

    // Only pieces of code that are not events (such as dynamics/accepts) or actual use
    // the class as instances but stores all the necessary data with the tool instance.
    public class CopyAssemblyToolTransformations
    {
        private CopyAssemblyTool                tool;
        private CopyAssemblyToolData            data;

        private CopyAssemblyToolTransformations (CopyAssemblyTool tool, CopyAssemblyToolData data)
        {
            this.tool = tool;
            this.data = data;
        }

        #region Transform and redraw

        // post and blades must be transformed,  other elements do not have to be transformed for dynamics since they are likely text and require a more complex transformation
        private void TransformAndRedrawDynamicElements (DPoint3d eventPoint)
        {
            if (data.DynamicElements.Count      > 0)
            {
                // Called before the clones are drawn so the preview draws from refreshed redraw
                // state for this event.
                tool.UpdateRedrawElemsForCopyPreview();

                // Clones are transformed so the preview never moves the real panels and posts.
                var transformPanelElements  = data.PanelElements.ConvertAll(PlacementGuide.Clone);
                var transformPostElements   = data.PostElements.ConvertAll(PlacementGuide.Clone);
                var transformOtherElements  = new List<Element>();

                // Other elements are passed as an empty list, so preview only moves panels and
                // posts.
                Transform(new CopyAssemblyTransformParameters(eventPoint, transformPanelElements, transformPostElements, transformOtherElements));

                tool.DoCopyPreviewRedraw(transformPanelElements);
                tool.DoCopyPreviewRedraw(transformPostElements);
            }
        }

        public static void TransformElements (CopyAssemblyTool tool, CopyAssemblyTransformParameters tmParams)
        {
            var t = new CopyAssemblyToolTransformations(tool, tool.Data);
            t.Transform(tmParams);
        }

        public static void TransformAndRedrawDynamicElements (CopyAssemblyTool tool, DPoint3d eventPoint)
        {
            var t = new CopyAssemblyToolTransformations(tool, tool.Data);
            t.TransformAndRedrawDynamicElements(eventPoint);
        }

        #endregion

        #region Transformations

        private void ApplyTransform (TransformInfo transform, List<Element> elements)
        {
            elements.ForEach(elem => elem.ApplyTransform(transform));
        }

        // The others are a mix of elements in this case, it is expected that these will never be transformed on their own (other than the initial event which
        // should be a translation only). The others are text assigned to the panel, likely a leader,and some other assorted text but these are not linked to
        // each other or the panel. However, they are all linkstringed to their original definition.
        // Additionally, the other elements lack the necessary centers that are needed to perform a proper rotation around a particular point for a group.
        // One approach would be to look for assigned text and move it via an offset. However, this doesnt work since text CAN be moved on its own, and often is in a running project.
        // An alternative is to assume the other elements acts like they are connected to the panel and perform a translation only (or none at all).
        // The rotation will produce crossed-over or invalid text (i.e. point above the panel when it should be below). Alternatively, checking each if they are a child cell of the panel
        // is impossible for the tool as well since all transformations happen at once (and new cells can be created by the tool).
        private void ApplyTransformOtherElements (TransformInfo transform, List<Element> elements)
        {
            // Nothing to convert or move when there are no other elements.
            if (elements.Count == 0) return;

            var transformation = Transforms.Convert(transform);
            foreach(var element in elements)
            {
                // Text is moved through the interop element and rewritten at once, while other
                // elements only get the transform applied to the given object.
                if (ElementUtility.IsText(element))
                {
                    Bentley.Interop.MicroStationDGN.Element el = ElementUtility.GetElementByID64((long)element.ElementId);
                    // Copied into a local because the interop Transform call takes it by
                    // reference.
                    var elementTransformation = transformation;
                    el.Transform(ref elementTransformation);
                    el.Rewrite();
                } else
                {
                    element.ApplyTransform(transform);
                }
            }
        }

        private void TranslateFromInput (CopyAssemblyTransformParameters tmParams)
        {
            // Moves every element by the same vector, from the start point to the event point.
            var transform = new TransformInfo(DTransform3d.FromTranslation(new DVector3d(data.StartPoint, tmParams.EventPoint)));
            ApplyTransform(transform, tmParams.TransformedPanelElements);
            ApplyTransform(transform, tmParams.TransformedPostElements);
            ApplyTransformOtherElements(transform, tmParams.TransformedOtherElements);
        }

        private void TranslateByRotatedCentersAroundOrigin (CopyAssemblyTransformParameters tmParams)
        {
            double Sqr(double v) => v * v;

            // the center origin usually needs to be recalculated since it uses the event point which may have just placed
            var allTransformedElements = new List<Element>();
            allTransformedElements.AddRange(tmParams.TransformedPanelElements);
            allTransformedElements.AddRange(tmParams.TransformedPostElements);
            // Computed from the already translated copies, so it follows the event point rather
            // than the stored start point.
            var origin                      = ElementUtility.FindCenterOfElements(allTransformedElements); // this is equal to original start point by default

            // How far the alignment direction at the new origin differs from that at the start;
            // this is the amount the group layout is swung by.
            var originToAlignmentAngleOffset = data.OriginStartPointToAlignmentAngle - tool.GetAngleFromPointToAlignment(origin);

            TransformInfo GetTransformForCenter(DPoint3d center)
            {
                // Planar distance from the origin to the group center; Z is ignored, so only the
                // XY position is rotated.
                var hypotenuse              = System.Math.Abs(System.Math.Sqrt(Sqr(origin.X - center.X) + Sqr(origin.Y - center.Y)));
                // Turning the center's direction by the change in origin angle keeps the group's
                // layout around the origin aligned with the road. With an unchanged angle, the
                // offset is zero and the center stays put.
                var angle                   = Angle.FromRadians(System.Math.Atan2(center.Y - origin.Y, center.X - origin.X)) - originToAlignmentAngleOffset;

                var offsetFromCenterByAngle = origin;
                offsetFromCenterByAngle.X   += System.Math.Cos(angle.Radians) * hypotenuse;
                offsetFromCenterByAngle.Y   += System.Math.Sin(angle.Radians) * hypotenuse;

                // Translation only: this moves the group center onto its rotated position; the
                // group itself is turned later in RotatePanelsAndPosts.
                return new TransformInfo(DTransform3d.FromTranslation(new DVector3d(center, offsetFromCenterByAngle)));
            }

            // usually recalculated other wise the single element center (if list has 1 item we dont really care since rotation wont happen).
            var panelElementsCenter         = ElementUtility.FindCenterOfElements(tmParams.TransformedPanelElements);
            var postElementsCenter          = ElementUtility.FindCenterOfElements(tmParams.TransformedPostElements);

            ApplyTransform(GetTransformForCenter(panelElementsCenter), tmParams.TransformedPanelElements);
            ApplyTransform(GetTransformForCenter(postElementsCenter), tmParams.TransformedPostElements);
        }

        private void RotatePanelsAndPosts (CopyAssemblyTransformParameters tmParams)
        {
            void RotateList(List<Element> transformedElements, Angle originalCenterAngleToAlignment)
            {
                var center                  = ElementUtility.FindCenterOfElements(transformedElements);
                // Rotation about the group's own center in the XY plane, so the group keeps its
                // position and only its angle to the alignment is restored.
                var rotation                = new TransformInfo(DTransform3d.FromMatrixAndFixedPoint(DMatrix3d.XYRotation(tool.GetAngleFromPointToAlignment(center) - originalCenterAngleToAlignment), center));
                ApplyTransform(rotation, transformedElements);
            }

            RotateList(tmParams.TransformedPanelElements, data.PanelCenterAngleToAlignment);
            RotateList(tmParams.TransformedPostElements, data.PostCenterAngleToAlignment);
        }

        private void Transform (CopyAssemblyTransformParameters tmParams)
        {
            // Order matters: the centers used by the later steps are read from the elements after
            // the previous step has moved them.
            TranslateFromInput(tmParams);
            TranslateByRotatedCentersAroundOrigin(tmParams);
            RotatePanelsAndPosts(tmParams);
        }

        #endregion
    }
}
