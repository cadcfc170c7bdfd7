// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStyleTextComponent: a text component of a label style:
// its contents, attachment and offsets, and its border.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleTextComponent : LabelStyleComponent
    {
        [AutodeskHost.HostTransient] public LabelStyleTextComponentText Text { get; } = new LabelStyleTextComponentText();
        [AutodeskHost.HostTransient] public LabelStyleTextComponentBorder Border { get; } = new LabelStyleTextComponentBorder();
    }
}
