// Stand-in for the civil engine's native spiral kind (Bentley.Cif.LinearGeometry.BcSpiralType). No managed code names a
// value.
namespace Bentley.Cif.LinearGeometry
{
    public enum BcSpiralType
    {
        Clothoid = 0,
    }
}
