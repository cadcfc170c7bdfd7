namespace BraviLia
{
    using System.Collections.Generic;
    using Bentley.DgnPlatformNET.Elements;
    using Bentley.GeometryNET;
    using ElementList = System.Collections.Generic.List<Bentley.DgnPlatformNET.Elements.Element>;

    // the elements in this class are intended to be clones! They must be cloned in order to avoid duplicate creation
    public class CopyAssemblyTransformParameters
    {
        public DPoint3d             EventPoint;
        public ElementList          TransformedPanelElements;
        public ElementList          TransformedPostElements;
        public ElementList          TransformedOtherElements;

        /// <summary>
        /// The lists are stored as given, not copied, so later transforms change the caller's lists
        /// and elements in place.
        /// </summary>
        public CopyAssemblyTransformParameters(DPoint3d eventPoint, ElementList panelElementsToTransform, ElementList postElementsToTransform, ElementList otherElementsToTransform)
        {
            EventPoint                  = eventPoint;
            TransformedPanelElements    = panelElementsToTransform;
            TransformedPostElements     = postElementsToTransform;
            TransformedOtherElements    = otherElementsToTransform;
        }
    }
}
