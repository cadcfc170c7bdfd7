// Stand-in for Autodesk.Civil.LabelContentDisplayType: how a dragged label shows its content.
namespace Autodesk.Civil
{
    public enum LabelContentDisplayType { AsComposed = 0, StackedText = 1 }
}
