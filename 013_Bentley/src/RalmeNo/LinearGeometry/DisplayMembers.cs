// Members the display helpers (the graphics library's chevrons and linear element drawer) call on the linear
// elements: the element as the host geometry library's curve vector and back, and the part between two distances
// ready to draw. The conversions are the native engine's (bodiless in NativeLinearGeometry's companion below).
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public abstract partial class LinearElement
    {
        /// <summary>The element as a curve vector of the host geometry library.</summary>
        public unsafe CurveVector GetCurveVector()
        {
            return CurveVector.CreateFromNative(NativeDisplayGeometry.GetCurveVector(getBcLinearEl()));
        }

        public bool IsProfiledElement()
        {
            return this is ProfiledElement;
        }

        /// <summary>The linear element made from the curve vector's primitives (a complex where there are several).</summary>
        public static unsafe LinearElement CreateFromCurveVector(CurveVector curveVector, bool allowProfile)
        {
            if (curveVector == null || curveVector.Count == 0)
                return null;
            IntPtr handle = System.Runtime.InteropServices.GCHandle.ToIntPtr(System.Runtime.InteropServices.GCHandle.Alloc(curveVector));
            IBcLinearEl* element = NativeDisplayGeometry.CreateFromCurveVector(handle, allowProfile);
            return element == null ? null : ManagedFactory.GetInstance().Make(element);
        }
    }

    public sealed unsafe partial class ConstraintElementConstructor
    {
        /// <summary>The element clipped to the range between the two corners, as a curve vector ready to draw.</summary>
        public static CurveVector ConvertElementReadyForDraw(LinearElement element, DPoint3d low, DPoint3d high)
        {
            return CurveVector.CreateFromNative(NativeDisplayGeometry.ConvertElementReadyForDraw(element.GetNativeElement(), low, high));
        }
    }

    internal static class NativeDisplayGeometry
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IntPtr GetCurveVector(IBcLinearEl* element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* CreateFromCurveVector(IntPtr curveVector, bool allowProfile);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IntPtr ConvertElementReadyForDraw(IBcLinearEl* element, DPoint3d low, DPoint3d high);
    }
}
