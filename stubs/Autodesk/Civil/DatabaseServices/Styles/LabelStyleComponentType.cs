// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStyleComponentType: the kinds of label style components.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public enum LabelStyleComponentType { Text = 1, Line = 2, Block = 3, Tick = 4, DirectionArrow = 5, ReferenceText = 6, TextForEach = 7 }
}
