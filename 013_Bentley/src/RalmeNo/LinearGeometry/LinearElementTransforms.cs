// Members of LinearElement and ProfileElement that the geometry model calls: a transformed copy, the part
// between two parameters, extension or trim by parameter, extension to meet another element, and a profile read in
// the reverse direction (native work reached through NativeElementEditing, declared without bodies).
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public abstract partial class LinearElement
    {
        /// <summary>A copy of the element moved by the transform.</summary>
        public unsafe LinearElement Transform(DTransform3d transform)
        {
            return Managed(NativeElementEditing.Transform(getBcLinearEl(), ref transform));
        }

        /// <summary>The part of the element between the two parameters.</summary>
        public unsafe LinearElement GetPartialByParameters(double startParameter, double endParameter)
        {
            return Managed(NativeElementEditing.GetPartialByParameters(getBcLinearEl(), startParameter, endParameter, Base.__TOL__));
        }

        /// <summary>The element extended (or trimmed) at its start to the parameter.</summary>
        public unsafe LinearElement ExtendOrTrimBeginByParameter(double parameter)
        {
            return Managed(NativeElementEditing.ExtendOrTrimByParameter(getBcLinearEl(), parameter, true));
        }

        /// <summary>The element extended (or trimmed) at its end to the parameter.</summary>
        public unsafe LinearElement ExtendOrTrimEndByParameter(double parameter)
        {
            return Managed(NativeElementEditing.ExtendOrTrimByParameter(getBcLinearEl(), parameter, false));
        }

        /// <summary>The element extended at both ends to where it meets the other element.</summary>
        public unsafe LinearElement ExtendElement(LinearElement other)
        {
            if (other == null)
                throw new ArgumentNullException("other");
            LinearElement extended = Managed(NativeElementEditing.ExtendToElement(getBcLinearEl(), other.GetNativeElement()));
            GC.KeepAlive(other);
            return extended;
        }
    }

    public abstract unsafe partial class ProfileElement
    {
        /// <summary>The profile extended at both ends along its end tangents (over the whole station range).</summary>
        public LinearElement ExtendElement()
        {
            return Managed(NativeElementEditing.ExtendToElement(getBcLinearEl(), null));
        }

        /// <summary>The profile read from its end: each station x becomes length - x.</summary>
        public ProfileElement GetInReverseDirection(double length)
        {
            return Managed(NativeElementEditing.GetProfileInReverseDirection(getBcLinearEl(), length)) as ProfileElement;
        }
    }

    internal static class NativeElementEditing
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* Transform(IBcLinearEl* element, ref DTransform3d transform);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetPartialByParameters(IBcLinearEl* element, double startParameter, double endParameter, double tolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendOrTrimByParameter(IBcLinearEl* element, double parameter, bool atBegin);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendToElement(IBcLinearEl* element, IBcLinearEl* other);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetProfileInReverseDirection(IBcLinearEl* profile, double length);
    }
}
