// Stand-in for the border properties of a label style text component.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleTextComponentBorder
    {
        public LabelStyleProperty<bool> Visible { get; } = new LabelStyleProperty<bool>(false);
        public LabelStyleProperty<TextBorderType> BorderType { get; } = new LabelStyleProperty<TextBorderType>(TextBorderType.Rectangular);
    }
}
