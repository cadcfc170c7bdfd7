// Stand-in for the label properties of a civil label style: the layer and text style of the label.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleLabelProperties
    {
        public LabelStyleProperty<string> Layer { get; } = new LabelStyleProperty<string>("0");
        public LabelStyleProperty<string> TextStyle { get; } = new LabelStyleProperty<string>("Standard");
    }
}
