// The regression assembly's entry for vertical (profile) regression: a best-fit profile through sample points, by
// the native regression engine (not in the tree: its functions are declared without bodies and fail when called).
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry.Regression
{
    /// <summary>Options of a multi-element vertical regression.</summary>
    [Flags]
    public enum VerticalFlags
    {
        None = 0,
        FinalElementMustBeVertical = 1,
        Decimate = 2,
        ReferenceClosedLinear = 4,
        ReplaceAnyExistingEvaluation = 8,
    }

    /// <summary>Options of a single-element vertical regression.</summary>
    [Flags]
    public enum SingleElementVerticalFlags
    {
        None = 0,
        FinalElementMustBeVertical = 1,
        ReplaceAnyExistingEvaluation = 8,
    }

    /// <summary>The members of a regression sample point (a base class, so the point type can have a member named Point).</summary>
    public class PointSample
    {
        public DPoint3d Point;
        public double Weight;
        public double Offset;
    }

    /// <summary>A sample point of a regression: its location (distance, elevation), weight and offset.</summary>
    public class Point : PointSample
    {
    }

    public sealed partial class Manager
    {
        private static readonly Manager s_instance = new Manager();

        private Manager()
        {
        }

        public static Manager Instance
        {
            get { return s_instance; }
        }

        /// <summary>A profile of several elements fitted between the envelopes around the vertices.</summary>
        public unsafe ProfileElement ComputeVerticalRegression(DPoint3d[] vertices, double upperEnvelope, double lowerEnvelope, double desirableCrestLength, double desirableSagLength, double minimumLength, VerticalFlags flags)
        {
            if (vertices == null)
                throw new ArgumentNullException("vertices");
            IBcLinearEl* element;
            fixed (DPoint3d* p = vertices)
                element = RegressionNative.computeVerticalRegression(p, vertices.Length, upperEnvelope, lowerEnvelope, desirableCrestLength, desirableSagLength, minimumLength, (int)flags);
            return element == null ? null : ManagedFactory.GetInstance().Make(element) as ProfileElement;
        }

        /// <summary>One profile element fitted through the weighted sample points.</summary>
        public unsafe ProfileElement ComputeSingleElementVerticalRegression(Point[] points, double offsetBefore, double offsetAfter, SingleElementVerticalFlags flags, double startSlope, double endSlope)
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
                element = RegressionNative.computeSingleElementVerticalRegression(p, w, o, points.Length, offsetBefore, offsetAfter, (int)flags, startSlope, endSlope);
            return element == null ? null : ManagedFactory.GetInstance().Make(element) as ProfileElement;
        }
    }

    internal static class RegressionNative
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* computeVerticalRegression(DPoint3d* vertices, int count, double upperEnvelope, double lowerEnvelope, double desirableCrestLength, double desirableSagLength, double minimumLength, int flags);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* computeSingleElementVerticalRegression(DPoint3d* points, double* weights, double* offsets, int count, double offsetBefore, double offsetAfter, int flags, double startSlope, double endSlope);
    }
}
