// The regression assembly's entries for horizontal (plan) regression the geometry model's best-fit horizontal
// rule calls: one element through weighted sample points, several elements (lines, arcs and, when asked, spirals)
// through points or between two edges. The native regression engine is not in the tree: its functions are declared
// without bodies, as the vertical ones.
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry.Regression
{
    /// <summary>Options of a multi-element horizontal regression.</summary>
    [Flags]
    public enum HorizontalFlags
    {
        None = 0,
        DoFixedCurveRegression = 1,
        DoSpiral = 2,
        DoNotForceSymmetric = 4,
        DoRadiusRounding = 8,
        DoSpiralRounding = 16,
        DoFlattening = 32,
    }

    /// <summary>Options of a single-element horizontal regression.</summary>
    [Flags]
    public enum SingleElementHorizontalFlags
    {
        None = 0,
        NoSpiral = 1,
    }

    public sealed partial class Manager
    {
        /// <summary>One plan element fitted through the weighted sample points within the envelope.</summary>
        public unsafe LinearElement ComputeSingleElementHorizontalRegression(Point[] points, double envelope, SingleElementHorizontalFlags flags)
        {
            if (points == null)
                throw new ArgumentNullException("points");
            DPoint3d[] locations = new DPoint3d[points.Length];
            double[] weights = new double[points.Length];
            double[] offsets = new double[points.Length];
            for (int i = 0; i < points.Length; i++)
            {
                locations[i] = points[i].Point;
                weights[i] = points[i].Weight;
                offsets[i] = points[i].Offset;
            }
            IBcLinearEl* element;
            fixed (DPoint3d* p = locations)
            fixed (double* w = weights)
            fixed (double* o = offsets)
                element = HorizontalRegressionNative.computeSingleElementHorizontalRegression(p, w, o, points.Length, envelope, (int)flags);
            return element == null ? null : ManagedFactory.GetInstance().Make(element);
        }

        /// <summary>A plan alignment of several elements fitted through the points within the envelope.</summary>
        public unsafe LinearElement ComputeHorizontalRegression(DPoint3d[] points, double envelope, double radiusRounding, double spiralLengthRounding, double flatteningRadius, HorizontalFlags flags)
        {
            if (points == null)
                throw new ArgumentNullException("points");
            IBcLinearEl* element;
            fixed (DPoint3d* p = points)
                element = HorizontalRegressionNative.computeHorizontalRegression(p, points.Length, null, 0, envelope, radiusRounding, spiralLengthRounding, flatteningRadius, (int)flags);
            return element == null ? null : ManagedFactory.GetInstance().Make(element);
        }

        /// <summary>A plan alignment of several elements fitted between the left and right edges' points.</summary>
        public unsafe LinearElement ComputeHorizontalRegressionFromEdges(DPoint3d[] leftPoints, DPoint3d[] rightPoints, double envelope, double radiusRounding, double spiralLengthRounding, double flatteningRadius, HorizontalFlags flags)
        {
            if (leftPoints == null)
                throw new ArgumentNullException("leftPoints");
            if (rightPoints == null)
                throw new ArgumentNullException("rightPoints");
            IBcLinearEl* element;
            fixed (DPoint3d* left = leftPoints)
            fixed (DPoint3d* right = rightPoints)
                element = HorizontalRegressionNative.computeHorizontalRegression(left, leftPoints.Length, right, rightPoints.Length, envelope, radiusRounding, spiralLengthRounding, flatteningRadius, (int)flags);
            return element == null ? null : ManagedFactory.GetInstance().Make(element);
        }
    }

    internal static class HorizontalRegressionNative
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* computeSingleElementHorizontalRegression(DPoint3d* points, double* weights, double* offsets, int count, double envelope, int flags);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* computeHorizontalRegression(DPoint3d* points, int count, DPoint3d* otherEdgePoints, int otherEdgeCount, double envelope, double radiusRounding, double spiralLengthRounding, double flatteningRadius, int flags);
    }
}
