// Stand-in for the civil engine's native IBcTransitionLink (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// complex constructions point at; its members are native and declared without bodies.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.Cif.LinearGeometry
{
    /// <summary>
    /// Declares the native transition link's members as bodiless extern instance methods: setters
    /// for link type, spiral type, value and radius, a getter returning the link type as an int,
    /// and spiral and curve measures, several taking back and target radii.
    /// </summary>
    public unsafe struct IBcTransitionLink
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetType(BcTransitionLinkType type);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern int GetLinkType();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetSpiralType(BcSpiralType type);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetValue(double value);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetRadius(double radius);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetSpiralParameter(double backRadius, double targetRadius);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetSpiralDeltaR(double backRadius, double targetRadius);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetSpiralRL(double backRadius, double targetRadius);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetSpiralDeflection(double targetRadius);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetSpiralDeflection(double backRadius, double targetRadius);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetCurveLength(double radiusForDeltaR);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetCurveLength();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetCurveSweepAngle(double radiusForDeltaR);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetCurveSweepAngle();
    }
}
