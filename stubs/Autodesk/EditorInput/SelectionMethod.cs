// Stand-in for Autodesk.AutoCAD.EditorInput.SelectionMethod: how an entity came into a selection set.
namespace Autodesk.AutoCAD.EditorInput
{
    public enum SelectionMethod
    {
        NonGraphical = 0,
        PickPoint = 1,
        Window = 2,
        Crossing = 3,
        Fence = 4,
        SubEntity = 5,
        Unavailable = -1,
    }
}
