// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStylesRoot: the label style collections of a drawing.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public sealed class LabelStylesRoot
    {
        public LabelStyleCollection GeneralNoteLabelStyles { get; } = new LabelStyleCollection();
    }
}
