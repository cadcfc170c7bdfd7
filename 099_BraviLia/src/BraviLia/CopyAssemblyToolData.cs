/*
 * Holds the state shared by the copy tool and its transformation helper: the selected source, its
 * element groups, and the reference points and angles that the transforms compare against the
 * current position. The transforms read these values but move clones of the panel and post lists,
 * never the stored lists themselves.
 */
namespace BraviLia
{
    using System.Collections.Generic;
    using Bentley.RalmeNo.GeometryModel.SDK;
    using Bentley.DgnPlatformNET;
    using Bentley.DgnPlatformNET.Elements;
    using Bentley.GeometryNET;

    public class CopyAssemblyToolData
    {
        public ElementId                    SelectedElementId;
        public Element                      SelectedElement;
        public Alignment                    AlignmentFromProperty;
        public List<Element>                PanelElements                     = new List<Element>();
        public List<Element>                PostElements                      = new List<Element>();
        public List<Element>                OtherElements                     = new List<Element>();
        /// <summary>
        /// The preview transform runs only while this list is non-empty, yet it moves clones of the
        /// panel and post lists rather than this one.
        /// </summary>
        public List<Element>                DynamicElements                   = new List<Element>();

        public RedrawElems                  RedrawElemsForCopyPreview         = new RedrawElems();

        /// <summary>
        /// Copies are first translated by the vector from this point to the event point.
        /// </summary>
        public DPoint3d                     StartPoint;
        public DPoint3d                     OriginStartPoint;
        public DPoint3d                     PanelCenterStartPoint;
        public DPoint3d                     PostCenterStartPoint;

        /// <summary>
        /// The current angle at the combined panel and post center is subtracted from this value,
        /// and the panel and post centers are swung around that center by the resulting offset.
        /// </summary>
        public Angle                        OriginStartPointToAlignmentAngle;
        /// <summary>
        /// Panels are rotated about their own center by the current alignment angle at that center
        /// minus this value.
        /// </summary>
        public Angle                        PanelCenterAngleToAlignment;
        public Angle                        PostCenterAngleToAlignment;
    }
}
