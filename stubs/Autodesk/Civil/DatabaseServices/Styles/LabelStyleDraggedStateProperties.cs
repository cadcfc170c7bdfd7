// Stand-in for the dragged-state properties of a civil label style: how a dragged label shows its content.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleDraggedStateProperties
    {
        public LabelStyleProperty<Autodesk.Civil.LabelContentDisplayType> DisplayType { get; } =
            new LabelStyleProperty<Autodesk.Civil.LabelContentDisplayType>(Autodesk.Civil.LabelContentDisplayType.StackedText);
    }
}
