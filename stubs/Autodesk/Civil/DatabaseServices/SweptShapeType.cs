// Stand-in for Autodesk.Civil.DatabaseServices.SweptShapeType: the cross-section shape of a pipe-network part.
namespace Autodesk.Civil.DatabaseServices
{
    public enum SweptShapeType
    {
        Undefined = 0,
        Circular = 1,
        Elliptical = 2,
        EggShaped = 3,
        Rectangular = 4,
    }
}
