// Stand-in for the civil engine's native BcTaper (Bentley.Cif.LinearGeometry): an opaque native object that the managed
// complex constructions point at; its members are native and declared without bodies.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.Cif.LinearGeometry
{
    /// <summary>
    /// Declares the native taper's members as bodiless extern methods: static functions that
    /// construct a taper (default or from offset, length and angle) or destroy one through raw
    /// pointers, plus instance getters and setters for offset, length, angle, angle ratio,
    /// end-offset relativity, and a definedness check.
    /// </summary>
    public unsafe struct BcTaper
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern BcTaper* ConstructTaper();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern BcTaper* ConstructTaper(double offset, double length, double angle);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern void DestroyTaper(BcTaper* taper);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetOffset(double offset);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetOffset();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetLength(double length);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetLength();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetAngle(double angle);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern double GetAngle();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetAngleRatio(double ratio);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetEndOffSetRelativeToBaseElement(bool relative);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern bool EndOffsetIsRelative();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern bool IsDefined();
    }
}
