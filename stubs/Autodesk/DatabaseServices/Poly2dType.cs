// Stand-in for Autodesk.AutoCAD.DatabaseServices.Poly2dType: how an old-style 2D polyline is fitted.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum Poly2dType
    {
        SimplePoly,
        FitCurvePoly,
        QuadSplinePoly,
        CubicSplinePoly,
    }
}
