// Constructions the geometry model calls in these forms: a 3d line between two points, a profile complex of two
// elements, and the lines leaving two elements at given offsets and angles (the native engine's solutions, bodiless
// below as the part's other natives; the one nearest to two points is picked here).
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class Line3d
    {
        /// <summary>A 3d line from the start point to the end point.</summary>
        public unsafe Line3d(DPoint3d startPoint, DPoint3d endPoint)
            : this(NativeLineConstructions.CreateLine3d(startPoint, endPoint))
        {
        }
    }

    public unsafe partial class ProfileComplex
    {
        /// <summary>A profile complex of the two elements, joined end to end.</summary>
        public ProfileComplex(ProfileElement first, ProfileElement second) : this(new ProfileElement[] { first, second })
        {
        }
    }

    public partial class Line
    {
        /// <summary>The lines from the first element (at its offset, leaving it at its angle) to the second (likewise).</summary>
        public static unsafe Line[] CreateTangentToTwoElements(LinearElement element1, LinearElement element2, double offset1, double angle1, double offset2, double angle2)
        {
            if (element1 == null || element2 == null)
                return new Line[0];
            IntPtr[] natives = new IntPtr[16];
            int count;
            fixed (IntPtr* nativesP = natives)
                count = NativeLineConstructions.CreateLinesAtAngles(element1.GetNativeElement(), element2.GetNativeElement(), offset1, angle1, offset2, angle2, (IBcLinearEl**)nativesP, natives.Length);
            GC.KeepAlive(element1);
            GC.KeepAlive(element2);
            var lines = new List<Line>();
            for (int i = 0; i < count && i < natives.Length; i++)
            {
                Line line = ManagedFactory.GetInstance().Make((IBcLinearEl*)natives[i]) as Line;
                if (line != null)
                    lines.Add(line);
            }
            return lines.ToArray();
        }

        /// <summary>Of those lines, the one whose start and end lie nearest to the two points (null when there is none).</summary>
        public static Line CreateTangentToTwoElements(LinearElement element1, LinearElement element2, double offset1, double angle1, double offset2, double angle2, DPoint3d nearPoint1, DPoint3d nearPoint2)
        {
            Line nearest = null;
            double best = double.MaxValue;
            foreach (Line line in CreateTangentToTwoElements(element1, element2, offset1, angle1, offset2, angle2))
            {
                double distance = line.StartPoint.Coordinates.DistanceXY(nearPoint1) + line.EndPoint.Coordinates.DistanceXY(nearPoint2);
                if (distance < best)
                {
                    best = distance;
                    nearest = line;
                }
            }
            return nearest;
        }
    }

    internal static class NativeLineConstructions
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcProfiledLinearEl* CreateLine3d(DPoint3d startPoint, DPoint3d endPoint);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int CreateLinesAtAngles(IBcLinearEl* element1, IBcLinearEl* element2, double offset1, double angle1, double offset2, double angle2, IBcLinearEl** solutions, int maxSolutions);
    }
}
