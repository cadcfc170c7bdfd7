// Stand-in for Autodesk.Civil.OrientationReferenceType: what a label's text is oriented to.
namespace Autodesk.Civil
{
    public enum OrientationReferenceType { Object = 0, View = 1, WorldCoordinateSystem = 2 }
}
