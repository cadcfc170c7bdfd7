/*
 * A hit path extended with snap data: the snap and adjusted points, a screen point, a divisor, a
 * minimum screen distance and an associations flag.
 */
using System.Drawing;

using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    public interface ISnapPath : IHitPath
    {
        DPoint3d AdjustedPoint { get; }
        DPoint3d SnapPoint { get; }
        int SnapDivisor { get; }
        double MinimumScreenDistance { get; }
        Point ScreenPoint { get; }
        bool AllowAssociations { get; }
    }
}
