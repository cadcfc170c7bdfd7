// Stand-in for the host geometry library's negated angle (unary minus on Bentley.GeometryNET.Angle), given as an extension
// operator so the Angle struct itself is untouched.
namespace Bentley.GeometryNET
{
    public static class AngleNegation
    {
        extension(Angle)
        {
            public static Angle operator -(Angle angle)
            {
                return Angle.FromRadians(-angle.Radians);
            }
        }
    }
}
