// Stand-in for the host geometry library's named angles (Bentley.GeometryNET.Angle.Pi, Angle.PiOver2), which 216_Signals'
// label borders draw arcs with; given as static extension members so the Angle struct itself is untouched.
using System;

namespace Bentley.GeometryNET
{
    public static class AngleConstants
    {
        extension(Angle)
        {
            public static Angle Pi => Angle.FromRadians(Math.PI);

            public static Angle PiOver2 => Angle.FromRadians(Math.PI / 2.0);
        }
    }
}
