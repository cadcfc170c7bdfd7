// Stand-in for the properties of a civil label style (LabelStyle.Properties): its label layer and text style,
// its behaviour (orientation) and the display of a dragged label.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStylePropertiesRoot
    {
        public LabelStyleLabelProperties Label { get; } = new LabelStyleLabelProperties();
        public LabelStyleBehaviorProperties Behavior { get; } = new LabelStyleBehaviorProperties();
        public LabelStyleDraggedStateProperties DraggedStateComponents { get; } = new LabelStyleDraggedStateProperties();
    }
}
