using System;
using Bentley.GeometryNET;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.LinearGeometry
{
    // Defines the elevation points that are computed by the measurement of value along a path.
    public interface ICantPoint
    {
        /// <summary>
        /// The station along the path at which the Cant value applies.
        /// </summary>
        Double Station { get; }
        Double Cant { get; }
        TransitionType Transition { get; }
        CurvatureBend Curvature { get; }
        bool Adverse { [return: MarshalAs(UnmanagedType.U1)] get; }
        bool Scissors { [return: MarshalAs(UnmanagedType.U1)] get; }

        // The type of transition.
        public enum TransitionType
        {
            None = 0,
            Linear,
            Circular,
            Virtual,
            Clothoid,
            Cubic,
            Biquadratic,
            Bloss,
            Sinusoid,
            Cosine,
            HalfCosine,
            Viennese,
            // The spiral kinds the geometry model's cant entity maps spirals to.
            FiveChordSpiral,
            WAModifiedSpiral,
            PIASpiral,
            BritishMinTransitionSpiral
        }
    }
}
