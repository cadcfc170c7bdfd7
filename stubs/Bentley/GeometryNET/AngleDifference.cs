// Stand-in for the host geometry library's angle difference (binary minus on Bentley.GeometryNET.Angle; 099_BraviLia
// compares a copy's angles to the alignment), an extension operator so the Angle struct itself is untouched.
namespace Bentley.GeometryNET
{
    public static class AngleDifference
    {
        extension(Angle)
        {
            public static Angle operator -(Angle left, Angle right)
            {
                return Angle.FromRadians(left.Radians - right.Radians);
            }
        }
    }
}
