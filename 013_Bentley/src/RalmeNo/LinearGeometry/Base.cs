namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// The civil geometry's default point-to-point tolerance, used where a caller gives none.
    /// </summary>
    public static class Base
    {
        public const double __TOL__ = 1.0e-8;
    }
}
