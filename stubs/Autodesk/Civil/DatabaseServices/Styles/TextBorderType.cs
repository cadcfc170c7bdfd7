// Stand-in for Autodesk.Civil.DatabaseServices.Styles.TextBorderType: the shape of a label text's border.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public enum TextBorderType { Rectangular = 0, Rounded = 1, Circular = 2, Square = 3 }
}
